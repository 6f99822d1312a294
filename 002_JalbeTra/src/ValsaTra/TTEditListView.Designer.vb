Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTEditListView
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
        Me.MyList = New System.Windows.Forms.ListView()
        Me.ComboToShowColumn1 = New System.Windows.Forms.ComboBox()
        Me.ComboToShowColumn2 = New System.Windows.Forms.ComboBox()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.SuspendLayout()
        '
        'MyList
        '
        Me.MyList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyList.FullRowSelect = True
        Me.MyList.GridLines = True
        Me.MyList.Location = New System.Drawing.Point(0, 0)
        Me.MyList.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.MyList.Name = "MyList"
        Me.MyList.ShowItemToolTips = True
        Me.MyList.Size = New System.Drawing.Size(900, 400)
        Me.MyList.TabIndex = 0
        Me.MyList.UseCompatibleStateImageBehavior = False
        Me.MyList.View = System.Windows.Forms.View.Details
        '
        'ComboToShowColumn1
        '
        Me.ComboToShowColumn1.BackColor = System.Drawing.Color.White
        Me.ComboToShowColumn1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboToShowColumn1.FormattingEnabled = True
        Me.ComboToShowColumn1.Location = New System.Drawing.Point(1380, 643)
        Me.ComboToShowColumn1.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.ComboToShowColumn1.Name = "ComboToShowColumn1"
        Me.ComboToShowColumn1.Size = New System.Drawing.Size(0, 32)
        Me.ComboToShowColumn1.TabIndex = 1
        Me.ComboToShowColumn1.Visible = False
        '
        'ComboToShowColumn2
        '
        Me.ComboToShowColumn2.BackColor = System.Drawing.Color.White
        Me.ComboToShowColumn2.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboToShowColumn2.FormattingEnabled = True
        Me.ComboToShowColumn2.Location = New System.Drawing.Point(1380, 643)
        Me.ComboToShowColumn2.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.ComboToShowColumn2.Name = "ComboToShowColumn2"
        Me.ComboToShowColumn2.Size = New System.Drawing.Size(0, 32)
        Me.ComboToShowColumn2.TabIndex = 1
        Me.ComboToShowColumn2.Visible = False
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(875, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(25, 400)
        Me.VScrollBar1.TabIndex = 2
        '
        'TTEditListView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(13.0!, 29.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.ComboToShowColumn1)
        Me.Controls.Add(Me.ComboToShowColumn2)
        Me.Controls.Add(Me.MyList)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.Name = "TTEditListView"
        Me.Size = New System.Drawing.Size(900, 400)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MyList As System.Windows.Forms.ListView
    Friend WithEvents ComboToShowColumn1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboToShowColumn2 As System.Windows.Forms.ComboBox
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar

End Class
End Namespace
