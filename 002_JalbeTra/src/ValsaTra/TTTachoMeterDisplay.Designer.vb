Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTTachoMeterDisplay
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.MinimumLabel = New System.Windows.Forms.Label()
        Me.MaximumLabel = New System.Windows.Forms.Label()
        Me.MeasureUnitLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValueLabel.Location = New System.Drawing.Point(136, 163)
        Me.ValueLabel.Name = "ValueLabel"
        Me.ValueLabel.Size = New System.Drawing.Size(24, 27)
        Me.ValueLabel.TabIndex = 0
        Me.ValueLabel.Text = "0"
        Me.ValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MinimumLabel
        '
        Me.MinimumLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.MinimumLabel.AutoSize = True
        Me.MinimumLabel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumLabel.Location = New System.Drawing.Point(18, 222)
        Me.MinimumLabel.Name = "MinimumLabel"
        Me.MinimumLabel.Size = New System.Drawing.Size(15, 18)
        Me.MinimumLabel.TabIndex = 1
        Me.MinimumLabel.Text = "0"
        '
        'MaximumLabel
        '
        Me.MaximumLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.MaximumLabel.AutoSize = True
        Me.MaximumLabel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximumLabel.Location = New System.Drawing.Point(255, 222)
        Me.MaximumLabel.Name = "MaximumLabel"
        Me.MaximumLabel.Size = New System.Drawing.Size(22, 18)
        Me.MaximumLabel.TabIndex = 2
        Me.MaximumLabel.Text = "10"
        '
        'MeasureUnitLabel
        '
        Me.MeasureUnitLabel.AutoSize = True
        Me.MeasureUnitLabel.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MeasureUnitLabel.Location = New System.Drawing.Point(112, 187)
        Me.MeasureUnitLabel.Name = "MeasureUnitLabel"
        Me.MeasureUnitLabel.Size = New System.Drawing.Size(70, 24)
        Me.MeasureUnitLabel.TabIndex = 3
        Me.MeasureUnitLabel.Text = "Label1"
        '
        'TTTachoMeterDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MeasureUnitLabel)
        Me.Controls.Add(Me.MaximumLabel)
        Me.Controls.Add(Me.MinimumLabel)
        Me.Controls.Add(Me.ValueLabel)
        Me.DoubleBuffered = True
        Me.Name = "TTTachoMeterDisplay"
        Me.Size = New System.Drawing.Size(300, 300)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents MinimumLabel As System.Windows.Forms.Label
    Friend WithEvents MaximumLabel As System.Windows.Forms.Label
    Friend WithEvents MeasureUnitLabel As System.Windows.Forms.Label

End Class
End Namespace
