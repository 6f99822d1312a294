' Shows a fixed-width message window with a painted title bar, up to four text labels and up to
' six buttons tied to the Esc and F1–F5 keys. Setting NumberButtons, NumberInfos, Infos, Size or
' Height runs ReloadInfos, which measures each label's text and stacks the labels. When
' AutomaticallyRecomputeHeigh is on, ReloadInfos also moves the button row under the text and
' resizes the window. A key down focuses the matching visible, enabled button and the key up
' clicks it, and each click records ButtonPressedIndex before raising its own event. TypeMsgWindow
' picks the button gradients and the title bar fill drawn in Paint, and SelectedButton sets the
' first focus and tab order once the form is shown.
Namespace ValsaTra
<CLSCompliant(True)> _
Public Class TTMsgWindow

#Region "Global"

#Region "Constant"

  ''' <summary>
  ''' Size and Width setters force this width. Text wrapping is measured against Width - 20, so at
  ''' 950 each line may be up to 930 pixels wide.
  ''' </summary>
  Const WindowWidth As Integer = 950
  ''' <summary>
  ''' Floor for the Size and Height setters and for the height ReloadInfos computes in automatic
  ''' mode.
  ''' </summary>
  Const MinimumWindowHeight As Integer = 150

#End Region

#Region "Global variables"

  ''' <summary>
  ''' Stored as given, with no clamp: 0 or less shows no button and 6 or more shows all six.
  ''' </summary>
  Dim NumButtonsVar As Integer
  ''' <summary>
  ''' Clamped to at most 4 by NumberInfos but not raised from below, so ReloadInfos does nothing
  ''' while it is zero or negative.
  ''' </summary>
  Dim NumInfosVar As Integer
  Dim TypeWindowVar As enTypeMsgWindow
  Dim DirectoryImageVar As String
  ''' <summary>
  ''' Set by the click handlers to 0 for Esc and 1–5 for F1–F5, before each click event is raised.
  ''' </summary>
  Dim ButtonPressedIndexVar As Integer
  ''' <summary>
  ''' Compared with every KeyPress character, and a match raises SecterCharPress.
  ''' </summary>
  Dim SecretCharVar As Char
  ''' <summary>
  ''' Read only when the form is shown, where 0–5 choose the first button and its tab order.
  ''' </summary>
  Dim SelectedButtonVar As Integer
  ''' <summary>
  ''' Captured from Info1 in the constructor. The InfosFonts setter uses it for any label it is
  ''' given no font for.
  ''' </summary>
  Dim DefaultFontVar As Font
  Dim ShowImageOnInfo2Var As Boolean
  ''' <summary>
  ''' Info2's designer size and location, kept so ShowImageOnInfo2 can restore them after collapsing
  ''' the label.
  ''' </summary>
  Dim Info2Sz As System.Drawing.Size
  Dim Info2Lc As System.Drawing.Point
  ''' <summary>
  ''' When true, ReloadInfos sizes the labels from their text, places the buttons under them and
  ''' sets the window height. SetControlsPosition then stops pinning the buttons near the bottom.
  ''' </summary>
  Dim AutomaticallyRecomputeHeighVar As Boolean

#End Region

#End Region

  ''' <summary>
  ''' Takes the title bar, title font and alignment, info font and Info2 place from the designer
  ''' controls, so that Paint and the Infos setters have them from the start.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
    colorBarRect = ColorBar.Bounds
    _titleRect = ColorBar.Bounds
    _titleFont = ColorBar.Font
    ' The title is drawn with a StringFormat, so the designer's ContentAlignment is converted once
    ' here, and TitleTextAlign converts it back for readers.
    _titleAlignment = SyriZa.ContentToStringAlignment(ColorBar.TextAlign)
    ' The bar is painted by the form at colorBarRect, which equals this control's bounds, so a
    ' transparent background lets that painted fill show through.
    ColorBar.BackColor = Color.Transparent
    DefaultFontVar = Info1.Font
    Info2Sz = Info2.Size
    Info2Lc = Info2.Location
  End Sub

#Region "Size window"

  ''' <summary>
  ''' Declared Overloads with the base signature, so it hides Form.Size by name. A caller holding a
  ''' Form-typed reference skips this clamping. Example: Size(600, 100) becomes (950, 150), and then
  ''' the buttons and labels are laid out again.
  ''' </summary>
  Overloads Property Size() As System.Drawing.Size
    Get
      Return MyBase.Size
    End Get
    Set(ByVal value As System.Drawing.Size)
      If Not value.Width = WindowWidth Then
        value.Width = WindowWidth
      End If
      If value.Height < MinimumWindowHeight Then
        value.Height = MinimumWindowHeight
      End If
      MyBase.Size = value
      Me.SetControlsPosition()
    End Set
  End Property

  ''' <summary>
  ''' The incoming value is ignored, so the width always resets to 950.
  ''' </summary>
  Overloads Property Width() As Integer
    Get
      Return MyBase.Width
    End Get
    Set(ByVal value As Integer)
      MyBase.Width = WindowWidth
    End Set
  End Property

  ''' <summary>
  ''' Raises the height to 150, then calls SetControlsPosition, which re-pins the buttons in fixed
  ''' mode and always lays out the labels again.
  ''' </summary>
  Overloads Property Height() As Integer
    Get
      Return MyBase.Height
    End Get
    Set(ByVal value As Integer)
      If value < MinimumWindowHeight Then
        value = MinimumWindowHeight
      End If
      MyBase.Height = value
      Me.SetControlsPosition()
    End Set
  End Property

#Region "Start position"

  Overloads Property StartPosition() As System.Windows.Forms.FormStartPosition
    Get
      Return MyBase.StartPosition
    End Get
    Set(ByVal value As System.Windows.Forms.FormStartPosition)
      MyBase.StartPosition = value
    End Set
  End Property

#End Region

#End Region

#Region "Texts and Buttons attributes"

  ''' <summary>
  ''' Buttons appear in the fixed order Esc, F1…F5, and a count of n shows the first n. Example: 3
  ''' shows Esc, F1 and F2. The labels are laid out again because the space above the buttons
  ''' depends on whether any button is shown.
  ''' </summary>
  Property NumberButtons() As Integer
    Get
      Return NumButtonsVar
    End Get
    Set(ByVal value As Integer)
      NumButtonsVar = value
      Esc.Visible = False
      F1.Visible = False
      F2.Visible = False
      F3.Visible = False
      F4.Visible = False
      F5.Visible = False
      If NumButtonsVar = 0 Then
        Esc.Visible = False
        F1.Visible = False
        F2.Visible = False
        F3.Visible = False
        F4.Visible = False
        F5.Visible = False
      End If
      If NumButtonsVar > 0 Then
        Esc.Visible = True
      End If
      If NumButtonsVar > 1 Then
        F1.Visible = True
      End If
      If NumButtonsVar > 2 Then
        F2.Visible = True
      End If
      If NumButtonsVar > 3 Then
        F3.Visible = True
      End If
      If NumButtonsVar > 4 Then
        F4.Visible = True
      End If
      If NumButtonsVar > 5 Then
        F5.Visible = True
      End If
      ReloadInfos()
    End Set
  End Property

  ''' <summary>
  ''' The stored count is capped at 4, but visibility is tested on the raw value. Example: 6 stores
  ''' 4 and shows all four labels.
  ''' </summary>
  Property NumberInfos() As Integer
    Get
      Return NumInfosVar
    End Get
    Set(ByVal value As Integer)
      NumInfosVar = Math.Min(value, 4)
      Info1.Visible = False
      Info2.Visible = False
      Info3.Visible = False
      Info4.Visible = False
      If value > 0 Then
        Info1.Visible = True
      End If
      If value > 1 Then
        Info2.Visible = True
      End If
      If value > 2 Then
        Info3.Visible = True
      End If
      If value > 3 Then
        Info4.Visible = True
      End If
      ReloadInfos()
    End Set
  End Property

#Region "Text and alignment header"

  Dim _title As String
    Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

#End Region

  ''' <summary>
  ''' The getter builds a new collection on each call holding only the first NumInfosVar texts.
  ''' ReloadInfos indexes it from 0 to NumInfosVar - 1.
  ''' </summary>
  Property Infos() As System.Collections.Specialized.StringCollection
    Get
      Dim InfosList As New System.Collections.Specialized.StringCollection
      If NumInfosVar > 0 Then
        InfosList.Add(Info1.Text)
      End If
      If NumInfosVar > 1 Then
        InfosList.Add(Info2.Text)
      End If
      If NumInfosVar > 2 Then
        InfosList.Add(Info3.Text)
      End If
      If NumInfosVar > 3 Then
        InfosList.Add(Info4.Text)
      End If
      Return InfosList
    End Get
    Set(ByVal value As System.Collections.Specialized.StringCollection)
      ' Entries past the fourth are ignored, and labels with no matching entry keep their old
      ' text. Passing Nothing fails on value.Count.
      If value.Count > 0 Then
        Info1.Text = value(0)
      End If
      If value.Count > 1 Then
        Info2.Text = value(1)
      End If
      If value.Count > 2 Then
        Info3.Text = value(2)
      End If
      If value.Count > 3 Then
        Info4.Text = value(3)
      End If
      ReloadInfos()
    End Set
  End Property

#Region "Header font"

  Dim _titleFont As Font
    Property TitleFont() As Font
        Get
            Return _titleFont
        End Get
        Set(ByVal value As Font)
            _titleFont = value
        End Set
    End Property

  ''' <summary>
  ''' Sets all four labels at once without a new layout, so set it before the texts or the count for
  ''' the measuring to use it.
  ''' </summary>
  WriteOnly Property InfosFont() As Font
    Set(ByVal value As Font)
      Info1.Font = value
      Info2.Font = value
      Info3.Font = value
      Info4.Font = value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' The getter always returns four colours. In the setter, missing entries reset to
  ''' SyriZa.TTButtonForeColor.
  ''' </summary>
  Property InfosForeColor() As List(Of Color)
    Get
      Dim ColorsList As New List(Of Color)
      ColorsList.Add(Info1.ForeColor)
      ColorsList.Add(Info2.ForeColor)
      ColorsList.Add(Info3.ForeColor)
      ColorsList.Add(Info4.ForeColor)
      Return ColorsList
    End Get
    Set(ByVal value As List(Of Color))
      If value.Count > 0 Then
        Info1.ForeColor = value(0)
      Else
        Info1.ForeColor = SyriZa.TTButtonForeColor
      End If
      If value.Count > 1 Then
        Info2.ForeColor = value(1)
      Else
        Info2.ForeColor = SyriZa.TTButtonForeColor
      End If
      If value.Count > 2 Then
        Info3.ForeColor = value(2)
      Else
        Info3.ForeColor = SyriZa.TTButtonForeColor
      End If
      If value.Count > 3 Then
        Info4.ForeColor = value(3)
      Else
        Info4.ForeColor = SyriZa.TTButtonForeColor
      End If
    End Set
  End Property

  ''' <summary>
  ''' The getter always returns four fonts. The setter falls back to DefaultFontVar for missing
  ''' entries and does not lay out the labels again.
  ''' </summary>
  Property InfosFonts() As List(Of Font)
    Get
      Dim FontsList As New List(Of Font)
      FontsList.Add(Info1.Font)
      FontsList.Add(Info2.Font)
      FontsList.Add(Info3.Font)
      FontsList.Add(Info4.Font)
      Return FontsList
    End Get
    Set(ByVal value As List(Of Font))
      If value.Count > 0 Then
        Info1.Font = value(0)
      Else
        Info1.Font = DefaultFontVar
      End If
      If value.Count > 1 Then
        Info2.Font = value(1)
      Else
        Info2.Font = DefaultFontVar
      End If
      If value.Count > 2 Then
        Info3.Font = value(2)
      Else
        Info3.Font = DefaultFontVar
      End If
      If value.Count > 3 Then
        Info4.Font = value(3)
      Else
        Info4.Font = DefaultFontVar
      End If
    End Set
  End Property

#Region "Alignment text"

  Property TitleTextAlign() As ContentAlignment
    Get
      Return SyriZa.StringToContentAlignment(_titleAlignment)
    End Get
    Set(ByVal value As ContentAlignment)
      _titleAlignment = SyriZa.ContentToStringAlignment(value)
    End Set
  End Property

  ''' <summary>
  ''' The getter reports only Info1's alignment, while the setter applies one alignment to all four
  ''' labels.
  ''' </summary>
  Property InfosTextAlign() As ContentAlignment
    Get
      Return Info1.TextAlign
    End Get
    Set(ByVal value As ContentAlignment)
      Info1.TextAlign = value
      Info2.TextAlign = value
      Info3.TextAlign = value
      Info4.TextAlign = value
    End Set
  End Property

#End Region

#Region "Secret char"

  Property SecretChar() As Char
    Get
      Return SecretCharVar
    End Get
    Set(ByVal value As Char)
      SecretCharVar = value
    End Set
  End Property

#End Region

  Property SelectedButton() As Integer
    Get
      Return SelectedButtonVar
    End Get
    Set(ByVal value As Integer)
      SelectedButtonVar = value
    End Set
  End Property

  ''' <summary>
  ''' The getter returns as many texts as NumberButtons allows. The setter fills from Esc onward
  ''' regardless of that count and does not change layout.
  ''' </summary>
  Property ButtonsText() As System.Collections.Specialized.StringCollection
    Get
      Dim TextsList As New System.Collections.Specialized.StringCollection
      If NumButtonsVar > 0 Then
        TextsList.Add(Esc.Text)
      End If
      If NumButtonsVar > 1 Then
        TextsList.Add(F1.Text)
      End If
      If NumButtonsVar > 2 Then
        TextsList.Add(F2.Text)
      End If
      If NumButtonsVar > 3 Then
        TextsList.Add(F3.Text)
      End If
      If NumButtonsVar > 4 Then
        TextsList.Add(F4.Text)
      End If
      If NumButtonsVar > 5 Then
        TextsList.Add(F5.Text)
      End If
      Return TextsList
    End Get
    Set(ByVal value As System.Collections.Specialized.StringCollection)
      If value.Count > 0 Then
        Esc.Text = value(0)
      End If
      If value.Count > 1 Then
        F1.Text = value(1)
      End If
      If value.Count > 2 Then
        F2.Text = value(2)
      End If
      If value.Count > 3 Then
        F3.Text = value(3)
      End If
      If value.Count > 4 Then
        F4.Text = value(4)
      End If
      If value.Count > 5 Then
        F5.Text = value(5)
      End If
    End Set
  End Property

#Region "Enabled buttons"

  ''' <summary>
  ''' A disabled button is also skipped by the Esc/F-key handlers below, so disabling it blocks its
  ''' keyboard shortcut too.
  ''' </summary>
  Property EscEnabled() As Boolean
    Get
      Return Esc.Enabled
    End Get
    Set(ByVal value As Boolean)
      Esc.Enabled = value
    End Set
  End Property
  Property F1Enabled() As Boolean
    Get
      Return F1.Enabled
    End Get
    Set(ByVal value As Boolean)
      F1.Enabled = value
    End Set
  End Property
  Property F2Enabled() As Boolean
    Get
      Return F2.Enabled
    End Get
    Set(ByVal value As Boolean)
      F2.Enabled = value
    End Set
  End Property
  Property F3Enabled() As Boolean
    Get
      Return F3.Enabled
    End Get
    Set(ByVal value As Boolean)
      F3.Enabled = value
    End Set
  End Property
  Property F4Enabled() As Boolean
    Get
      Return F4.Enabled
    End Get
    Set(ByVal value As Boolean)
      F4.Enabled = value
    End Set
  End Property
  Property F5Enabled() As Boolean
    Get
      Return F5.Enabled
    End Get
    Set(ByVal value As Boolean)
      F5.Enabled = value
    End Set
  End Property

#End Region

#End Region

#Region "Info2 attributes"

  ''' <summary>
  ''' Acts only while Info2 has no text; otherwise the call does nothing and the flag keeps its old
  ''' value. True collapses Info2 to zero size at the origin. False restores the size and place
  ''' captured in the constructor. A later ReloadInfos with two or more labels sets Info2's Top and
  ''' Height again.
  ''' </summary>
  Property ShowImageOnInfo2() As Boolean
    Get
      Return ShowImageOnInfo2Var
    End Get
    Set(ByVal value As Boolean)
      If Info2.Text = String.Empty Then
        If value Then
          Info2.Size = New Size(0, 0)
          Info2.Location = New Point(0, 0)
        Else
          Info2.Size = Info2Sz
          Info2.Location = Info2Lc
        End If
        Me.ShowImageOnInfo2Var = value
      End If
    End Set
  End Property

#End Region

#Region "Window type"

  ''' <summary>
  ''' Applies the button gradient for the type, then calls Refresh so Paint redraws the title bar in
  ''' the matching colours.
  ''' </summary>
  Property TypeMsgWindow() As enTypeMsgWindow
    Get
      Return TypeWindowVar
    End Get
    Set(ByVal value As enTypeMsgWindow)
      TypeWindowVar = value
      SetTypeMessage()
      Refresh()
    End Set
  End Property

#End Region

#Region "Directory image"

  Property DirectoryImage() As String
    Get
      Return DirectoryImageVar
    End Get
    Set(ByVal value As String)
      DirectoryImageVar = value
    End Set
  End Property

#End Region

#Region "Button"

  Property ButtonPressedIndex() As Integer
    Get
      Return ButtonPressedIndexVar
    End Get
    Set(ByVal value As Integer)
      ButtonPressedIndexVar = value
    End Set
  End Property

#End Region

#Region "Timer"

  ''' <summary>
  ''' These pass straight through to the form's timer, and each tick raises TimerTick.
  ''' </summary>
  Property EnableTimer() As Boolean
    Get
      Return TimerForm.Enabled
    End Get
    Set(ByVal value As Boolean)
      TimerForm.Enabled = value
    End Set
  End Property
  Property IntervalTimer() As Integer
    Get
      Return TimerForm.Interval
    End Get
    Set(ByVal value As Integer)
      TimerForm.Interval = value
    End Set
  End Property

#End Region

#Region "Default font to info"

  ''' <summary>
  ''' Changing this does not touch the labels. It only affects later InfosFonts assignments that
  ''' leave some labels without a font.
  ''' </summary>
  Property DefaultFontInfo() As Font
    Get
      Return DefaultFontVar
    End Get
    Set(ByVal value As Font)
      DefaultFontVar = value
    End Set
  End Property

#End Region

#Region "Recompute automaticaly the heigh"

  ''' <summary>
  ''' The setter does not lay anything out, so set it before the counts, texts or size for it to
  ''' take effect.
  ''' </summary>
  Property AutomaticallyRecomputeHeigh() As Boolean
    Get
      Return AutomaticallyRecomputeHeighVar
    End Get
    Set(ByVal value As Boolean)
      AutomaticallyRecomputeHeighVar = value
    End Set
  End Property

#End Region

#Region "Set controls position"

  ''' <summary>
  ''' In fixed mode the button row is pinned 100 pixels above the window's outer height. Example:
  ''' Height 300 gives Esc.Top 200. The labels are then laid out because their space ends at the
  ''' button row.
  ''' </summary>
  Private Sub SetControlsPosition()
    If Not AutomaticallyRecomputeHeighVar Then
      Me.Esc.Top = Height - 100
      Me.F1.Top = Esc.Top
      Me.F2.Top = Esc.Top
      Me.F3.Top = Esc.Top
      Me.F4.Top = Esc.Top
      Me.F5.Top = Esc.Top
    End If
    Me.ReloadInfos()
  End Sub

#End Region

#Region "Make message"

  Private Sub SetTypeMessage()
    SetButtonFocusColor()
  End Sub
  ''' <summary>
  ''' Esc gets the gradient for the type and the other five copy it, so all six buttons always
  ''' match.
  ''' </summary>
  Private Sub SetButtonFocusColor()
    Select Case Me.TypeWindowVar
      Case enTypeMsgWindow.ERRORWINDOW
        Me.Esc.BackColorGradient = SyriZa.TTBrandRedGraduated
        Me.F1.BackColorGradient = Esc.BackColorGradient
        Me.F2.BackColorGradient = Esc.BackColorGradient
        Me.F3.BackColorGradient = Esc.BackColorGradient
        Me.F4.BackColorGradient = Esc.BackColorGradient
        Me.F5.BackColorGradient = Esc.BackColorGradient
      Case enTypeMsgWindow.HELPWINDOW
        Me.Esc.BackColorGradient = SyriZa.TTBrandGreenGraduated
        Me.F1.BackColorGradient = Esc.BackColorGradient
        Me.F2.BackColorGradient = Esc.BackColorGradient
        Me.F3.BackColorGradient = Esc.BackColorGradient
        Me.F4.BackColorGradient = Esc.BackColorGradient
        Me.F5.BackColorGradient = Esc.BackColorGradient
      Case enTypeMsgWindow.WARNINGWINDOW
        Me.Esc.BackColorGradient = SyriZa.GradientWarning
        Me.F1.BackColorGradient = Esc.BackColorGradient
        Me.F2.BackColorGradient = Esc.BackColorGradient
        Me.F3.BackColorGradient = Esc.BackColorGradient
        Me.F4.BackColorGradient = Esc.BackColorGradient
        Me.F5.BackColorGradient = Esc.BackColorGradient
      Case enTypeMsgWindow.INFOWINDOW
        Me.Esc.BackColorGradient = SyriZa.ColorBrand
        Me.F1.BackColorGradient = Esc.BackColorGradient
        Me.F2.BackColorGradient = Esc.BackColorGradient
        Me.F3.BackColorGradient = Esc.BackColorGradient
        Me.F4.BackColorGradient = Esc.BackColorGradient
        Me.F5.BackColorGradient = Esc.BackColorGradient
    End Select
  End Sub

#End Region

#Region "Reload Infos"

  ''' <summary>
  ''' Lays out only the visible labels. Each text is measured on a one-line basis to guess a line
  ''' count. The code then picks equal slots (fixed mode, all single line), measured heights
  ''' (automatic mode, all single line) or word-wrapped heights (any multi-line text). InfoY tracks
  ''' the bottom of the last label placed.
  ''' </summary>
  Private Sub ReloadInfos()
        If Me.NumInfosVar > 0 Then
            Dim ButtonTop, InfoLabelHeighWidh, InfoY As Integer
            ' The room for labels runs from the title bar to the top of the button row, or to the
            ' window's bottom when no button is shown, less a 20-pixel margin. Example: Esc.Top
            ' 200 and a 40-pixel bar give 200 - 40 - 20 = 140. In automatic mode Esc.Top is where
            ' the previous layout put it.
            If Me.NumberButtons > 0 Then
                ButtonTop = Esc.Top - ColorBar.Height
            Else
                ButtonTop = Height - ColorBar.Height
            End If
            ButtonTop = ButtonTop - 20
            ' A throwaway control supplies a Graphics for MeasureString, and both are disposed
            ' right after the measuring loop.
            Dim aPictureBox As New PictureBox
            Dim MyGraphics As Graphics = aPictureBox.CreateGraphics
            Dim SzInfos() As SizeF = New SizeF(NumInfosVar - 1) {}
            Dim ReportText() As Integer = New Integer(NumInfosVar - 1) {}
            Dim Rest As Integer
            For i As Integer = 0 To NumInfosVar - 1
                SzInfos(i) = MyGraphics.MeasureString(Infos(i), InfosFonts(i))
                ' Estimates lines by dividing the unwrapped width by the usable width and rounding
                ' up. Example: 2000 over 930 is 2 remainder 140, so 3 lines. Anything up to 930
                ' counts as 1.
                If SzInfos(i).Width > Me.Width - 20 Then
                    ReportText(i) = Math.DivRem(Convert.ToInt32(SzInfos(i).Width), Me.Width - 20, Rest)
                    If Rest > 0 Then
                        ReportText(i) += 1
                    End If
                Else
                    ReportText(i) = 1
                End If
            Next
            MyGraphics.Dispose()
            aPictureBox.Dispose()
            Dim FitOneLine As Boolean = True
            ' Integer division gives each label an equal slot. Example: 140 shared by two labels
            ' gives 70 each.
            InfoLabelHeighWidh = ButtonTop \ NumInfosVar
            ' Fixed mode needs every text on one line and no taller than its slot minus 10.
            ' Automatic mode needs only the single line, because it sizes labels from the text
            ' anyway.
            If Not AutomaticallyRecomputeHeighVar Then
                For i As Integer = 0 To NumInfosVar - 1
                    If SzInfos(i).Height > InfoLabelHeighWidh - 10 Or ReportText(i) > 1 Then
                        FitOneLine = False
                        Exit For
                    End If
                Next
            Else
                For i As Integer = 0 To NumInfosVar - 1
                    If ReportText(i) > 1 Then
                        FitOneLine = False
                        Exit For
                    End If
                Next
            End If
            If FitOneLine Then
                ' Example with a 40-pixel bar and 70-pixel slots: Info1 sits at 50 with height 60,
                ' and Info2 sits at 120 with height 60, leaving a 10-pixel gap after each label.
                If Not AutomaticallyRecomputeHeighVar Then
                    If Me.NumInfosVar > 0 Then
                        Info1.Top = ColorBar.Height + 10
                        Info1.Height = InfoLabelHeighWidh - 10
                        InfoY = Info1.Top + Info1.Height
                    End If
                    If Me.NumInfosVar > 1 Then
                        Info2.Top = Info1.Top + InfoLabelHeighWidh
                        Info2.Height = InfoLabelHeighWidh - 10
                        InfoY = Info2.Top + Info2.Height
                    End If
                    If Me.NumInfosVar > 2 Then
                        Info3.Top = Info2.Top + InfoLabelHeighWidh
                        Info3.Height = InfoLabelHeighWidh - 10
                        InfoY = Info3.Top + Info3.Height
                    End If
                    If Me.NumInfosVar > 3 Then
                        Info4.Top = Info3.Top + InfoLabelHeighWidh
                        Info4.Height = InfoLabelHeighWidh - 10
                        InfoY = Info4.Top + Info4.Height
                    End If
                Else
                    ' Automatic single-line layout starts 30 below the bar and stacks labels at
                    ' their measured heights with no gap between them.
                    If Me.NumInfosVar > 0 Then
                        Info1.Top = ColorBar.Height + 30
                        Info1.Height = Convert.ToInt32(SzInfos(0).Height)
                        InfoY = Info1.Top + Info1.Height
                    End If
                    If Me.NumInfosVar > 1 Then
                        Info2.Top = Info1.Top + Info1.Height
                        Info2.Height = Convert.ToInt32(SzInfos(1).Height)
                        InfoY = Info2.Top + Info2.Height
                    End If
                    If Me.NumInfosVar > 2 Then
                        Info3.Top = Info2.Top + Info2.Height
                        Info3.Height = Convert.ToInt32(SzInfos(2).Height)
                        InfoY = Info3.Top + Info3.Height
                    End If
                    If Me.NumInfosVar > 3 Then
                        Info4.Top = Info3.Top + Info3.Height
                        Info4.Height = Convert.ToInt32(SzInfos(3).Height)
                        InfoY = Info4.Top + Info4.Height
                    End If
                End If
            Else
                ' Multi-line layout is used in both modes. Height is the word-wrapped line count
                ' times the one-line height plus 5, with 10 pixels between labels. Example: 3
                ' lines of height 18 give 3 × 18 + 5 = 59.
                For i As Integer = 0 To NumInfosVar - 1
                    Select Case i
                        Case 0
                            Info1.Top = ColorBar.Height + 30
                            Info1.Height = Convert.ToInt32(Math.Round(ComputeNumOfLinesInLabel(Info1.Text, Info1.Font) * SzInfos(i).Height, 0)) + 5
                            InfoY = Info1.Top + Info1.Height
                        Case 1
                            Info2.Top = Info1.Top + 10 + Info1.Height
                            Info2.Height = Convert.ToInt32(Math.Round(ComputeNumOfLinesInLabel(Info2.Text, Info2.Font) * SzInfos(i).Height, 0)) + 5
                            InfoY = Info2.Top + Info2.Height
                        Case 2
                            Info3.Top = Info2.Top + 10 + Info2.Height
                            Info3.Height = Convert.ToInt32(Math.Round(ComputeNumOfLinesInLabel(Info3.Text, Info3.Font) * SzInfos(i).Height, 0)) + 5
                            InfoY = Info3.Top + Info3.Height
                        Case 3
                            Info4.Top = Info3.Top + 10 + Info3.Height
                            Info4.Height = Convert.ToInt32(Math.Round(ComputeNumOfLinesInLabel(Info4.Text, Info4.Font) * SzInfos(i).Height, 0)) + 5
                            InfoY = Info4.Top + Info4.Height
                    End Select
                Next
            End If
            ' Example: the last label ends at 200 and Esc is 40 high, so the buttons move to 220
            ' and the height becomes 220 + 40 + 10 + 20 = 290. The result is never below 150.
            ' Without buttons it is the last label's bottom plus 30.
            If AutomaticallyRecomputeHeighVar Then
                If NumButtonsVar > 0 Then
                    Esc.Top = InfoY + 20
                    F1.Top = Esc.Top
                    F2.Top = Esc.Top
                    F3.Top = Esc.Top
                    F4.Top = Esc.Top
                    F5.Top = Esc.Top
                    InfoY = Esc.Top + Esc.Height + 10
                Else
                    InfoY = InfoY + 10
                End If
                InfoY = InfoY + 20
                If InfoY < MinimumWindowHeight Then
                    InfoY = MinimumWindowHeight
                End If
        ' Writing MyBase.Height skips the overridden Height setter, so this resize does not call
        ' SetControlsPosition and ReloadInfos again.
        If InfoY <> MyBase.Height Then
                    MyBase.Height = InfoY
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts word-wrapped lines starting from 1. It walks from space to space, measuring the text
    ''' from the current line start to the end of each word. When that exceeds Width - 20, it adds a
    ''' line and moves the line start to that word. At the last word it measures the remaining tail,
    ''' adding one more line if that too is wider. A single word wider than the limit is never
    ''' split. Text with no spaces is measured whole.
    ''' </summary>
    Private Function ComputeNumOfLinesInLabel(ByVal Msg As String, ByVal MsgFont As Font) As Integer
        Dim index As Integer = 0, oldindex As Integer
        Dim AccMessage As String = String.Empty, RestMessage As String = String.Empty
        Dim picbox As New PictureBox, NumLines As Integer = 1, MyGraphics As Graphics = picbox.CreateGraphics()
        Dim LBound As Integer = 0, UBoundMeasured As Boolean = False
        oldindex = index
        Do
            oldindex = index
            ' oldindex keeps the start of the word being tested, so an overflowing word becomes
            ' the first word of the next line.
            index = Msg.IndexOf(" "c, index)
            If Not index = -1 Then
                AccMessage = Msg.Substring(LBound, index - LBound)
                RestMessage = Msg.Substring(index)
                index += 1
                If MyGraphics.MeasureString(AccMessage, MsgFont).Width > Width - 20 Then
                    LBound = oldindex
                    NumLines += 1
                    UBoundMeasured = True
                End If
            Else
                If UBoundMeasured = False Then
                    If MyGraphics.MeasureString(Msg, MsgFont).Width > Width - 20 Then
                        NumLines += 1
                    End If
                Else
                    If MyGraphics.MeasureString(AccMessage + RestMessage, MsgFont).Width > Width - 20 Then
                        NumLines += 1
                    End If
                End If
            End If
        Loop While index <> -1
        MyGraphics.Dispose()
        picbox.Dispose()
        Return NumLines
    End Function

#End Region

#Region "On key press"

  Event SecterCharPress()
  ''' <summary>
  ''' Fires SecterCharPress when the typed character equals SecretChar.
  ''' </summary>
  Private Sub TTMsgWindow_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
    Select Case e.KeyChar
      Case SecretCharVar
        RaiseEvent SecterCharPress()
    End Select
  End Sub

#End Region

#Region "On key down"

  ''' <summary>
  ''' Each test rejects only an exact Alt, Control or Shift modifier, so combinations such as
  ''' Ctrl+Shift still pass. A key press focuses its button here, and the matching key up clicks it.
  ''' </summary>
  Private Sub TTMsgWindow_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
    If Not e.Modifiers = Keys.Alt And Not e.Modifiers = Keys.Control And Not e.Modifiers = Keys.Shift Then
      Select Case e.KeyCode
        Case Keys.Escape
          If Esc.Visible And Esc.Enabled Then
            Esc.Focus()
          End If
        Case Keys.F1
          If F1.Visible And F1.Enabled Then
            F1.Focus()
          End If
        Case Keys.F2
          If F2.Visible And F2.Enabled Then
            F2.Focus()
          End If
        Case Keys.F3
          If F3.Visible And F3.Enabled Then
            F3.Focus()
          End If
        Case Keys.F4
          If F4.Visible And F4.Enabled Then
            F4.Focus()
          End If
        Case Keys.F5
          If F5.Visible And F5.Enabled Then
            F5.Focus()
          End If
      End Select
    End If
  End Sub

#End Region

#Region "On key up"

  ''' <summary>
  ''' Same modifier filter as KeyDown. Only a visible, enabled button is clicked, so hidden or
  ''' disabled buttons ignore their key.
  ''' </summary>
  Private Sub TTMsgWindow_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
    If Not e.Modifiers = Keys.Alt And Not e.Modifiers = Keys.Control And Not e.Modifiers = Keys.Shift Then
      Select Case e.KeyCode
        Case Keys.Escape
          If Esc.Visible And Esc.Enabled Then
            Esc.PerformClick()
          End If
        Case Keys.F1
          If F1.Visible And F1.Enabled Then
            F1.PerformClick()
          End If
        Case Keys.F2
          If F2.Visible And F2.Enabled Then
            F2.PerformClick()
          End If
        Case Keys.F3
          If F3.Visible And F3.Enabled Then
            F3.PerformClick()
          End If
        Case Keys.F4
          If F4.Visible And F4.Enabled Then
            F4.PerformClick()
          End If
        Case Keys.F5
          If F5.Visible And F5.Enabled Then
            F5.PerformClick()
          End If
      End Select
    End If
  End Sub

#End Region

#Region "Click Events"

  Event EscClick()
  ''' <summary>
  ''' The index is stored before the event is raised, so a handler can read ButtonPressedIndex to
  ''' learn which button was pressed.
  ''' </summary>
  Private Sub Esc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Esc.Click
    ButtonPressedIndexVar = 0
    RaiseEvent EscClick()
  End Sub

  Event F1Click()
  Private Sub F1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F1.Click
    ButtonPressedIndexVar = 1
    RaiseEvent F1Click()
  End Sub

  Event F2Click()
  Private Sub F2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F2.Click
    ButtonPressedIndexVar = 2
    RaiseEvent F2Click()
  End Sub

  Event F3Click()
  Private Sub F3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F3.Click
    ButtonPressedIndexVar = 3
    RaiseEvent F3Click()
  End Sub

  Event F4Click()
  Private Sub F4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F4.Click
    ButtonPressedIndexVar = 4
    RaiseEvent F4Click()
  End Sub

  Event F5Click()
  Private Sub F5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F5.Click
    ButtonPressedIndexVar = 5
    RaiseEvent F5Click()
  End Sub

#End Region

#Region "Timer"

  Event TimerTick()
  ''' <summary>
  ''' Passes each timer tick on to the form's listeners, which turn the timer on through EnableTimer
  ''' and set its rate through IntervalTimer.
  ''' </summary>
  Private Sub TimerForm_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerForm.Tick
    RaiseEvent TimerTick()
  End Sub

#End Region

#Region "Form Activated"

  ''' <summary>
  ''' The tab order rotates so the selected button gets 0 and the rest follow in the cycle Esc,
  ''' F1…F5. Example: 2 gives F2=0, F3=1, F4=2, F5=3, Esc=4, F1=5. Values outside 0–5 leave the
  ''' order and focus unchanged. DoEvents then processes pending messages.
  ''' </summary>
  Private Sub TTMsgWindow_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
    Select Case Me.SelectedButtonVar
      Case 0
        Esc.TabIndex = 0
        F1.TabIndex = 1
        F2.TabIndex = 2
        F3.TabIndex = 3
        F4.TabIndex = 4
        F5.TabIndex = 5
        Esc.Focus()
        Esc.Select()
      Case 1
        Esc.TabIndex = 5
        F1.TabIndex = 0
        F2.TabIndex = 1
        F3.TabIndex = 2
        F4.TabIndex = 3
        F5.TabIndex = 4
        F1.Focus()
        F1.Select()
      Case 2
        Esc.TabIndex = 4
        F1.TabIndex = 5
        F2.TabIndex = 0
        F3.TabIndex = 1
        F4.TabIndex = 2
        F5.TabIndex = 3
        F2.Focus()
        F2.Select()
      Case 3
        Esc.TabIndex = 3
        F1.TabIndex = 4
        F2.TabIndex = 5
        F3.TabIndex = 0
        F4.TabIndex = 1
        F5.TabIndex = 2
        F3.Focus()
        F3.Select()
      Case 4
        Esc.TabIndex = 2
        F1.TabIndex = 3
        F2.TabIndex = 4
        F3.TabIndex = 5
        F4.TabIndex = 0
        F5.TabIndex = 1
        F4.Focus()
        F4.Select()
      Case 5
        Esc.TabIndex = 1
        F1.TabIndex = 2
        F2.TabIndex = 3
        F3.TabIndex = 4
        F4.TabIndex = 5
        F5.TabIndex = 0
        F5.Focus()
        F5.Select()
    End Select
    Application.DoEvents()
  End Sub

#End Region

#Region "Types Window"

  Enum enTypeMsgWindow
    HELPWINDOW
    WARNINGWINDOW
    INFOWINDOW
    ERRORWINDOW
  End Enum

#End Region

#Region "Paint"

  ''' <summary>
  ''' Both rectangles are copied from the bar's bounds in the constructor and are not updated
  ''' afterwards.
  ''' </summary>
  Dim colorBarRect As Rectangle
  Dim _titleRect As Rectangle
  Dim _titleAlignment As StringFormat
  Dim _title_color As Pen
    ''' <summary>
    ''' Fills the whole client area with a gray gradient, then fills the bar with the colour for the
    ''' window type. INFOWINDOW reuses the background gray here. The title is then drawn in
    ''' _titleRect with a dark gradient brush and the stored alignment.
    ''' </summary>
    Private Sub TTMsgWindow_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    SyriZa.TTRoundFill(SyriZa.TTMessageMediumGrayGraduated, Me.ClientRectangle(), e.Graphics)
    Select Case Me.TypeMsgWindow
      Case enTypeMsgWindow.INFOWINDOW
        SyriZa.TTGradientFill(SyriZa.TTMessageMediumGrayGraduated, colorBarRect, e.Graphics, 0, -90)
        e.Graphics.DrawString(_title, _titleFont, _
                              SyriZa.GetGradient(_titleRect, SyriZa.GradientDark, 90), _
                               _titleRect, _titleAlignment)
      Case enTypeMsgWindow.HELPWINDOW
        SyriZa.TTGradientFill(SyriZa.GradientHelp, colorBarRect, e.Graphics, 0, -90)
        e.Graphics.DrawString(_title, _titleFont, _
                              SyriZa.GetGradient(_titleRect, SyriZa.GradientDark, 90), _
                               _titleRect, _titleAlignment)
      Case enTypeMsgWindow.WARNINGWINDOW
        SyriZa.TTGradientFill(SyriZa.GradientWarning, colorBarRect, e.Graphics, 0, -90)
        e.Graphics.DrawString(_title, _titleFont, _
                              SyriZa.GetGradient(_titleRect, SyriZa.GradientDark, 90), _
                               _titleRect, _titleAlignment)
      Case enTypeMsgWindow.ERRORWINDOW
        SyriZa.TTGradientFill(SyriZa.GradientError, colorBarRect, e.Graphics, 0, -90)
        e.Graphics.DrawString(_title, _titleFont, _
                              SyriZa.GetGradient(_titleRect, SyriZa.GradientDark, 90), _
                               _titleRect, _titleAlignment)
    End Select
  End Sub

#End Region

#Region "Set button brand"

''' <summary>
'''  Set the buttons brand
''' </summary>
''' <param name="use">True or False</param>
  Public Sub SetButtonBrand(ByVal use As Boolean)
    Esc.UseColorBrand = use
    F1.UseColorBrand = use
    F2.UseColorBrand = use
    F3.UseColorBrand = use
    F4.UseColorBrand = use
    F5.UseColorBrand = use
  End Sub

#End Region


End Class
End Namespace
