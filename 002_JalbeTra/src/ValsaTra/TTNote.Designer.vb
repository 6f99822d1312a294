Namespace ValsaTra

  <Global.System.CLSCompliant(True)> _
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class TTNote
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing AndAlso components IsNot Nothing Then
          components.Dispose()
        End If
      Finally
        MyBase.Dispose(disposing)
      End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TTNote))
      Dim ColorBlend1 As System.Drawing.Drawing2D.ColorBlend = New System.Drawing.Drawing2D.ColorBlend()
      Dim ColorBlend2 As System.Drawing.Drawing2D.ColorBlend = New System.Drawing.Drawing2D.ColorBlend()
      Me.Info1 = New System.Windows.Forms.Label()
      Me.ListNotes = New TTEditListView()
      Me.F1 = New TTButtonH()
      Me.Esc = New TTButtonH()
      Me.SuspendLayout()
      '
      'Info1
      '
      Me.Info1.BackColor = System.Drawing.Color.Transparent
      Me.Info1.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Info1.Location = New System.Drawing.Point(12, 83)
      Me.Info1.Name = "Info1"
      Me.Info1.Size = New System.Drawing.Size(985, 57)
      Me.Info1.TabIndex = 1
      Me.Info1.Tag = "0500"
      Me.Info1.Text = "Label1"
      Me.Info1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'ListNotes
      '
      Me.ListNotes.CanModify = False
      Me.ListNotes.DeleteFileResEntries = CType(resources.GetObject("ListNotes.DeleteFileResEntries"), System.Collections.Specialized.StringCollection)
      Me.ListNotes.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.ListNotes.GridLines = True
      Me.ListNotes.ListBackColor = System.Drawing.Color.White
      Me.ListNotes.ListFont = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.ListNotes.ListForeColor = System.Drawing.SystemColors.WindowText
      Me.ListNotes.ListType = TTEditListView.ListTypeEn.GENERIC
      Me.ListNotes.Location = New System.Drawing.Point(19, 160)
      Me.ListNotes.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
      Me.ListNotes.ModificableColumn = 0
      Me.ListNotes.ModificableColumn2 = 0
      Me.ListNotes.Name = "ListNotes"
      Me.ListNotes.NotModifyEntries = CType(resources.GetObject("ListNotes.NotModifyEntries"), System.Collections.Specialized.StringCollection)
      Me.ListNotes.PredefinedValues = CType(resources.GetObject("ListNotes.PredefinedValues"), System.Collections.Specialized.StringCollection)
      Me.ListNotes.SectionBackColor = System.Drawing.Color.LightCyan
      Me.ListNotes.ShowItemToolTips = True
      Me.ListNotes.Size = New System.Drawing.Size(980, 460)
      Me.ListNotes.TabIndex = 2
      '
      'F1
      '
      Me.F1.BackColor = System.Drawing.Color.LightGray
      ColorBlend1.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 80, 80), System.Drawing.Color.FromArgb(255, 130, 130), System.Drawing.Color.FromArgb(225, 180, 180)}
      ColorBlend1.Positions = New Single() {0.0!, 0.6!, 1.0!}
      Me.F1.BackColorGradient = ColorBlend1
      Me.F1.ButtonImage = ""
      Me.F1.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
      Me.F1.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
      Me.F1.ButtonTextRectangle = New System.Drawing.Rectangle(7, 42, 129, 35)
      Me.F1.FlatAppearance.BorderSize = 5
      Me.F1.FocusColor = System.Drawing.Color.LightCyan
      Me.F1.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
      Me.F1.ForeColor = System.Drawing.Color.FromArgb(60, 60, 60)
      Me.F1.FunctionalKeyAutoSize = True
      Me.F1.FunctionalKeyBackColor = System.Drawing.Color.LightGray
      Me.F1.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
      Me.F1.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
      Me.F1.FunctionalKeyForeColor = System.Drawing.Color.FromArgb(60, 60, 60)
      Me.F1.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
      Me.F1.FunctionalKeySize = New System.Drawing.Size(79, 41)
      Me.F1.FunctionalKeyText = "F1"
      Me.F1.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
      Me.F1.Location = New System.Drawing.Point(184, 670)
      Me.F1.Name = "F1"
      Me.F1.Size = New System.Drawing.Size(143, 82)
      Me.F1.TabIndex = 0
      Me.F1.Tag = "0417"
      Me.F1.Text = "TtButtonH1"
      Me.F1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
      Me.F1.UseColorBrand = True
      Me.F1.UseFixDimensions = True
      Me.F1.UseVisualStyleBackColor = True
      '
      'Esc
      '
      Me.Esc.BackColor = System.Drawing.Color.LightGray
      ColorBlend2.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 80, 80), System.Drawing.Color.FromArgb(255, 130, 130), System.Drawing.Color.FromArgb(225, 180, 180)}
      ColorBlend2.Positions = New Single() {0.0!, 0.6!, 1.0!}
      Me.Esc.BackColorGradient = ColorBlend2
      Me.Esc.ButtonImage = ""
      Me.Esc.ButtonImageAlign = System.Drawing.ContentAlignment.MiddleCenter
      Me.Esc.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
      Me.Esc.ButtonTextRectangle = New System.Drawing.Rectangle(7, 42, 129, 35)
      Me.Esc.FlatAppearance.BorderSize = 5
      Me.Esc.FocusColor = System.Drawing.Color.LightCyan
      Me.Esc.Font = New System.Drawing.Font("Arial", 15.0!, System.Drawing.FontStyle.Bold)
      Me.Esc.ForeColor = System.Drawing.Color.FromArgb(60, 60, 60)
      Me.Esc.FunctionalKeyAutoSize = True
      Me.Esc.FunctionalKeyBackColor = System.Drawing.Color.LightGray
      Me.Esc.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
      Me.Esc.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
      Me.Esc.FunctionalKeyForeColor = System.Drawing.Color.FromArgb(60, 60, 60)
      Me.Esc.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
      Me.Esc.FunctionalKeySize = New System.Drawing.Size(79, 41)
      Me.Esc.FunctionalKeyText = "Esc"
      Me.Esc.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
      Me.Esc.Location = New System.Drawing.Point(16, 670)
      Me.Esc.Name = "Esc"
      Me.Esc.Size = New System.Drawing.Size(143, 82)
      Me.Esc.TabIndex = 3
      Me.Esc.Tag = "0416"
      Me.Esc.Text = "TtButtonH1"
      Me.Esc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
      Me.Esc.UseColorBrand = True
      Me.Esc.UseFixDimensions = True
      Me.Esc.UseVisualStyleBackColor = True
      '
      'TTNote
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(1020, 765)
      Me.ControlBox = False
      Me.Controls.Add(Me.ListNotes)
      Me.Controls.Add(Me.Info1)
      Me.Controls.Add(Me.F1)
      Me.Controls.Add(Me.Esc)
      Me.DoubleBuffered = True
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
      Me.KeyPreview = True
      Me.Name = "TTNote"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Esc As TTButtonH
    Friend WithEvents F1 As TTButtonH
    Friend WithEvents Info1 As System.Windows.Forms.Label
    Friend WithEvents ListNotes As TTEditListView

  End Class

End Namespace
