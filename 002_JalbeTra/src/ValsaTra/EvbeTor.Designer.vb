Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EvbeTor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StopButton = New System.Windows.Forms.Button
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.FootTitleLabel = New System.Windows.Forms.Label
        Me.ExpTitleLabel = New System.Windows.Forms.Label
        Me.FootMeasureUnitLabel = New System.Windows.Forms.Label
        Me.ExpMeasureUnitLabel = New System.Windows.Forms.Label
        Me.MeasureUnitLabel = New System.Windows.Forms.Label
        Me.HorizontalLine = New System.Windows.Forms.Label
        Me.VerticalLine = New System.Windows.Forms.Label
        Me.ValueLabel = New System.Windows.Forms.Label
        Me.BarValues = New System.Windows.Forms.TrackBar
        Me.MinimumLabel = New System.Windows.Forms.Label
        Me.MaximumLabel = New System.Windows.Forms.Label
        CType(Me.BarValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StopButton
        '
        Me.StopButton.BackColor = System.Drawing.SystemColors.Control
        Me.StopButton.Location = New System.Drawing.Point(4, 6)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(30, 43)
        Me.StopButton.TabIndex = 0
        Me.StopButton.UseVisualStyleBackColor = False
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.BackColor = System.Drawing.Color.Black
        Me.TitleLabel.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.White
        Me.TitleLabel.Location = New System.Drawing.Point(48, 6)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(96, 44)
        Me.TitleLabel.TabIndex = 1
        Me.TitleLabel.Text = "Title"
        '
        'FootTitleLabel
        '
        Me.FootTitleLabel.AutoSize = True
        Me.FootTitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FootTitleLabel.ForeColor = System.Drawing.Color.White
        Me.FootTitleLabel.Location = New System.Drawing.Point(134, 31)
        Me.FootTitleLabel.Name = "FootTitleLabel"
        Me.FootTitleLabel.Size = New System.Drawing.Size(23, 19)
        Me.FootTitleLabel.TabIndex = 4
        Me.FootTitleLabel.Text = "-1"
        '
        'ExpTitleLabel
        '
        Me.ExpTitleLabel.AutoSize = True
        Me.ExpTitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpTitleLabel.ForeColor = System.Drawing.Color.White
        Me.ExpTitleLabel.Location = New System.Drawing.Point(134, 5)
        Me.ExpTitleLabel.Name = "ExpTitleLabel"
        Me.ExpTitleLabel.Size = New System.Drawing.Size(23, 19)
        Me.ExpTitleLabel.TabIndex = 3
        Me.ExpTitleLabel.Text = "-1"
        '
        'FootMeasureUnitLabel
        '
        Me.FootMeasureUnitLabel.AutoSize = True
        Me.FootMeasureUnitLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FootMeasureUnitLabel.ForeColor = System.Drawing.Color.White
        Me.FootMeasureUnitLabel.Location = New System.Drawing.Point(242, 38)
        Me.FootMeasureUnitLabel.Name = "FootMeasureUnitLabel"
        Me.FootMeasureUnitLabel.Size = New System.Drawing.Size(17, 14)
        Me.FootMeasureUnitLabel.TabIndex = 8
        Me.FootMeasureUnitLabel.Text = "-1"
        '
        'ExpMeasureUnitLabel
        '
        Me.ExpMeasureUnitLabel.AutoSize = True
        Me.ExpMeasureUnitLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpMeasureUnitLabel.ForeColor = System.Drawing.Color.White
        Me.ExpMeasureUnitLabel.Location = New System.Drawing.Point(241, 9)
        Me.ExpMeasureUnitLabel.Name = "ExpMeasureUnitLabel"
        Me.ExpMeasureUnitLabel.Size = New System.Drawing.Size(17, 14)
        Me.ExpMeasureUnitLabel.TabIndex = 7
        Me.ExpMeasureUnitLabel.Text = "-1"
        '
        'MeasureUnitLabel
        '
        Me.MeasureUnitLabel.AutoSize = True
        Me.MeasureUnitLabel.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MeasureUnitLabel.ForeColor = System.Drawing.Color.White
        Me.MeasureUnitLabel.Location = New System.Drawing.Point(199, 23)
        Me.MeasureUnitLabel.Name = "MeasureUnitLabel"
        Me.MeasureUnitLabel.Size = New System.Drawing.Size(46, 22)
        Me.MeasureUnitLabel.TabIndex = 6
        Me.MeasureUnitLabel.Text = "Unit"
        '
        'HorizontalLine
        '
        Me.HorizontalLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HorizontalLine.BackColor = System.Drawing.Color.Silver
        Me.HorizontalLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HorizontalLine.Location = New System.Drawing.Point(0, 52)
        Me.HorizontalLine.Name = "HorizontalLine"
        Me.HorizontalLine.Size = New System.Drawing.Size(408, 2)
        Me.HorizontalLine.TabIndex = 9
        '
        'VerticalLine
        '
        Me.VerticalLine.BackColor = System.Drawing.Color.Silver
        Me.VerticalLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.VerticalLine.Location = New System.Drawing.Point(40, 0)
        Me.VerticalLine.Name = "VerticalLine"
        Me.VerticalLine.Size = New System.Drawing.Size(2, 53)
        Me.VerticalLine.TabIndex = 10
        '
        'ValueLabel
        '
        Me.ValueLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValueLabel.ForeColor = System.Drawing.Color.Red
        Me.ValueLabel.Location = New System.Drawing.Point(386, 6)
        Me.ValueLabel.Name = "ValueLabel"
        Me.ValueLabel.Size = New System.Drawing.Size(0, 44)
        Me.ValueLabel.TabIndex = 11
        '
        'BarValues
        '
        Me.BarValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BarValues.AutoSize = False
        Me.BarValues.BackColor = System.Drawing.Color.Silver
        Me.BarValues.Location = New System.Drawing.Point(0, 212)
        Me.BarValues.Maximum = 100
        Me.BarValues.Name = "BarValues"
        Me.BarValues.Size = New System.Drawing.Size(408, 34)
        Me.BarValues.TabIndex = 12
        Me.BarValues.TickFrequency = 5
        '
        'MinimumLabel
        '
        Me.MinimumLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MinimumLabel.AutoSize = True
        Me.MinimumLabel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumLabel.ForeColor = System.Drawing.Color.Red
        Me.MinimumLabel.Location = New System.Drawing.Point(3, 190)
        Me.MinimumLabel.Name = "MinimumLabel"
        Me.MinimumLabel.Size = New System.Drawing.Size(15, 16)
        Me.MinimumLabel.TabIndex = 13
        Me.MinimumLabel.Text = "0"
        '
        'MaximumLabel
        '
        Me.MaximumLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MaximumLabel.AutoSize = True
        Me.MaximumLabel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximumLabel.ForeColor = System.Drawing.Color.Red
        Me.MaximumLabel.Location = New System.Drawing.Point(3, 55)
        Me.MaximumLabel.Name = "MaximumLabel"
        Me.MaximumLabel.Size = New System.Drawing.Size(22, 16)
        Me.MaximumLabel.TabIndex = 14
        Me.MaximumLabel.Text = "10"
        '
        'EvbeTor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.Controls.Add(Me.MaximumLabel)
        Me.Controls.Add(Me.MinimumLabel)
        Me.Controls.Add(Me.BarValues)
        Me.Controls.Add(Me.ValueLabel)
        Me.Controls.Add(Me.VerticalLine)
        Me.Controls.Add(Me.HorizontalLine)
        Me.Controls.Add(Me.FootMeasureUnitLabel)
        Me.Controls.Add(Me.ExpMeasureUnitLabel)
        Me.Controls.Add(Me.MeasureUnitLabel)
        Me.Controls.Add(Me.FootTitleLabel)
        Me.Controls.Add(Me.ExpTitleLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.StopButton)
        Me.DoubleBuffered = True
        Me.Name = "EvbeTor"
        Me.Size = New System.Drawing.Size(408, 246)
        CType(Me.BarValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents FootTitleLabel As System.Windows.Forms.Label
    Friend WithEvents ExpTitleLabel As System.Windows.Forms.Label
    Friend WithEvents FootMeasureUnitLabel As System.Windows.Forms.Label
    Friend WithEvents ExpMeasureUnitLabel As System.Windows.Forms.Label
    Friend WithEvents MeasureUnitLabel As System.Windows.Forms.Label
    Friend WithEvents HorizontalLine As System.Windows.Forms.Label
    Friend WithEvents VerticalLine As System.Windows.Forms.Label
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents BarValues As System.Windows.Forms.TrackBar
    Friend WithEvents MinimumLabel As System.Windows.Forms.Label
    Friend WithEvents MaximumLabel As System.Windows.Forms.Label

End Class
End Namespace
