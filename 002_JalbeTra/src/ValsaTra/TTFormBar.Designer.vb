Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTFormBar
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
	'Può essere modificata in Progettazione Windows Form.  Non modificarla mediante l'editor del codice.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.DemoPicture = New System.Windows.Forms.PictureBox
		CType(Me.DemoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'DemoPicture
		'
		Me.DemoPicture.Location = New System.Drawing.Point(201, 1)
		Me.DemoPicture.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.DemoPicture.Name = "DemoPicture"
		Me.DemoPicture.Size = New System.Drawing.Size(600, 55)
		Me.DemoPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.DemoPicture.TabIndex = 4
		Me.DemoPicture.TabStop = False
		'
		'TTFormBar
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.Transparent
		Me.Controls.Add(Me.DemoPicture)
		Me.DoubleBuffered = True
		Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.ForeColor = System.Drawing.Color.White
		Me.Name = "TTFormBar"
		Me.Size = New System.Drawing.Size(1024, 56)
		CType(Me.DemoPicture, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents DemoPicture As System.Windows.Forms.PictureBox

End Class
End Namespace
