Namespace ObroLor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Password
    Inherits JalbeTra.ValsaTra.FenleNix

    'Form overrides dispose to clean up the component list.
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
      Me.components = New System.ComponentModel.Container
      Me.PasswordText = New System.Windows.Forms.TextBox
      Me.TimerForClose = New System.Windows.Forms.Timer(Me.components)
      Me.Title = New System.Windows.Forms.Label
      Me.SuspendLayout()
      '
      'PasswordText
      '
      Me.PasswordText.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.PasswordText.Location = New System.Drawing.Point(35, 80)
      Me.PasswordText.Name = "PasswordText"
      Me.PasswordText.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
      Me.PasswordText.Size = New System.Drawing.Size(425, 50)
      Me.PasswordText.TabIndex = 1
      '
      'TimerForClose
      '
      Me.TimerForClose.Enabled = True
      Me.TimerForClose.Interval = 4000
      '
      'Title
      '
      Me.Title.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
      Me.Title.BackColor = System.Drawing.Color.Transparent
      Me.Title.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Title.ForeColor = System.Drawing.Color.White
      Me.Title.Location = New System.Drawing.Point(0, 0)
      Me.Title.Name = "Title"
      Me.Title.Size = New System.Drawing.Size(515, 50)
      Me.Title.TabIndex = 0
      Me.Title.Tag = "0100"
      Me.Title.Text = "PWD"
      Me.Title.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'Password
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
      Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(255, Byte), Integer))
      Me.ClientSize = New System.Drawing.Size(515, 175)
      Me.ControlBox = False
      Me.Controls.Add(Me.PasswordText)
      Me.Controls.Add(Me.Title)
      Me.DoubleBuffered = True
      Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.KeyPreview = True
      Me.Margin = New System.Windows.Forms.Padding(4)
      Me.Name = "Password"
      Me.ResumeLayout(False)
      Me.PerformLayout()

  End Sub
  Friend WithEvents PasswordText As System.Windows.Forms.TextBox
  Friend WithEvents TimerForClose As System.Windows.Forms.Timer
  Friend WithEvents Title As System.Windows.Forms.Label

End Class
End Namespace
