' Paints a round gauge-style display: a ring of 32 tick marks around a filled circle holding the
' title, the value text to the right of the circle and the measure unit under the value. The value
' is kept as a string, and each paint parses it, runs CheckLimits to choose between the normal and
' over-limit colour, and may swap in the before-minimum or after-maximum text. The Resize handler
' lays out the title, value and unit rectangles that OnPaint draws into, and the property setters
' call Invalidate so changes reach the screen. When CanBeManual is set, a click or PerformClick
' opens a temporary TextBox whose Enter key writes Value and marks it manual.
Imports JalbeTra.TTEnum.PC104
Imports JalbeTra.TTTraceLib

Namespace ValsaTra
''' <summary>
'''  This control mirrors the behavior of the old TTRpm.VBX
''' </summary>
''' <remarks></remarks>
Public Class TTRpm

#Region "Variable"

    ''' <summary>
    ''' Reused by every paint; OnPaint sets it to bottom-left alignment each time before drawing the
    ''' value inside recValue.
    ''' </summary>
    Private sFormat As StringFormat

    Private m_limitType As enLimitType

    ''' <summary>
    ''' Replacement texts: when non-empty, OnPaint draws them instead of the value once the parsed
    ''' number passes Maximum or falls under Minimum.
    ''' </summary>
    Private m_valueToShowAfterMaximum As String
    Private m_valueToShowBeforeMinimum As String

    ''' <summary>
    ''' Kept as text so placeholders such as "----" and "---" can be shown; its numeric meaning is
    ''' recovered by parsing at paint time.
    ''' </summary>
    Private m_value As String
    Private m_valueFont As Font

    Private m_measureUnit As String
    Private m_measureUnitFont As Font
    Private m_measureUnitColor As Color

    Private m_hasLimits As Boolean
    Private m_UpperLimit As Double
    Private m_LowerLimit As Double

    ''' <summary>
    ''' m_canBeManual decides whether a click opens the input box; m_isValueManual selects
    ''' ValueColorManual and is cleared by Value for integer-looking text.
    ''' </summary>
    Private m_canBeManual As Boolean
    Private m_isValueManual As Boolean
    Private m_decimalSeparator As Char

    ''' <summary>
    ''' Bounds for the substitute texts, not for the coloured limits; the Minimum and Maximum
    ''' setters keep m_minimum at or below m_maximum.
    ''' </summary>
    Private m_minimum As Double
    Private m_maximum As Double


    Private m_TitleExpFootFont As Font
    Private m_MeasureUnitFoot As String
    Private m_MeasureUnitExpFootFont As Font
    Private m_MeasureUnitExponent As String
    Private m_TitleFont As Font
    Private m_Title As String

    Private m_TitleColor As Color
    Private m_ValueColorManual As Color
    Private m_ValueColorOverLimit As Color
    Private m_ValueColor As Color

    ''' <summary>
    ''' Numeric copy of m_value written by CheckLimits; a value that does not parse becomes
    ''' m_minimum - 1.
    ''' </summary>
    Private m_dValue As Double

    Private m_TitleExponent As String
    Private m_TitleFoot As String

    Private sizeSourceBack As Size
    ''' <summary>
    ''' Set only in the Resize handler, from the control's Height and Width; OnPaint draws the
    ''' title, value and unit into them.
    ''' </summary>
    Private recTitle As Rectangle
    Private recText As Rectangle
    Private recUnit As Rectangle
    Private recValue As Rectangle
#End Region

#Region "Property Accessor"

    ''' <summary>
    ''' Each Custom property below stores its field and, apart from CharDecimalSeparator, calls
    ''' Invalidate so the next OnPaint reflects the change.
    ''' </summary>
    <ComponentModel.Description("Gets or sets the limit type")> _
    <ComponentModel.Category("Custom")> _
    Public Property LimitType() As enLimitType
        Get
            Return m_limitType
        End Get
        Set(ByVal value As enLimitType)
            m_limitType = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Displayed title")> _
    <ComponentModel.Category("Custom")> _
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Value to show if it is greater than the maximum value")> _
    <ComponentModel.Category("Custom")> _
    Public Property ValueToShowAfterMaximum() As String
        Get
            Return m_valueToShowAfterMaximum
        End Get
        Set(ByVal value As String)
            m_valueToShowAfterMaximum = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Value to show if it is less than the minimum value")> _
    <ComponentModel.Category("Custom")> _
    Public Property ValueToShowBeforeMinimum() As String
        Get
            Return m_valueToShowBeforeMinimum
        End Get
        Set(ByVal value As String)
            m_valueToShowBeforeMinimum = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Category("Custom")> _
    <ComponentModel.Description("The displayed value")> _
    Public Property Value() As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)

            ' Assigning the same text again returns at once, without repainting.
            If value.CompareTo(m_value) = 0 Then
                Exit Property
            Else
                Dim bIsValueNumber As Boolean
                Dim dValue As Double
                bIsValueNumber = Double.TryParse(value, dValue)
                ' Three outcomes: the dash placeholders are stored as they are; text with no "."
                ' that parses as a number in the current culture, e.g. "1500", is stored and
                ' clears the manual flag; anything else, e.g. "12.5", is stored and leaves the
                ' manual flag as it was.
                If value.CompareTo("----") = 0 Or value.CompareTo("---") = 0 Then
                    m_value = value

                ElseIf value.Contains(".") = False AndAlso bIsValueNumber Then
                    m_value = value
                    m_isValueManual = False
                Else
                    m_value = (value)

                End If
                Me.Invalidate()
            End If
        End Set
    End Property

    <ComponentModel.Description("The font of the value")> _
    <ComponentModel.Category("Custom")> _
    Public Property ValueFont() As Font
        Get
            Return m_valueFont
        End Get
        Set(ByVal value As Font)
            m_valueFont = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("The font of the title")> _
    <ComponentModel.Category("Custom")> _
    Public Property TitleFont() As Font
        Get
            Return m_TitleFont
        End Get
        Set(ByVal value As Font)
            m_TitleFont = value
            Me.Invalidate()
        End Set
    End Property


    <ComponentModel.Description("The measure unit of the value")> _
    <ComponentModel.Category("Custom")> _
    Public Property MeasureUnit() As String
        Get
            Return m_measureUnit
        End Get
        Set(ByVal value As String)
            m_measureUnit = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("The font of the measure unit")> _
    <ComponentModel.Category("Custom")> _
    Public Property MeasureUnitFont() As Font
        Get
            Return m_measureUnitFont
        End Get
        Set(ByVal value As Font)
            m_measureUnitFont = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("GColor of the measure unit")> _
    <ComponentModel.Category("Custom")> _
    Public Property MeasureUnitColor() As Color
        Get
            Return m_measureUnitColor
        End Get
        Set(ByVal value As Color)
            m_measureUnitColor = value
            Me.Invalidate()
        End Set
    End Property


    <ComponentModel.Description("Gets or sets the value indicating if the limit of the value must be visualized.")> _
    <ComponentModel.Category("Custom")> _
    Public Property HasLimits() As Boolean
        Get
            Return m_hasLimits
        End Get
        Set(ByVal value As Boolean)
            m_hasLimits = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("The value of the LowerLimit.")> _
    <ComponentModel.Category("Custom")> _
    Public Property LowerLimit() As Double
        Get
            Return m_LowerLimit
        End Get
        Set(ByVal value As Double)
            m_LowerLimit = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Gets or sets the value of the UpperLimit.")> _
    <ComponentModel.Category("Custom")> _
    Public Property UpperLimit() As Double
        Get
            Return m_UpperLimit
        End Get
        Set(ByVal value As Double)
            m_UpperLimit = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Can the value be inserted manually.")> _
    <ComponentModel.Category("Custom")> _
    Public Property CanBeManual() As Boolean
        Get
            Return m_canBeManual
        End Get

        Set(ByVal value As Boolean)
            ' Only governs boxes opened from now on; a box already open stays until Enter or loss
            ' of focus.
            m_canBeManual = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Is the value inserted manually.")> _
    <ComponentModel.Category("Custom")> _
    Public Property IsValueManual() As Boolean
        Get
            Return m_isValueManual
        End Get
        Set(ByVal value As Boolean)
            ' Normally set by the Enter handler of the input box; the Value setter clears it again
            ' when integer-like text is assigned.
            m_isValueManual = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Character used as decimal separator")> _
    <ComponentModel.Category("Custom")> _
    Public Property CharDecimalSeparator() As Char
        Get

            Return m_decimalSeparator
        End Get
        Set(ByVal value As Char)


            Dim nfi As System.Globalization.NumberFormatInfo = CType(Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone, System.Globalization.NumberFormatInfo)

            Dim previousDecimalSeparator As Char = m_decimalSeparator
            m_decimalSeparator = value


            ' Rewrites the stored text to the new separator, e.g. "12.5" becomes "12,5" when the
            ' separator goes from '.' to ','; the "----" placeholder is skipped, and the control
            ' repaints only if a replacement happened.
            If m_value <> "----" Then
                If m_value.Contains(previousDecimalSeparator.ToString) Then
                    m_value = m_value.ToString.Replace(previousDecimalSeparator, value)
                    Me.Invalidate()
                End If
            End If

        End Set
    End Property

    <ComponentModel.Description("Minimum limit")> _
    <ComponentModel.Category("Custom")> _
    Public Property Minimum() As Double
        Get
            Return m_minimum
        End Get
        Set(ByVal value As Double)
            m_minimum = value
            ' Clamped to the current Maximum, so order matters: with 0..100, setting Minimum to
            ' 150 yields 100; raise Maximum first when moving both bounds up.
            If m_minimum > m_maximum Then m_minimum = m_maximum
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Maximum limit")> _
    <ComponentModel.Category("Custom")> _
    Public Property Maximum() As Double
        Get
            Return m_maximum
        End Get
        Set(ByVal value As Double)
            m_maximum = value
            ' Mirror of the Minimum clamp: a Maximum below the current Minimum is raised to it.
            If m_maximum < m_minimum Then m_maximum = m_minimum
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Gets or sets the exponent of the title.")> _
    <ComponentModel.Category("Custom")> _
    Public Property TitleExponent() As String
        Get
            Return m_TitleExponent
        End Get
        Set(ByVal value As String)
            m_TitleExponent = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Gets or sets the foot of the title.")> _
    <ComponentModel.Category("Custom")> _
    Public Property TitleFoot() As String
        Get
            Return m_TitleFoot
        End Get
        Set(ByVal value As String)
            m_TitleFoot = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Gets or sets the font of the exponent and/or foot.")> _
    <ComponentModel.Category("Custom")> _
Public Property TitleExpFootFont() As Font
        Get
            Return m_TitleExpFootFont
        End Get
        Set(ByVal value As Font)
            m_TitleExpFootFont = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Exponent of the measure unit")> _
    <ComponentModel.Category("Custom")> _
    Public Property MeasureUnitExponent() As String
        Get
            Return m_MeasureUnitExponent
        End Get
        Set(ByVal value As String)
            m_MeasureUnitExponent = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Footer of the measure unit")> _
    <ComponentModel.Category("Custom")> _
    Public Property MeasureUnitFoot() As String
        Get
            Return m_MeasureUnitFoot
        End Get
        Set(ByVal value As String)
            m_MeasureUnitFoot = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Font of the footer and exponent of the measure unit")> _
    <ComponentModel.Category("Custom")> _
Public Property MeasureUnitExpFootFont() As Font
        Get
            Return m_MeasureUnitExpFootFont
        End Get
        Set(ByVal value As Font)
            m_MeasureUnitExpFootFont = value
            Me.Invalidate()

        End Set
    End Property

    <ComponentModel.Description("Color of the value")> _
    <ComponentModel.Category("Custom")> _
    Public Property ValueColor() As Color
        Get
            Return m_ValueColor
        End Get
        Set(ByVal value As Color)
            m_ValueColor = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Color of the value when its over limits")> _
    <ComponentModel.Category("Custom")> _
    Public Property ValueColorOverLimit() As Color
        Get
            Return m_ValueColorOverLimit
        End Get
        Set(ByVal value As Color)
            m_ValueColorOverLimit = value
            Me.Invalidate()
        End Set
    End Property

    <ComponentModel.Description("Color of the manual value")> _
    <ComponentModel.Category("Custom")> _
    Public Property ValueColorManual() As Color
        Get
            Return m_ValueColorManual
        End Get
        Set(ByVal value As Color)
            m_ValueColorManual = value
            Me.Invalidate()
        End Set
    End Property


    <ComponentModel.Description("Color of the title")> _
    <ComponentModel.Category("Custom")> _
    Public Property TitleColor() As Color
        Get
            Return m_TitleColor
        End Get
        Set(ByVal value As Color)
            m_TitleColor = value
            Me.Invalidate()
        End Set
    End Property



#End Region

#Region "Method"

    Private cultureNumberFormat As Char

    ''' <summary>
    ''' Gives the fields their defaults, so that the control paints before a caller sets anything:
    ''' the string format, the tick and circle brushes in the family's dark grey, the fonts, "----"
    ''' as value, empty title and unit strings, and the value colours.
    ''' </summary>
    Public Sub New()
        sFormat = New StringFormat
        TTDarkDarkGray = New SolidBrush(Color.FromArgb(255, 50, 50, 50))
        _circleBrush = New SolidBrush(Color.FromArgb(255, 50, 50, 50))
        ' The dash placeholder: Value stores it untouched, CharDecimalSeparator skips it and
        ' CheckLimits turns it into Minimum - 1.
        m_value = "----"
        m_Title = String.Empty
        m_TitleExponent = String.Empty
        m_TitleFoot = String.Empty
        m_measureUnit = String.Empty
        m_MeasureUnitExponent = String.Empty
        m_MeasureUnitFoot = String.Empty
        m_valueToShowAfterMaximum = String.Empty
        m_valueToShowBeforeMinimum = String.Empty
        m_TitleFont = New Font("Arial", 12, FontStyle.Bold)
        m_TitleExpFootFont = New Font("Arial", 8, FontStyle.Bold)
        m_valueFont = New Font("Arial", 36, FontStyle.Bold)
        m_measureUnitFont = New Font("Arial", 14, FontStyle.Bold)
        m_MeasureUnitExpFootFont = New Font("Arial", 8, FontStyle.Bold)
        m_decimalSeparator = "."c
        m_TitleColor = Color.White
        m_measureUnitColor = Color.White
        m_ValueColor = Color.White
        m_ValueColorOverLimit = Color.Red
        m_ValueColorManual = Color.Yellow
        InitializeComponent()
    End Sub

    'metodo per permettere l'inserimento di un valore attraverso il codice cliccando sul controllo
    Public Shadows Sub PerformClick()
        ' Same path as a user click, so nothing opens unless CanBeManual is True.
        ShowInputValue()
    End Sub

    'gestione dell'evento click sul controllo
    Private Sub TTRpm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ShowInputValue()
    End Sub


    'cattura il tasto invio e scrive il nuovo valore nella proprietà Value
    Private Sub inputValue_EditKeyPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        'aggiorna il valore del control al tasto invio e lo rendo Not enable
        If e.KeyChar = Chr(13) Then
            ' Only Enter (character 13) commits. Value is assigned before the manual flag because
            ' the Value setter clears that flag for integer text; setting the flag afterwards
            ' keeps a typed "1500" shown in the manual colour.
            Me.Value = CType(sender, TextBox).Text
            'imposto la variabile m_isValueManual = true solo se il tasto invio è premuto
            Me.m_isValueManual = True
            ' Disposing the box takes it off the control, which ends the edit.
            CType(sender, TextBox).Dispose()

            Me.Invalidate()
        End If
    End Sub

    'se clicco sim deve visualizzare la txtbox e resta abilitata fino a che non clicco fuori
    Private Sub inputValue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Leaving the box discards the typed text; only Enter commits it.
        ' Under Mono, disposing the focused box raises LostFocus again, so the handler goes first.
        RemoveHandler CType(sender, TextBox).LostFocus, AddressOf inputValue_LostFocus
        CType(sender, TextBox).Dispose()
        Me.Invalidate()
    End Sub

    'visualizza la casella di testo dove inserire il numero
    Private Sub ShowInputValue()
        ' Builds a fresh box on every call, sized from the control: font size Height/3.3, top at
        ' Height/4, left at Width/2 and width 45% of Width; a 400x99 control gives size 30, top
        ' 25, left 200 and width 180. The box starts with the current Value and takes focus so
        ' typing goes straight into it.
        If CanBeManual Then

            Dim inputValue As TextBox = New TextBox
            inputValue.Font = New Font(Me.ValueFont.Name, Me.Size.Height / 3.3F, Me.ValueFont.Style)
            inputValue.Top = CInt(Me.Size.Height / 4.0)
            inputValue.Left = CInt(Me.Size.Width / 2.0)
            inputValue.Width = CType((Me.Size.Width * 0.45), Integer)
            inputValue.TextAlign = HorizontalAlignment.Center
            ' LostFocus discards the edit and KeyPress commits it on Enter; both handlers get the
            ' box itself as sender.
            AddHandler inputValue.LostFocus, AddressOf inputValue_LostFocus
            AddHandler inputValue.KeyPress, AddressOf inputValue_EditKeyPressed
            inputValue.Text = Me.Value
            Me.Controls.Add(inputValue)
            inputValue.Focus()
        End If
    End Sub


#End Region

#Region "Paint"

    ''' <summary>
    ''' Lays out the drawing rectangles from the current size. recTitle is the square of side
    ''' 0.6*Height starting at Height/5, matching the circle OnPaint fills; recValue starts 30
    ''' pixels right of it with the same top and height; recUnit shares recValue's X and width and
    ''' takes the bottom quarter of the control. For a 400x100 control: recTitle (20,20,60,60),
    ''' recValue (110,20,310,60), recUnit (110,75,310,25).
    ''' </summary>
    Private Sub TTRpm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        'spostanmento di recTitle
        recTitle.X = CInt(Me.Height / 5)
        recTitle.Y = CInt(Me.Height / 5)
        recTitle.Width = CInt(Me.Height - Me.Height / 2.5)
        recTitle.Height = CInt(Me.Height - Me.Height / 2.5)

        'spostamento di recValue
        recValue.X = recTitle.X + recTitle.Width + 30
        recValue.Y = recTitle.Y
        recValue.Width = Me.Width - recTitle.Width - 30
        recValue.Height = recTitle.Height

        'spostamento di recUnit
        recUnit.Width = recValue.Width
        recUnit.Height = CType(Me.Height / 4.0F, Integer)
        recUnit.X = recValue.X
        recUnit.Y = Me.Height - recUnit.Height

    End Sub

    ''' <summary>
    ''' CircleBrush
    ''' </summary>
    ''' <remarks></remarks>
    Private _circleBrush As SolidBrush

    ''' <summary>
    ''' CircleBrush property accessor
    ''' </summary>
    ''' <value>a circle brush of the backgound circle</value>
    ''' <returns>_circleBrush</returns>
    ''' <remarks></remarks>
    <ComponentModel.Description("Color of the circle behind title")> _
    <ComponentModel.Category("Custom")> _
    Public Property TitleBackgroundColor() As Color
        Get
            ' Backed by the brush itself: the getter reads its colour and the setter swaps in a
            ' new brush; the default is the same dark grey as the unlit ticks.
            Return _circleBrush.Color
        End Get
        Set(value As Color)
            _circleBrush = New SolidBrush(value)
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Metodo richiamato per il paint del controllo
    ''' </summary>
    ''' <param name="e">The System.Windows.Forms.PaintEventArgs that contains the event data.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        MyBase.OnPaint(e)

        'impostazioni grafiche
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        'controlla se il valore è in range
        CheckLimits()


        'dichiara e inizializza le variabili
        Dim increment As Single
        ' The dial is sized by Height alone and drawn from the top-left corner, so its diameter
        ' follows the control's height whatever the width.
        Dim side As Single = Me.Height
        Dim penWidth As Single

        Dim left As Single = 0
        Dim top As Single = 0
        Dim radius As Integer = 75

        'calcola lo spessore della penna
        penWidth = side / 300

        Dim dValue As Double
        increment = 0.0F
        ' Draws 32 ticks, one every 11.25 degrees. Each pass moves the origin to the dial centre,
        ' rotates, fills a bar from side/3 to 5*side/12 out and side/24 thick, then resets the
        ' transform so the next angle starts fresh; with side 120 the bar runs 40 to 50 out and is
        ' 5 thick. GDI+ turns positive angles clockwise on screen, so 90 through 270 inclusive (17
        ' ticks: bottom, left and top) are light grey and the other 15 use the dark brush.
        Do While increment < 360.0F

            'traslo il foglio al centro del controllo
            e.Graphics.TranslateTransform(left + (side / 2),
                                          top + (side / 2))

            'ruoto il foglio di grafica
            e.Graphics.RotateTransform(increment)

            If increment >= 90 And increment <= 270 Then
                e.Graphics.FillRectangle(Brushes.LightGray,
                                     side / 3,
                                     -(side / 48),
                                     side / 12,
                                     side / 24)

            Else
                e.Graphics.FillRectangle(TTDarkDarkGray,
                                     side / 3,
                                     -(side / 48),
                                     side / 12,
                                     side / 24)
            End If

            'ripristino del foglio senza rotazione o traslazione
            e.Graphics.ResetTransform()

            increment += 11.25
        Loop

        ' disegno sfondo: CircleBrush
        e.Graphics.FillEllipse(_circleBrush, _
                               left + (side / 5),
                               top + (side / 5),
                               CType(side - (side / 2.5), Single),
                               CType(side - (side / 2.5), Single))


        'disegna Title
        If Me.Enabled = True Then
            ' The circle filled just above spans 0.2 to 0.8 of the height (radius 0.3*side), so
            ' the ticks starting at side/3 sit just outside it. The title is filled as a path
            ' centred in recTitle, in TitleColor when enabled and plain grey when disabled.
            e.Graphics.FillPath(New SolidBrush(Me.m_TitleColor), JalbeTra.ValsaTra.SyriZa.DrawString(Me.m_Title, Me.m_TitleFont, Me.m_TitleExponent, Me.m_TitleFoot, Me.m_TitleExpFootFont, Me.recTitle, ContentAlignment.MiddleCenter))
        Else
            e.Graphics.FillPath(Brushes.Gray, JalbeTra.ValsaTra.SyriZa.DrawString(Me.m_Title, Me.m_TitleFont, Me.m_TitleExponent, Me.m_TitleFoot, Me.m_TitleExpFootFont, Me.recTitle, ContentAlignment.MiddleCenter))
        End If

        'disegna MeasureUnit
        If Me.Enabled = True Then
            ' The unit is filled the same way, but anchored top-left in recUnit.
            e.Graphics.FillPath(New SolidBrush(Me.m_measureUnitColor), JalbeTra.ValsaTra.SyriZa.DrawString(Me.m_measureUnit, Me.m_measureUnitFont, Me.m_MeasureUnitExponent, Me.m_MeasureUnitFoot, Me.m_MeasureUnitExpFootFont, Me.recUnit, ContentAlignment.TopLeft))
        Else
            e.Graphics.FillPath(Brushes.Gray, JalbeTra.ValsaTra.SyriZa.DrawString(Me.m_measureUnit, Me.m_measureUnitFont, Me.m_MeasureUnitExponent, Me.m_MeasureUnitFoot, Me.m_MeasureUnitExpFootFont, Me.recUnit, ContentAlignment.TopLeft))
        End If

        Dim previousseparator As Char = "."c
        ' Parses the value after turning '.' into the current culture's decimal separator, so
        ' "12.5" reads as 12.5 under a comma culture too. On failure dValue stays 0, so "----" is
        ' compared with the bounds below as 0.
        Double.TryParse(m_value.Replace(previousseparator, Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator.Chars(0)),
                        Globalization.NumberStyles.Any,
                        System.Globalization.NumberFormatInfo.CurrentInfo,
                        dValue)

        'gestione paint del valore
        sFormat.LineAlignment = StringAlignment.Far
        sFormat.Alignment = StringAlignment.Near

        Dim Valuebrush As Brush

        ' Colour precedence: manual entry first, then in-limits versus over-limit as found by
        ' CheckLimits; a disabled control overrides all of them with grey.
        If (m_isValueManual = True) Then
            Valuebrush = New SolidBrush(m_ValueColorManual)
        Else
            If m_ValueInLimits = True Then
                Valuebrush = New SolidBrush(m_ValueColor)
            Else
                Valuebrush = New SolidBrush(m_ValueColorOverLimit)
            End If
        End If
        If (Me.Enabled = False) Then
            Valuebrush = New SolidBrush(System.Drawing.Color.Gray)
        End If

        ' Substitute texts apply only when non-empty; the Maximum test is checked first, and the
        ' stored text is drawn when neither applies.
        If dValue > m_maximum AndAlso (m_valueToShowAfterMaximum <> "") Then

            e.Graphics.DrawString(m_valueToShowAfterMaximum, m_valueFont, Valuebrush, recValue, sFormat)

        Else
            If dValue < Minimum AndAlso m_valueToShowBeforeMinimum <> "" Then

                e.Graphics.DrawString(m_valueToShowBeforeMinimum, m_valueFont, Valuebrush, recValue, sFormat)

            Else
                e.Graphics.DrawString(m_value, m_valueFont, Valuebrush, recValue, sFormat)

            End If
        End If
    End Sub


    ''' <summary>
    ''' Brush for the ticks outside the 90 to 270 degree band; created in the constructor.
    ''' </summary>
    Private TTDarkDarkGray As SolidBrush

    ''' <summary>
    ''' Written by CheckLimits on each paint and read by OnPaint to pick the value colour.
    ''' </summary>
    Private m_ValueInLimits As Boolean
    Private m_ValueInRange As eValueRange


    ''' <summary>
    ''' Works on its own parse of m_value in the current culture, without the '.' rewrite that
    ''' OnPaint applies; unparsable text becomes m_minimum - 1.
    ''' </summary>
    Private Sub CheckLimits()
        ' dichiaro e inizializzo le variabili
        If Double.TryParse(m_value, m_dValue) = False Then m_dValue = m_minimum - 1

        ' With LowerLimit at or below UpperLimit every number satisfies one side of this Or, so
        ' each call starts from in range before the limit-type tests below.
        If m_dValue >= m_LowerLimit Or m_dValue <= m_UpperLimit Then
            m_ValueInRange = eValueRange.IN
            m_ValueInLimits = True
        End If

        ' Lower bound: for LESS_OR_MAJOR_EQUAL and LESS_EQUAL_OR_MAJOR_EQUAL only values strictly
        ' under LowerLimit are out; for LESS_OR_MAJOR and LESS_EQUAL_OR_MAJOR the limit itself is
        ' out as well. Falling under the lower limit is recorded as OVER. With LowerLimit 10, a
        ' value of 10 is in for the first pair and out for the second.
        If m_dValue < m_LowerLimit And (m_limitType = enLimitType.LESS_OR_MAJOR_EQUAL _
          Or m_limitType = enLimitType.LESS_EQUAL_OR_MAJOR_EQUAL) Then
            m_ValueInRange = eValueRange.OVER
            m_ValueInLimits = False

        ElseIf m_dValue <= m_LowerLimit And (m_limitType = enLimitType.LESS_OR_MAJOR _
         Or m_limitType = enLimitType.LESS_EQUAL_OR_MAJOR) Then
            m_ValueInRange = eValueRange.OVER
            m_ValueInLimits = False
        End If

        ' Upper bound mirrors it: LESS_EQUAL_OR_MAJOR and LESS_EQUAL_OR_MAJOR_EQUAL reject only
        ' values above UpperLimit, while LESS_OR_MAJOR and LESS_OR_MAJOR_EQUAL reject the limit
        ' too, recorded as BELOW. With limits 10 and 90, LESS_OR_MAJOR rejects both 10 and 90 and
        ' LESS_EQUAL_OR_MAJOR_EQUAL accepts both.
        If m_dValue > m_UpperLimit And (m_limitType = enLimitType.LESS_EQUAL_OR_MAJOR _
          Or m_limitType = enLimitType.LESS_EQUAL_OR_MAJOR_EQUAL) Then
            m_ValueInRange = eValueRange.BELOW
            m_ValueInLimits = False

        ElseIf m_dValue >= m_UpperLimit And (m_limitType = enLimitType.LESS_OR_MAJOR _
          Or m_limitType = enLimitType.LESS_OR_MAJOR_EQUAL) Then
            m_ValueInRange = eValueRange.BELOW
            m_ValueInLimits = False
        End If

        ' Without limits the value is always painted in the normal colour, but m_ValueInRange
        ' keeps what the tests found.
        If m_hasLimits = False Then
            m_ValueInLimits = True
        End If

    End Sub

#End Region

End Class
End Namespace
