Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTMsgWindow
    Inherits System.Windows.Forms.Form

    'Form especialmente realizado para substituir o métdo Dispose junto com uma lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    Dim ColorBlend1 As System.Drawing.Drawing2D.ColorBlend = New System.Drawing.Drawing2D.ColorBlend
    Me.ColorBar = New System.Windows.Forms.Label
    Me.TypeIcon = New System.Windows.Forms.PictureBox
    Me.Info1 = New System.Windows.Forms.Label
    Me.Info2 = New System.Windows.Forms.Label
    Me.Info3 = New System.Windows.Forms.Label
    Me.Info4 = New System.Windows.Forms.Label
    Me.TimerForm = New System.Windows.Forms.Timer(Me.components)
    Me.Esc = New JalbeTra.ValsaTra.TTButtonH
    Me.F1 = New JalbeTra.ValsaTra.TTButtonH
    Me.F2 = New JalbeTra.ValsaTra.TTButtonH
    Me.F3 = New JalbeTra.ValsaTra.TTButtonH
    Me.F4 = New JalbeTra.ValsaTra.TTButtonH
    Me.F5 = New JalbeTra.ValsaTra.TTButtonH
    CType(Me.TypeIcon, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ColorBar
    '
    Me.ColorBar.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ColorBar.Location = New System.Drawing.Point(0, 0)
    Me.ColorBar.Name = "ColorBar"
    Me.ColorBar.Size = New System.Drawing.Size(946, 79)
    Me.ColorBar.TabIndex = 5
    Me.ColorBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'TypeIcon
    '
    Me.TypeIcon.Location = New System.Drawing.Point(8, 5)
    Me.TypeIcon.Name = "TypeIcon"
    Me.TypeIcon.Size = New System.Drawing.Size(62, 56)
    Me.TypeIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
    Me.TypeIcon.TabIndex = 6
    Me.TypeIcon.TabStop = False
    '
    'Info1
    '
    Me.Info1.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.Info1.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Info1.Location = New System.Drawing.Point(5, 55)
    Me.Info1.Name = "Info1"
    Me.Info1.Size = New System.Drawing.Size(940, 40)
    Me.Info1.TabIndex = 7
    Me.Info1.Text = "Label1"
    Me.Info1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Info2
    '
    Me.Info2.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.Info2.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Info2.Location = New System.Drawing.Point(5, 55)
    Me.Info2.Name = "Info2"
    Me.Info2.Size = New System.Drawing.Size(940, 40)
    Me.Info2.TabIndex = 8
    Me.Info2.Text = "Label1"
    Me.Info2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Info3
    '
    Me.Info3.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.Info3.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Info3.Location = New System.Drawing.Point(5, 55)
    Me.Info3.Name = "Info3"
    Me.Info3.Size = New System.Drawing.Size(940, 40)
    Me.Info3.TabIndex = 9
    Me.Info3.Text = "Label1"
    Me.Info3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'Info4
    '
    Me.Info4.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.Info4.Font = New System.Drawing.Font("Arial", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Info4.Location = New System.Drawing.Point(-1, 55)
    Me.Info4.Name = "Info4"
    Me.Info4.Size = New System.Drawing.Size(946, 40)
    Me.Info4.TabIndex = 10
    Me.Info4.Text = "Label1"
    Me.Info4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'TimerForm
    '
    '
    'Esc
    '
    Me.Esc.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    ColorBlend1.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(180, Byte), Integer))}
    ColorBlend1.Positions = New Single() {0!, 0.6!, 1.0!}
    Me.Esc.BackColorGradient = ColorBlend1
    Me.Esc.ButtonImage = ""
    Me.Esc.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.Esc.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
    Me.Esc.ButtonTextRectangle = New System.Drawing.Rectangle(66, 67, 10, 10)
    Me.Esc.FlatAppearance.BorderSize = 5
    Me.Esc.FocusColor = System.Drawing.Color.LightCyan
    Me.Esc.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
    Me.Esc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
    Me.Esc.FunctionalKeyAutoSize = True
    Me.Esc.FunctionalKeyBackColor = System.Drawing.Color.LightGray
    Me.Esc.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
    Me.Esc.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Esc.FunctionalKeyForeColor = System.Drawing.Color.Black
    Me.Esc.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
    Me.Esc.FunctionalKeySize = New System.Drawing.Size(79, 41)
    Me.Esc.FunctionalKeyText = "Esc"
    Me.Esc.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.Esc.Location = New System.Drawing.Point(16, 100)
    Me.Esc.Name = "Esc"
    Me.Esc.Size = New System.Drawing.Size(143, 82)
    Me.Esc.TabIndex = 0
    Me.Esc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.Esc.UseColorBrand = True
    Me.Esc.UseFixDimensions = True
    Me.Esc.UseVisualStyleBackColor = False
    '
    'F1
    '
    Me.F1.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.F1.BackColorGradient = ColorBlend1
    Me.F1.ButtonImage = ""
    Me.F1.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F1.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
    Me.F1.ButtonTextRectangle = New System.Drawing.Rectangle(66, 67, 10, 10)
    Me.F1.FlatAppearance.BorderSize = 5
    Me.F1.FocusColor = System.Drawing.Color.LightCyan
    Me.F1.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
    Me.F1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
    Me.F1.FunctionalKeyAutoSize = True
    Me.F1.FunctionalKeyBackColor = System.Drawing.Color.LightGray
    Me.F1.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
    Me.F1.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.F1.FunctionalKeyForeColor = System.Drawing.Color.Black
    Me.F1.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
    Me.F1.FunctionalKeySize = New System.Drawing.Size(58, 41)
    Me.F1.FunctionalKeyText = "F1"
    Me.F1.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F1.Location = New System.Drawing.Point(169, 100)
    Me.F1.Name = "F1"
    Me.F1.Size = New System.Drawing.Size(143, 82)
    Me.F1.TabIndex = 1
    Me.F1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.F1.UseColorBrand = True
    Me.F1.UseFixDimensions = True
    Me.F1.UseVisualStyleBackColor = False
    '
    'F2
    '
    Me.F2.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.F2.BackColorGradient = ColorBlend1
    Me.F2.ButtonImage = ""
    Me.F2.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F2.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
    Me.F2.ButtonTextRectangle = New System.Drawing.Rectangle(66, 67, 10, 10)
    Me.F2.FlatAppearance.BorderSize = 5
    Me.F2.FocusColor = System.Drawing.Color.LightCyan
    Me.F2.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
    Me.F2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
    Me.F2.FunctionalKeyAutoSize = True
    Me.F2.FunctionalKeyBackColor = System.Drawing.Color.LightGray
    Me.F2.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
    Me.F2.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.F2.FunctionalKeyForeColor = System.Drawing.Color.Black
    Me.F2.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
    Me.F2.FunctionalKeySize = New System.Drawing.Size(58, 41)
    Me.F2.FunctionalKeyText = "F2"
    Me.F2.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F2.Location = New System.Drawing.Point(322, 100)
    Me.F2.Name = "F2"
    Me.F2.Size = New System.Drawing.Size(143, 82)
    Me.F2.TabIndex = 2
    Me.F2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.F2.UseColorBrand = True
    Me.F2.UseFixDimensions = True
    Me.F2.UseVisualStyleBackColor = False
    '
    'F3
    '
    Me.F3.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.F3.BackColorGradient = ColorBlend1
    Me.F3.ButtonImage = ""
    Me.F3.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F3.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
    Me.F3.ButtonTextRectangle = New System.Drawing.Rectangle(66, 67, 10, 10)
    Me.F3.FlatAppearance.BorderSize = 5
    Me.F3.FocusColor = System.Drawing.Color.LightCyan
    Me.F3.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
    Me.F3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
    Me.F3.FunctionalKeyAutoSize = True
    Me.F3.FunctionalKeyBackColor = System.Drawing.Color.LightGray
    Me.F3.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
    Me.F3.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.F3.FunctionalKeyForeColor = System.Drawing.Color.Black
    Me.F3.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
    Me.F3.FunctionalKeySize = New System.Drawing.Size(58, 41)
    Me.F3.FunctionalKeyText = "F3"
    Me.F3.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F3.Location = New System.Drawing.Point(475, 100)
    Me.F3.Name = "F3"
    Me.F3.Size = New System.Drawing.Size(143, 82)
    Me.F3.TabIndex = 3
    Me.F3.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.F3.UseColorBrand = True
    Me.F3.UseFixDimensions = True
    Me.F3.UseVisualStyleBackColor = False
    '
    'F4
    '
    Me.F4.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.F4.BackColorGradient = ColorBlend1
    Me.F4.ButtonImage = ""
    Me.F4.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F4.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
    Me.F4.ButtonTextRectangle = New System.Drawing.Rectangle(66, 67, 10, 10)
    Me.F4.FlatAppearance.BorderSize = 5
    Me.F4.FocusColor = System.Drawing.Color.LightCyan
    Me.F4.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
    Me.F4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
    Me.F4.FunctionalKeyAutoSize = True
    Me.F4.FunctionalKeyBackColor = System.Drawing.Color.LightGray
    Me.F4.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
    Me.F4.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.F4.FunctionalKeyForeColor = System.Drawing.Color.Black
    Me.F4.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
    Me.F4.FunctionalKeySize = New System.Drawing.Size(58, 41)
    Me.F4.FunctionalKeyText = "F4"
    Me.F4.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F4.Location = New System.Drawing.Point(628, 100)
    Me.F4.Name = "F4"
    Me.F4.Size = New System.Drawing.Size(143, 82)
    Me.F4.TabIndex = 4
    Me.F4.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.F4.UseColorBrand = True
    Me.F4.UseFixDimensions = True
    Me.F4.UseVisualStyleBackColor = False
    '
    'F5
    '
    Me.F5.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.F5.BackColorGradient = ColorBlend1
    Me.F5.ButtonImage = ""
    Me.F5.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F5.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
    Me.F5.ButtonTextRectangle = New System.Drawing.Rectangle(66, 67, 10, 10)
    Me.F5.FlatAppearance.BorderSize = 5
    Me.F5.FocusColor = System.Drawing.Color.LightCyan
    Me.F5.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
    Me.F5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
    Me.F5.FunctionalKeyAutoSize = True
    Me.F5.FunctionalKeyBackColor = System.Drawing.Color.LightGray
    Me.F5.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
    Me.F5.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
    Me.F5.FunctionalKeyForeColor = System.Drawing.SystemColors.ControlText
    Me.F5.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
    Me.F5.FunctionalKeySize = New System.Drawing.Size(58, 41)
    Me.F5.FunctionalKeyText = "F5"
    Me.F5.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.F5.Location = New System.Drawing.Point(781, 100)
    Me.F5.Name = "F5"
    Me.F5.Size = New System.Drawing.Size(143, 82)
    Me.F5.TabIndex = 5
    Me.F5.TextAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.F5.UseColorBrand = True
    Me.F5.UseFixDimensions = True
    Me.F5.UseVisualStyleBackColor = False
    '
    'TTMsgWindow
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(240, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(944, 194)
    Me.ControlBox = False
    Me.Controls.Add(Me.Esc)
    Me.Controls.Add(Me.F1)
    Me.Controls.Add(Me.F2)
    Me.Controls.Add(Me.Info4)
    Me.Controls.Add(Me.F3)
    Me.Controls.Add(Me.Info3)
    Me.Controls.Add(Me.F4)
    Me.Controls.Add(Me.Info2)
    Me.Controls.Add(Me.F5)
    Me.Controls.Add(Me.Info1)
    Me.Controls.Add(Me.TypeIcon)
    Me.Controls.Add(Me.ColorBar)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.KeyPreview = True
    Me.Name = "TTMsgWindow"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    CType(Me.TypeIcon, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Esc As JalbeTra.ValsaTra.TTButtonH
  Friend WithEvents F1 As JalbeTra.ValsaTra.TTButtonH
  Friend WithEvents F2 As JalbeTra.ValsaTra.TTButtonH
  Friend WithEvents F3 As JalbeTra.ValsaTra.TTButtonH
  Friend WithEvents F4 As JalbeTra.ValsaTra.TTButtonH
  Friend WithEvents ColorBar As System.Windows.Forms.Label
  Friend WithEvents TypeIcon As System.Windows.Forms.PictureBox
  Friend WithEvents Info1 As System.Windows.Forms.Label
  Friend WithEvents Info2 As System.Windows.Forms.Label
  Friend WithEvents Info3 As System.Windows.Forms.Label
  Friend WithEvents Info4 As System.Windows.Forms.Label
  Friend WithEvents TimerForm As System.Windows.Forms.Timer
  Friend WithEvents F5 As JalbeTra.ValsaTra.TTButtonH
End Class
End Namespace
