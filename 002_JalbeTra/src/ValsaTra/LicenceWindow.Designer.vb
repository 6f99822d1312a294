Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenceWindow
    Inherits JalbeTra.ValsaTra.FenleNix

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ColorBlend1 As System.Drawing.Drawing2D.ColorBlend = New System.Drawing.Drawing2D.ColorBlend
        Me.FirstPartLicense = New System.Windows.Forms.SplitContainer
        Me.Text1 = New System.Windows.Forms.RichTextBox
        Me.Info1 = New System.Windows.Forms.Label
        Me.NoAccept1 = New System.Windows.Forms.RadioButton
        Me.Accept1 = New System.Windows.Forms.RadioButton
        Me.SecondPart = New System.Windows.Forms.SplitContainer
        Me.Text2 = New System.Windows.Forms.RichTextBox
        Me.NoAccept2 = New System.Windows.Forms.RadioButton
        Me.Accept2 = New System.Windows.Forms.RadioButton
        Me.F1 = New JalbeTra.ValsaTra.TTButtonH
        Me.Esc = New JalbeTra.ValsaTra.TTButtonH
        Me.FirstPartLicense.Panel1.SuspendLayout()
        Me.FirstPartLicense.Panel2.SuspendLayout()
        Me.FirstPartLicense.SuspendLayout()
        Me.SecondPart.Panel1.SuspendLayout()
        Me.SecondPart.Panel2.SuspendLayout()
        Me.SecondPart.SuspendLayout()
        Me.SuspendLayout()
        '
        'FirstPartLicense
        '
        Me.FirstPartLicense.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FirstPartLicense.BackColor = System.Drawing.Color.Transparent
        Me.FirstPartLicense.IsSplitterFixed = True
        Me.FirstPartLicense.Location = New System.Drawing.Point(12, 2)
        Me.FirstPartLicense.Name = "FirstPartLicense"
        Me.FirstPartLicense.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'FirstPartLicense.Panel1
        '
        Me.FirstPartLicense.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.FirstPartLicense.Panel1.Controls.Add(Me.Text1)
        Me.FirstPartLicense.Panel1.Controls.Add(Me.Info1)
        '
        'FirstPartLicense.Panel2
        '
        Me.FirstPartLicense.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.FirstPartLicense.Panel2.Controls.Add(Me.NoAccept1)
        Me.FirstPartLicense.Panel2.Controls.Add(Me.Accept1)
        Me.FirstPartLicense.Size = New System.Drawing.Size(660, 365)
        Me.FirstPartLicense.SplitterDistance = 320
        Me.FirstPartLicense.SplitterWidth = 1
        Me.FirstPartLicense.TabIndex = 0
        '
        'Text1
        '
        Me.Text1.BackColor = System.Drawing.SystemColors.Window
        Me.Text1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text1.Location = New System.Drawing.Point(6, 30)
        Me.Text1.Name = "Text1"
        Me.Text1.ReadOnly = True
        Me.Text1.Size = New System.Drawing.Size(649, 286)
        Me.Text1.TabIndex = 1
        Me.Text1.Text = ""
        '
        'Info1
        '
        Me.Info1.AutoSize = True
        Me.Info1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Info1.Location = New System.Drawing.Point(3, 9)
        Me.Info1.Name = "Info1"
        Me.Info1.Size = New System.Drawing.Size(56, 18)
        Me.Info1.TabIndex = 0
        Me.Info1.Tag = "7200"
        Me.Info1.Text = "Label1"
        '
        'NoAccept1
        '
        Me.NoAccept1.AutoSize = True
        Me.NoAccept1.Checked = True
        Me.NoAccept1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoAccept1.Location = New System.Drawing.Point(330, 7)
        Me.NoAccept1.Name = "NoAccept1"
        Me.NoAccept1.Size = New System.Drawing.Size(133, 23)
        Me.NoAccept1.TabIndex = 1
        Me.NoAccept1.TabStop = True
        Me.NoAccept1.Tag = "7202"
        Me.NoAccept1.Text = "RadioButton1"
        Me.NoAccept1.UseVisualStyleBackColor = True
        '
        'Accept1
        '
        Me.Accept1.AutoSize = True
        Me.Accept1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Accept1.Location = New System.Drawing.Point(6, 7)
        Me.Accept1.Name = "Accept1"
        Me.Accept1.Size = New System.Drawing.Size(133, 23)
        Me.Accept1.TabIndex = 0
        Me.Accept1.Tag = "7201"
        Me.Accept1.Text = "RadioButton1"
        Me.Accept1.UseVisualStyleBackColor = True
        '
        'SecondPart
        '
        Me.SecondPart.BackColor = System.Drawing.Color.Transparent
        Me.SecondPart.Enabled = False
        Me.SecondPart.IsSplitterFixed = True
        Me.SecondPart.Location = New System.Drawing.Point(12, 373)
        Me.SecondPart.Name = "SecondPart"
        Me.SecondPart.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SecondPart.Panel1
        '
        Me.SecondPart.Panel1.Controls.Add(Me.Text2)
        '
        'SecondPart.Panel2
        '
        Me.SecondPart.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.SecondPart.Panel2.Controls.Add(Me.NoAccept2)
        Me.SecondPart.Panel2.Controls.Add(Me.Accept2)
        Me.SecondPart.Size = New System.Drawing.Size(660, 180)
        Me.SecondPart.SplitterDistance = 135
        Me.SecondPart.SplitterWidth = 1
        Me.SecondPart.TabIndex = 1
        '
        'Text2
        '
        Me.Text2.BackColor = System.Drawing.Color.White
        Me.Text2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text2.Location = New System.Drawing.Point(5, 3)
        Me.Text2.Name = "Text2"
        Me.Text2.ReadOnly = True
        Me.Text2.Size = New System.Drawing.Size(649, 127)
        Me.Text2.TabIndex = 0
        Me.Text2.Text = ""
        '
        'NoAccept2
        '
        Me.NoAccept2.AutoSize = True
        Me.NoAccept2.Checked = True
        Me.NoAccept2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoAccept2.Location = New System.Drawing.Point(330, 7)
        Me.NoAccept2.Name = "NoAccept2"
        Me.NoAccept2.Size = New System.Drawing.Size(133, 23)
        Me.NoAccept2.TabIndex = 1
        Me.NoAccept2.TabStop = True
        Me.NoAccept2.Tag = "7202"
        Me.NoAccept2.Text = "RadioButton1"
        Me.NoAccept2.UseVisualStyleBackColor = True
        '
        'Accept2
        '
        Me.Accept2.AutoSize = True
        Me.Accept2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Accept2.Location = New System.Drawing.Point(6, 7)
        Me.Accept2.Name = "Accept2"
        Me.Accept2.Size = New System.Drawing.Size(133, 23)
        Me.Accept2.TabIndex = 0
        Me.Accept2.Tag = "7201"
        Me.Accept2.Text = "RadioButton1"
        Me.Accept2.UseVisualStyleBackColor = True
        '
        'F1
        '
        Me.F1.BackColor = System.Drawing.Color.LightGray
        ColorBlend1.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(180, Byte), Integer))}
        ColorBlend1.Positions = New Single() {0.0!, 0.6!, 1.0!}
        Me.F1.BackColorGradient = ColorBlend1
        Me.F1.ButtonImage = ""
        Me.F1.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.F1.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
        Me.F1.ButtonTextRectangle = New System.Drawing.Rectangle(7, 42, 129, 35)
        Me.F1.FlatAppearance.BorderSize = 5
        Me.F1.FocusColor = System.Drawing.Color.LightCyan
        Me.F1.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
        Me.F1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.F1.FunctionalKeyAutoSize = True
        Me.F1.FunctionalKeyBackColor = System.Drawing.Color.LightGray
        Me.F1.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
        Me.F1.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
        Me.F1.FunctionalKeyForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.F1.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
        Me.F1.FunctionalKeySize = New System.Drawing.Size(58, 41)
        Me.F1.FunctionalKeyText = "F1"
        Me.F1.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.F1.Location = New System.Drawing.Point(186, 577)
        Me.F1.Name = "F1"
        Me.F1.Size = New System.Drawing.Size(143, 82)
        Me.F1.TabIndex = 3
        Me.F1.Tag = "0404"
        Me.F1.Text = "TtButtonH1"
        Me.F1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.F1.UseColorBrand = True
        Me.F1.UseFixDimensions = True
        Me.F1.UseVisualStyleBackColor = True
        '
        'Esc
        '
        Me.Esc.BackColor = System.Drawing.Color.LightGray
        Me.Esc.BackColorGradient = ColorBlend1
        Me.Esc.ButtonImage = ""
        Me.Esc.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Esc.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
        Me.Esc.ButtonTextRectangle = New System.Drawing.Rectangle(7, 42, 129, 35)
        Me.Esc.FlatAppearance.BorderSize = 5
        Me.Esc.FocusColor = System.Drawing.Color.LightCyan
        Me.Esc.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
        Me.Esc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.Esc.FunctionalKeyAutoSize = True
        Me.Esc.FunctionalKeyBackColor = System.Drawing.Color.LightGray
        Me.Esc.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
        Me.Esc.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
        Me.Esc.FunctionalKeyForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.Esc.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
        Me.Esc.FunctionalKeySize = New System.Drawing.Size(79, 41)
        Me.Esc.FunctionalKeyText = "Esc"
        Me.Esc.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Esc.Location = New System.Drawing.Point(18, 577)
        Me.Esc.Name = "Esc"
        Me.Esc.Size = New System.Drawing.Size(143, 82)
        Me.Esc.TabIndex = 2
        Me.Esc.Tag = "0403"
        Me.Esc.Text = "TtButtonH1"
        Me.Esc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Esc.UseColorBrand = True
        Me.Esc.UseFixDimensions = True
        Me.Esc.UseVisualStyleBackColor = True
        '
        'LicenceWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(682, 671)
        Me.ControlBox = False
        Me.Controls.Add(Me.F1)
        Me.Controls.Add(Me.Esc)
        Me.Controls.Add(Me.SecondPart)
        Me.Controls.Add(Me.FirstPartLicense)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "LicenceWindow"
        Me.Tag = "7206"
        Me.Text = "LicenceWindow"
        Me.FirstPartLicense.Panel1.ResumeLayout(False)
        Me.FirstPartLicense.Panel1.PerformLayout()
        Me.FirstPartLicense.Panel2.ResumeLayout(False)
        Me.FirstPartLicense.Panel2.PerformLayout()
        Me.FirstPartLicense.ResumeLayout(False)
        Me.SecondPart.Panel1.ResumeLayout(False)
        Me.SecondPart.Panel2.ResumeLayout(False)
        Me.SecondPart.Panel2.PerformLayout()
        Me.SecondPart.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FirstPartLicense As System.Windows.Forms.SplitContainer
    Friend WithEvents Text1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Info1 As System.Windows.Forms.Label
    Friend WithEvents NoAccept1 As System.Windows.Forms.RadioButton
    Friend WithEvents Accept1 As System.Windows.Forms.RadioButton
    Friend WithEvents SecondPart As System.Windows.Forms.SplitContainer
    Friend WithEvents Text2 As System.Windows.Forms.RichTextBox
    Friend WithEvents NoAccept2 As System.Windows.Forms.RadioButton
    Friend WithEvents Accept2 As System.Windows.Forms.RadioButton
    Friend WithEvents Esc As JalbeTra.ValsaTra.TTButtonH
    Friend WithEvents F1 As JalbeTra.ValsaTra.TTButtonH
End Class
End Namespace
