' A WinForms temperature display that draws a thermometer beside a rounded panel with a title, the
' value and its unit, and colours the thermometer bulb by comparing the value with one limit. Text
' reaches it through the Value property or, when CanBeManual is set, through a TextBox opened by a
' click or PerformClick and committed with Enter. Value turns the text into valueD using
' CharDecimalSeparator and the culture separator captured at construction. CalcLimits and
' GetTemperatureValue then store OK, NOK or NEUTRAL in m_temperatureValue. Every setter ends with
' Invalidate, so OnPaint rebuilds all rectangles from the size and reads that cached state on each
' repaint.
Namespace ValsaTra
Public Class TTTemperature
#Region "Private variables"
    ''' <summary>
    ''' Chooses which side of m_limit counts as OK in GetTemperatureValue: LESS and LESS_EQUAL
    ''' accept values below it, MAJOR and MAJOR_EQUAL accept values above it, and the _EQUAL forms
    ''' also accept the limit itself.
    ''' </summary>
    Private m_limitType As enOneLimitType
    Private m_valueToShowAfterMaximum As String 'valore da visualizzare se > valore massimo 
    Private m_valueToShowBeforeMinimum As String 'valore da visualizzare se < valore minimo
    ''' <summary>
    ''' Cached OK/NOK/NEUTRAL state, written through GetTemperatureValue and read by OnPaint to pick
    ''' the brush for the bulb and the column.
    ''' </summary>
    Private m_temperatureValue As TemperatureValue
    ''' <summary>
    ''' Fill colour of the bulb and column while the state is OK; NOK paints them red whatever this
    ''' holds.
    ''' </summary>
    Private m_temperatureFixColor As Color 'indica il punto caldo o freddo della temperatura
    Private m_value As String 'valore
    Private m_valueFont As Font 'font del value
    Private m_valueForeColor As Color 'colore della scritta
    Private m_measureUnit As String 'unità di misura del value
    Private m_measureUnitFont As Font 'font dell'unità di misura
    Private m_hasLimit As Boolean 'impostazione dei limiti
    Private m_limit As Double 'valore limite
    Private m_canBeManual As Boolean 'indica se può essere inserito manualmente
    Private m_isValueManual As Boolean = False 'indica se il valore è stato inserito manualmente
    ''' <summary>
    ''' Separator expected in text given to Value; it is swapped for cultureNumberFormat before
    ''' Double.TryParse, which parses with the current culture.
    ''' </summary>
    Private m_decimalSeparator As Char 'carattare usato come separatore decimale nella lettura del numero
    Private m_minimum As Double 'valore minimo
    Private m_maximum As Double 'valore massimo
    Private m_colorNeutral As Color 'colore per disegnare il controllo quando il limite non è dichiarato (COLORE NEUTRO)
    Private m_MeasureUnitFoot As String 'piede del simbolo
    Private m_MeasureUnitExpFootFont As Font 'font del piede e dell'esponente
    Private m_MeasureUnitExponent As String 'exponente del simbolo

    ''' <summary>
    ''' Numeric form of m_value, used both by the limit test and by OnPaint's Minimum/Maximum text
    ''' choice; the dash placeholders and free text set it to 0.
    ''' </summary>
    Private valueD As Double = 0 'valore double (fa riferimento a value)
    ''' <summary>
    ''' First character of the current culture's decimal separator; only the constructor assigns it.
    ''' </summary>
    Private cultureNumberFormat As Char 'separatore decimale per il "culture" corrente (serve per convertire nel tipo double)


    Private m_valueBackcolor As Color 'colore dello sfondo del valore
    Private m_Title As String 'titolo del controllo
    Private m_TitleFont As Font 'font del titolo
    Private m_TitleForeColor As Color 'colore font
    Private m_TitleBackColor As Color 'colore sfondo titolo

    Private sizeSourceBack As SizeF 'memorizza le dimensioni dello sfondo
    ''' <summary>
    ''' recUnit, recText and recTitle are rebuilt from the control size on every OnPaint, so their
    ''' contents between paints carry no meaning.
    ''' </summary>
    Private recUnit As Rectangle 'contiene le dimensioni dell'unità di misura
    Private recText As Rectangle
    Private recTitle As Rectangle
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Refreshes the cached state. Every setter whose field enters the limit test calls this before
    ''' Invalidate, so the next paint already uses the new colour.
    ''' </summary>
    Private Sub CalcLimits()
        Dim valueNumber As Double
        Dim s As String = m_value
        s = s.Replace(m_decimalSeparator, cultureNumberFormat)
        Double.TryParse(s, valueNumber)

        'controllo dello stato di funzionamento
        m_temperatureValue = GetTemperatureValue()

    End Sub

    ''' <summary>
    ''' Derives the state in a fixed order: no limit, a manual value or a dash placeholder each give
    ''' NEUTRAL, and only then is valueD compared with m_limit under LimitType. For example, Limit
    ''' 80 with LESS_EQUAL gives OK for 79.5 and 80 and NOK for 80.1, while with MAJOR the value 80
    ''' itself is NOK.
    ''' </summary>
    Private Function GetTemperatureValue() As TemperatureValue
        If m_hasLimit = True Then
            'limite definito
            If m_isValueManual = True Then
                'valore inserito manualmente
                m_temperatureValue = TemperatureValue.NEUTRAL
            Else
                'valore inserito da seriale
                If Not (Me.Value.CompareTo("----") = 0) AndAlso Not (Me.Value.CompareTo("---") = 0) Then
                    If (valueD < m_limit) Then
                        If (LimitType = enOneLimitType.LESS OrElse LimitType = enOneLimitType.LESS_EQUAL) Then
                            m_temperatureValue = TemperatureValue.OK
                        End If
                        If (LimitType = enOneLimitType.MAJOR OrElse LimitType = enOneLimitType.MAJOR_EQUAL) Then
                            m_temperatureValue = TemperatureValue.NOK
                        End If
                    ElseIf (valueD = m_limit) Then
                        If (LimitType = enOneLimitType.LESS_EQUAL OrElse LimitType = enOneLimitType.MAJOR_EQUAL) Then
                            m_temperatureValue = TemperatureValue.OK
                        End If
                        If (LimitType = enOneLimitType.MAJOR OrElse LimitType = enOneLimitType.LESS) Then
                            m_temperatureValue = TemperatureValue.NOK
                        End If
                    ElseIf (valueD > m_limit) Then
                        If (LimitType = enOneLimitType.LESS OrElse LimitType = enOneLimitType.LESS_EQUAL) Then
                            m_temperatureValue = TemperatureValue.NOK
                        End If
                        If (LimitType = enOneLimitType.MAJOR OrElse LimitType = enOneLimitType.MAJOR_EQUAL) Then
                            m_temperatureValue = TemperatureValue.OK
                        End If
                    Else
                        ' Reached only when none of <, = and > holds, which for Doubles means
                        ' valueD is NaN; such a value is treated as out of range.
                        m_temperatureValue = TemperatureValue.NOK
                    End If
                Else
                    ' The placeholders "----" and "---" mean no reading yet, so they never count
                    ' as out of range.
                    m_temperatureValue = TemperatureValue.NEUTRAL
                End If
            End If
        Else
            'limite non definito
            m_temperatureValue = TemperatureValue.NEUTRAL
        End If
        Return m_temperatureValue
    End Function

#End Region

#Region "VISUAL PROPERTIES"
    <System.ComponentModel.Description("Gets or sets the limit type"), _
    System.ComponentModel.Category("Custom")> _
    Public Property LimitType() As enOneLimitType
        Get
            Return m_limitType
        End Get
        Set(ByVal value As enOneLimitType)
            m_limitType = value
            'aggiorno il controllo dei limiti
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Custom"), _
     System.ComponentModel.Description("Value to show if it is greater than the maximum value")> _
    Public Property ValueToShowAfterMaximum() As String
        Get
            Return m_valueToShowAfterMaximum
        End Get
        Set(ByVal value As String)
            m_valueToShowAfterMaximum = value
            'AGGIORNO il CONTROLLO DEI LIMITI
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Value to show if it is less than the minimum value"), _
     System.ComponentModel.Category("Custom")> _
    Public Property ValueToShowBeforeMinimum() As String
        Get
            Return m_valueToShowBeforeMinimum
        End Get
        Set(ByVal value As String)
            m_valueToShowBeforeMinimum = value
            'AGGIORNO IL CONTROLLO DEI LIMITI
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Value must not be Nothing, because the setter starts by calling CompareTo on it.
    ''' </summary>
    <System.ComponentModel.Description("The displayed value"), _
     System.ComponentModel.Category("Custom")> _
    Public Property Value() As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)
            'CONTROLLO INSERIMENTO A 4 CARATTERI "----"
            If (value.CompareTo("----") = 0) OrElse (value.CompareTo("---") = 0) Then
                'inserimento "----" sulla risposta
                m_value = value
                ' Dash placeholders count as zero. The text still runs through the separator
                ' checks below, and the final branch stores it again and clears the manual flag.
                valueD = 0
            ElseIf value.StartsWith(m_decimalSeparator.ToString) Then
                ' A leading separator gets a zero in front, so ".5" becomes "0.5" before the
                ' checks below. m_value is assigned later from this padded text.
                value = "0" & value
            Else
                'CONTRALLO CHE NELLA STRINGA CI SIA UN VALORE NUMERICO
                For i As Integer = 0 To value.Length - 1
                    'se trova un carattere diverso dal +/- e dal separatore decimale interrompe (non è un numero!)
                    ' Digits and the separators are part of a number too: a number written with
                    ' another separator is not stored here but refused by the checks below.
                    If Not Char.IsDigit(value(i)) AndAlso value(i) <> "-" And value(i) <> m_decimalSeparator AndAlso
                       value(i) <> cultureNumberFormat AndAlso value(i) <> "."c Then
                        ' Any other character marks free text, which is stored as is with valueD
                        ' 0. The separator checks below still run on it.
                        m_value = value
                        valueD = 0
                        Exit For
                    End If
                Next
            End If

            'il controllo dell'utilizzo del separatore non deve funzionare se stiamo lavorando su un .NET
            'ITA (utilizzo "," come delimitatore) e tastiera Americana (utilizzo ".")
            'CONTROLLO DELL'UTLIZZO DEL SEPARATORE
            If m_decimalSeparator <> cultureNumberFormat AndAlso value.Contains(cultureNumberFormat.ToString) Then
                'NON INSERIMENTO di altri delimitatori
            ElseIf m_decimalSeparator <> "."c AndAlso value.Contains(".") Then
                'NON INSERIMENTO di altri delimitatori
            ElseIf value.Equals("-") Then
                'non inserimento del solo segno meno
                'cmq la condizione se l'inserimento di un numero compare il segno meno viene captato dalle 2 condizioni precedenti (delimitatori)
            Else
                ' The three branches above leave m_value unchanged. They refuse text holding the
                ' culture separator when it differs from the configured one, a "." when another
                ' separator is configured, and a lone "-". With "." configured and "," in the
                ' culture, "1,5" is refused, while "23.5" becomes "23,5" here and gives valueD
                ' 23.5.
                Dim s As String = value
                s = s.Replace(m_decimalSeparator, cultureNumberFormat)

                Dim ok As Boolean
                Dim result As Double
                ' ok only decides whether valueD is refreshed. Both branches store the text and
                ' clear the manual flag, so a failed parse such as "1-2" keeps the valueD left by
                ' an earlier call.
                ok = Double.TryParse(s, result)

                If ok Then
                    'conversione andata bene --> è un numero 
                    m_value = value
                    ' A value written through this property counts as a reading.
                    ' inputValue_EditKeyPressed sets the manual flag again only after this setter
                    ' has run.
                    m_isValueManual = False
                    Double.TryParse(s, valueD)
                Else
                    'conversione non andata bene (stringa libera)
                    m_value = value
                    m_isValueManual = False
                End If
            End If

            'AGGIORNO IL CONTROLLO DEI LIMITI
            CalcLimits()
            Me.Invalidate()

        End Set
    End Property

    '***************************************************************
    '* Set the font value.
    '***************************************************************
    <System.ComponentModel.Description("The font of the value"), _
    System.ComponentModel.Category("Custom")> _
    Public Property ValueFont() As Font
        Get
            Return m_valueFont
        End Get
        Set(ByVal Value As Font)
            m_valueFont = Value

            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("The font color of the value"), _
     System.ComponentModel.Category("Custom")> _
    Public Property ValueForeColor() As Color
        Get
            Return m_valueForeColor
        End Get
        Set(ByVal value As Color)
            m_valueForeColor = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("The color of the background value"), _
     System.ComponentModel.Category("Custom")> _
   Public Property ValueBackColor() As Color
        Get
            Return m_valueBackcolor
        End Get
        Set(ByVal value As Color)
            m_valueBackcolor = value
            Me.Invalidate()
        End Set
    End Property


    <System.ComponentModel.Description("The color of temperature histogram"), _
     System.ComponentModel.Category("Custom")> _
    Public Property TemperatureFixColor() As Color
        Get
            Return m_temperatureFixColor
        End Get
        Set(ByVal value As Color)
            m_temperatureFixColor = value
            Me.Invalidate()
        End Set
    End Property

    '***************************************************************
    '* Set the unit of measure.
    '***************************************************************
    <System.ComponentModel.Description("The measure unit of the value"), _
     System.ComponentModel.Category("Custom")> _
    Public Property MeasureUnit() As String
        Get
            Return m_measureUnit
        End Get
        Set(ByVal value As String)
            m_measureUnit = value
            Me.Invalidate()
        End Set
    End Property

    '***************************************************************
    '* Set the font of the value's unit of measure.
    '***************************************************************
    <System.ComponentModel.Description("The font of the measure unit"), _
     System.ComponentModel.Category("Custom")> _
    Public Property MeasureUnitFont() As Font
        Get
            Return m_measureUnitFont
        End Get
        Set(ByVal value As Font)
            m_measureUnitFont = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Gets or sets the value indicating if the limit of the value must be visualized. If it is false, the control must be displayed with a neutral color."), _
     System.ComponentModel.Category("Custom")> _
    Public Property HasLimit() As Boolean
        Get
            Return m_hasLimit
        End Get
        Set(ByVal value As Boolean)
            m_hasLimit = value
            'Aggiorno il controllo dei limiti
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("The value of the limit."), _
     System.ComponentModel.Category("Custom")> _
    Public Property Limit() As Double
        Get
            Return m_limit
        End Get
        Set(ByVal value As Double)
            m_limit = value
            'Aggiorno i controlli
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Can the value be inserted manually."), _
     System.ComponentModel.Category("Custom")> _
    Public Property CanBeManual() As Boolean
        Get
            Return m_canBeManual
        End Get
        Set(ByVal value As Boolean)
            ' Only gates ShowInputValue and, together with the manual flag, which text OnPaint
            ' draws; the state is not recalculated here.
            m_canBeManual = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Is the value inserted manually."), _
     System.ComponentModel.Category("Custom")> _
    Public Property IsValueManual() As Boolean
        Get
            Return m_isValueManual
        End Get
        Set(ByVal value As Boolean)
            ' Writing the flag does not rerun CalcLimits, so the bulb keeps its old state until
            ' another setter or the Enter handler recalculates it.
            m_isValueManual = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Character used as decimal separator"), _
     System.ComponentModel.Category("Custom")> _
    Public Property CharDecimalSeparator() As Char
        Get
            Return m_decimalSeparator
        End Get
        Set(ByVal value As Char)
            Dim nfi As System.Globalization.NumberFormatInfo = CType(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone(), System.Globalization.NumberFormatInfo)
            ' The old separator is kept so that digits already in m_value can be rewritten with
            ' the new one.
            Dim currSeparator As Char = m_decimalSeparator

            m_decimalSeparator = value

            ' Only the stored text is rewritten, e.g. "23.5" becomes "23,5" when "," is set;
            ' valueD and the state stay as they were, and "----" is left alone.
            If m_value <> "----" AndAlso m_value.Contains(currSeparator.ToString) Then
                m_value = m_value.ToString.Replace(currSeparator, value)
                Me.Invalidate()
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Minimum limit"), _
     System.ComponentModel.Category("Custom")> _
    Public Property Minimum() As Double
        Get
            Return m_minimum
        End Get
        Set(ByVal value As Double)
            ' Minimum and Maximum take part only in OnPaint's choice between Value and the
            ' replacement strings; GetTemperatureValue does not read them.
            m_minimum = value
            'AGGIORNO IL CONTROLLO DEI LIMITI
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.Description("Maximum limit"), _
     System.ComponentModel.Category("Custom")> _
    Public Property Maximum() As Double
        Get
            Return m_maximum
        End Get
        Set(ByVal value As Double)
            m_maximum = value
            'AGGIORNO IL CONTROLLO DEI LIMITI
            CalcLimits()
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Exponent of the measure unit"), _
     System.ComponentModel.Category("Custom")> _
    Public Property MeasureUnitExponent() As String
        Get
            Return m_MeasureUnitExponent
        End Get
        Set(ByVal value As String)
            m_MeasureUnitExponent = value
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.Description("Footer of the measure unit"), _
     System.ComponentModel.Category("Custom")> _
    Public Property MeasureUnitFoot() As String
        Get
            Return m_MeasureUnitFoot
        End Get
        Set(ByVal value As String)
            m_MeasureUnitFoot = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Font of the footer and exponent of the measure unit"), _
     System.ComponentModel.Category("Custom")> _
    Public Property MeasureUnitExpFootFont() As Font
        Get
            Return m_MeasureUnitExpFootFont
        End Get
        Set(ByVal value As Font)
            m_MeasureUnitExpFootFont = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Color of the neutral appearance of value"), _
     System.ComponentModel.Category("Custom")> _
    Public Property ColorNeutral() As Color
        Get
            Return m_colorNeutral
        End Get
        Set(ByVal value As Color)
            m_colorNeutral = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Maps a state to the brush for the bulb and column: OK uses TemperatureFixColor, NOK red, and
    ''' NEUTRAL ColorNeutral through a Pen's brush. A value outside these three returns Nothing.
    ''' </summary>
    Private Function GetTemperatureTextColor(ByVal tempValue As TemperatureValue) As Brush

        Dim temperatureColor As Brush = Nothing

        Select Case tempValue
            Case TemperatureValue.OK
                temperatureColor = New SolidBrush(m_temperatureFixColor)
            Case TemperatureValue.NOK
                temperatureColor = Brushes.Red
            Case TemperatureValue.NEUTRAL
                Dim pen As New Pen(ColorNeutral)
                temperatureColor = pen.Brush
        End Select

        Return temperatureColor

    End Function

    <System.ComponentModel.Description("The title of the display"), _
    System.ComponentModel.Category("Custom")> _
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("The font of the title"), _
    System.ComponentModel.Category("Custom")> _
    Public Property TitleFont() As Font
        Get
            Return m_TitleFont
        End Get
        Set(ByVal value As Font)
            m_TitleFont = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("The font color of the title"), _
     System.ComponentModel.Category("Custom")> _
    Public Property TitleForeColor() As Color
        Get
            Return m_TitleForeColor
        End Get
        Set(ByVal value As Color)
            m_TitleForeColor = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("The color of the background title"), _
     System.ComponentModel.Category("Custom")> _
   Public Property TitleBackColor() As Color
        Get
            Return m_TitleBackColor
        End Get
        Set(ByVal value As Color)
            m_TitleBackColor = value
            Me.Invalidate()
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Gives the fields their defaults, so that the control paints before a caller sets anything:
    ''' the fonts, "----" as value, empty title and unit strings, "." as the separator it reads and
    ''' the current culture's separator it converts to, and the state colours.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Starts on the dash placeholder, which GetTemperatureValue reports as NEUTRAL and which
        ' leaves valueD at 0.
        m_value = "----"
        m_Title = String.Empty
        m_measureUnit = String.Empty
        m_MeasureUnitExponent = String.Empty
        m_MeasureUnitFoot = String.Empty
        m_valueToShowAfterMaximum = String.Empty
        m_valueToShowBeforeMinimum = String.Empty
        m_TitleFont = New Font("Arial", 12, FontStyle.Bold)
        m_valueFont = New Font("Arial", 36, FontStyle.Bold)
        m_measureUnitFont = New Font("Arial", 14, FontStyle.Bold)
        m_MeasureUnitExpFootFont = New Font("Arial", 8, FontStyle.Bold)
        ' "." is the default separator for incoming text; the culture's separator read next may
        ' differ, e.g. ",".
        m_decimalSeparator = "."c
        cultureNumberFormat = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator(0)
        m_TitleForeColor = Color.White
        m_valueForeColor = Color.White
        m_temperatureFixColor = Color.LimeGreen
        m_colorNeutral = Color.Gray
    End Sub

#Region "Event handler"
    Private Sub TTTemperature_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub

    ''' <summary>
    ''' Opens the same editor as a mouse click. Shadows hides the base member, so a caller holding a
    ''' base-class reference reaches the base version instead.
    ''' </summary>
    Public Shadows Sub PerformClick()
        Me.ShowInputValue()
    End Sub

    Private Sub TTTemperature_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ShowInputValue()
    End Sub

    ''' <summary>
    ''' Only Enter commits; other keys reach the box unchanged. The Value setter clears the manual
    ''' flag, so the flag is set after it, and CalcLimits runs again so the state turns NEUTRAL.
    ''' </summary>
    Private Sub inputValue_EditKeyPressed(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If e.KeyChar = ControlChars.Cr Then
            'valore è uscito con il tasto INVIO

            'VALORE INSERITO
            Value = CType(sender, TextBox).Text
            'aggiorno isValueManual
            m_isValueManual = True

            CalcLimits()
            CType(sender, TextBox).Dispose()
            Me.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Closing without Enter: the box is disposed, the typed text is dropped and Value stays as it
    ''' was.
    ''' </summary>
    Private Sub inputValue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Under Mono, disposing the focused box raises LostFocus again, so the handler goes first.
        RemoveHandler CType(sender, TextBox).LostFocus, AddressOf inputValue_LostFocus
        CType(sender, TextBox).Dispose()
        Me.Invalidate()
    End Sub
#End Region

#Region "Private methods"
    'FUNZIONE per inserimento manuale del valore
    Private Sub ShowInputValue()
        ' With CanBeManual false, clicks and PerformClick do nothing.
        If CanBeManual = True Then
            Dim inputValue As New TextBox
            inputValue.ForeColor = ValueForeColor

            ' The box scales with the control: for a 66 by 220 control the font size is about 20,
            ' and top, left and width are about 16, 100 and 99 pixels.
            inputValue.Font = New Font(ValueFont.Name, CType(Height / 3.3F, Single), ValueFont.Style)
            inputValue.Top = CInt(Size.Height / 4.0F)
            inputValue.Left = CInt(Me.Width / 2.2F)
            inputValue.Width = CInt(Me.Width * 0.45F)
            inputValue.TextAlign = HorizontalAlignment.Center
            AddHandler inputValue.LostFocus, AddressOf inputValue_LostFocus
            AddHandler inputValue.KeyPress, AddressOf inputValue_EditKeyPressed
            ' Seeds the box with the current text, so pressing Enter without edits commits it
            ' unchanged but marks it manual.
            inputValue.Text = Value
            Me.Controls.Add(inputValue)

            ' The box must hold focus so that leaving it raises LostFocus, which closes it when
            ' Enter is not pressed.
            inputValue.Focus()
        End If
    End Sub

#End Region

#Region "PAINT ROUTINE"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias


        '***************************
        '*    DISEGNO DELL'OROLOGIO
        'Diametro orologio
        Dim temp As Single = Me.Height / 1.2F

        'Settaggio dimensione freccia di indicazione
        Dim StepOraMinuti As Single = Me.Height / 50.0F

        'Punto xy del cerchio dell'orologio + dimensione
        Dim xOrologio As Single = (temp / 2) + 10
        ' All geometry comes from Height. temp is the grey disc's diameter and the step unit is
        ' Height/50. The thermometer is centred on the disc at (temp/2+10, Height/2), with a
        ' half-width of Height/8 and a half-length of Height/4. For Height 120 this gives temp
        ' 100, step 2.4, centre (60, 60), half-width 15 and half-length 30.
        Dim yOrologio As Single = Me.Height / 2

        'punto del centro dell'orologio
        Dim xOrologioCentro As Single = Me.Height / 8
        Dim yOrologioCentro As Single = Me.Height / 4

        'CONTORNOvalue
        'LCD
        Dim brush As System.Drawing.Brush = New SolidBrush(m_valueBackcolor)
        ' The value panel is drawn first. This strip starts at the disc's centre and is mostly
        ' covered by the disc drawn later; the shapes below extend the panel to the right.
        e.Graphics.FillRectangle(brush, xOrologio, yOrologio - temp / 3, temp / 1.9F, temp / 1.5F)

        ' Corner circles of 5 steps' diameter at the panel's top and bottom right. Their centres
        ' sit on the right edge of the full-height rectangle below, and its 2.5-step inset twin
        ' reaches their outer edge, which rounds the right corners.
        e.Graphics.FillEllipse(brush, xOrologio + temp / 1.8F + (temp * 1.7F) - (StepOraMinuti * 10), yOrologio - temp / 3, StepOraMinuti * 5, StepOraMinuti * 5)
        e.Graphics.FillEllipse(brush, xOrologio + temp / 1.8F + (temp * 1.7F) - (StepOraMinuti * 10), yOrologio + temp / 3 - (StepOraMinuti * 5), StepOraMinuti * 5, StepOraMinuti * 5)

        e.Graphics.FillRectangle(brush, xOrologio + temp / 1.8F, yOrologio - temp / 3, temp * 1.7F - (StepOraMinuti * 7.5F), temp / 1.5F)
        e.Graphics.FillRectangle(brush, xOrologio + temp / 1.8F, yOrologio - temp / 3 + (StepOraMinuti * 2.5F), temp * 1.7F - (StepOraMinuti * 5), temp / 1.5F - (StepOraMinuti * 5))


        ' The grey disc is drawn after the panel so it covers the panel's left end; the
        ' thermometer is then drawn on top of it.
        e.Graphics.FillEllipse(System.Drawing.Brushes.LightGray, xOrologio - (temp / 2), yOrologio - (temp / 2), temp, temp)

        'disegno contorno nero
        e.Graphics.FillEllipse(System.Drawing.Brushes.Gray, xOrologio - xOrologioCentro + (StepOraMinuti * 1), yOrologio - yOrologioCentro - xOrologioCentro + (StepOraMinuti * 1), (xOrologioCentro * 2) - (StepOraMinuti * 2), (xOrologioCentro * 2) - (StepOraMinuti * 2))
        ' The top cap circle before this line, this bulb and the tube after it form the grey
        ' outline. Cap and tube are two steps narrower than Height/4 and the bulb two steps wider:
        ' 25.2 and 34.8 pixels for Height 120.
        e.Graphics.FillEllipse(System.Drawing.Brushes.Gray, xOrologio - xOrologioCentro - (StepOraMinuti * 1), yOrologio + yOrologioCentro - xOrologioCentro - (StepOraMinuti * 1), (xOrologioCentro * 2) + (StepOraMinuti * 2), (xOrologioCentro * 2) + (StepOraMinuti * 2))
        e.Graphics.FillRectangle(System.Drawing.Brushes.Gray, xOrologio - xOrologioCentro + (StepOraMinuti * 1), yOrologio - yOrologioCentro, (xOrologioCentro * 2) - (StepOraMinuti * 2), yOrologioCentro * 2)

        'disegno riempimento bianco
        e.Graphics.FillEllipse(System.Drawing.Brushes.White, xOrologio - xOrologioCentro + (StepOraMinuti * 2), yOrologio - yOrologioCentro - xOrologioCentro + (StepOraMinuti * 2), (xOrologioCentro * 2) - (StepOraMinuti * 4), (xOrologioCentro * 2) - (StepOraMinuti * 4))
        ' The white lining keeps a one-step grey rim: cap and tube shrink by two more steps, and
        ' the bulb uses the plain Height/4 diameter.
        e.Graphics.FillEllipse(System.Drawing.Brushes.White, xOrologio - xOrologioCentro + (StepOraMinuti * 0), yOrologio + yOrologioCentro - xOrologioCentro + (StepOraMinuti * 0), (xOrologioCentro * 2) - (StepOraMinuti * 0), (xOrologioCentro * 2) - (StepOraMinuti * 0))
        e.Graphics.FillRectangle(System.Drawing.Brushes.White, xOrologio - xOrologioCentro + (StepOraMinuti * 2), yOrologio - yOrologioCentro, (xOrologioCentro * 2) - (StepOraMinuti * 4), yOrologioCentro * 2)


        'interno dell'orologio
        If Me.Enabled Then
            ' The bulb and the lower half of the tube take the state colour. The column always
            ' ends at the tube's midpoint, so only its colour follows the value, not its height.
            e.Graphics.FillEllipse(GetTemperatureTextColor(m_temperatureValue), xOrologio - xOrologioCentro + (StepOraMinuti * 1), yOrologio + yOrologioCentro - xOrologioCentro + (StepOraMinuti * 1), (xOrologioCentro * 2) - (StepOraMinuti * 2), (xOrologioCentro * 2) - (StepOraMinuti * 2))
            e.Graphics.FillRectangle(GetTemperatureTextColor(m_temperatureValue), xOrologio - xOrologioCentro + (StepOraMinuti * 3), yOrologio, (xOrologioCentro * 2) - (StepOraMinuti * 6), yOrologioCentro)
        Else
            e.Graphics.FillEllipse(System.Drawing.Brushes.Gray, xOrologio - xOrologioCentro + (StepOraMinuti * 1), yOrologio + yOrologioCentro - xOrologioCentro + (StepOraMinuti * 1), (xOrologioCentro * 2) - (StepOraMinuti * 2), (xOrologioCentro * 2) - (StepOraMinuti * 2))
            e.Graphics.FillRectangle(System.Drawing.Brushes.Gray, xOrologio - xOrologioCentro + (StepOraMinuti * 3), yOrologio, (xOrologioCentro * 2) - (StepOraMinuti * 6), yOrologioCentro)

        End If

        'rettangolo title: estremo sx
        recTitle.X = Convert.ToInt32(xOrologio * 2)
        ' The title and value area starts right of the disc at twice its centre x, i.e. temp + 20,
        ' and ends 10 pixels from the right edge.
        recTitle.Width = Me.Width - recTitle.X - 10
        recTitle.Y = 5

        ' An empty title sets recTitle.Height to 0, which the later steps use as the sign that
        ' there is no title.
        If m_Title.Length > 0 Then
            'il rettangolo in basso serà di rettangolo.HEIGHT
            recTitle.Height = Me.Height \ 2 - 10

            'stringformat title
            Dim stringFormatTitle As New StringFormat
            stringFormatTitle.Alignment = StringAlignment.Near
            stringFormatTitle.LineAlignment = StringAlignment.Center
            stringFormatTitle.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.NoWrap


            If (Me.Enabled) Then
                e.Graphics.DrawString(m_Title, m_TitleFont, New SolidBrush(m_TitleForeColor), recTitle, stringFormatTitle)
            Else
                e.Graphics.DrawString(m_Title, m_TitleFont, System.Drawing.Brushes.Gray, recTitle, stringFormatTitle)
            End If

        Else
            recTitle.Height = 0
        End If

        'stringformat del testo (+vicino all'orologio)
        Dim stringFormatValue As New StringFormat
        stringFormatValue.Alignment = StringAlignment.Center
        stringFormatValue.LineAlignment = StringAlignment.Center
        stringFormatValue.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.NoWrap


        'settaggio del RECTANGLE di disegno del testo
        recText.X = recTitle.X
        ' Without a title, the value uses the panel's own band (y - temp/3, height temp/1.5). With
        ' a title, it sits 5 pixels below it at the same height, e.g. Y 60 and height 50 for
        ' Height 120.
        If recTitle.Height = 0 Then
            'y del rettangolo (uguale all'unità di misura)
            recText.Y = Convert.ToInt32(yOrologio - (temp / 3))
            'altezza del rettangolo (uguale all'unità di misura)
            recText.Height = Convert.ToInt32(temp / 1.5F)
        Else
            recText.Y = recTitle.Y + recTitle.Height + 5
            recText.Height = recTitle.Height
        End If
        'larghrezza del rettangolo (come quello del titolo)
        recText.Width = recTitle.Width

        'CODIGO DI RICALCOLO DELLE DIMENSIONI DELL'UNITà DI MISURA

        'VARIABILI CONTENUTI DI DISEGNO
        Dim picUnit As New PictureBox
        ' A temporary PictureBox only lends a Graphics for MeasureString; both are disposed before
        ' drawing continues.
        Dim g As Graphics = picUnit.CreateGraphics
        Dim widthUnit As Single = g.MeasureString(m_measureUnit, m_measureUnitFont).Width
        Dim widthFoot As Single = 0
        Dim widthExp As Single = 0
        'ottengo la larghezza del testo di unità di misura
        If m_MeasureUnitFoot.Length > 0 Then
            widthFoot = g.MeasureString(m_MeasureUnitFoot, m_MeasureUnitExpFootFont).Width
        End If
        If m_MeasureUnitExponent.Length > 0 Then
            widthExp = g.MeasureString(m_MeasureUnitExponent, m_MeasureUnitExpFootFont).Width
        End If
        g.Dispose()
        picUnit.Dispose()
        ' Unit width is the main symbol plus the wider of exponent and foot plus 10 pixels, e.g.
        ' 30 + max(8, 12) + 10 = 52.
        widthUnit += (Math.Max(widthExp, widthFoot)) + 10

        recUnit = recText
        recUnit.Width = Convert.ToInt32(Math.Ceiling(widthUnit))
        ' recUnit takes recText's Y and height but is right-aligned 10 pixels from the edge and
        ' lifted by a sixth of the value font's height, e.g. 10 pixels for a 60-pixel font. It
        ' overlaps recText instead of narrowing it.
        recUnit.X = Me.Width - recUnit.Width - 10
        recUnit.Y -= Convert.ToInt32(m_valueFont.Height / 6.0F)

        Dim stringFormatUnit As New StringFormat
        stringFormatUnit.Alignment = StringAlignment.Near
        stringFormatUnit.LineAlignment = StringAlignment.Center
        stringFormatUnit.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.NoWrap

        ' The unit is vertically centred beside an untitled value and bottom-aligned when a title
        ' pushes the value down; the path filled here comes from SyriZa.DrawString.
        If recTitle.Height = 0 Then
            If Me.Enabled Then
                e.Graphics.FillPath(New SolidBrush(m_valueForeColor), SyriZa.DrawString(m_measureUnit, m_measureUnitFont, m_MeasureUnitExponent, m_MeasureUnitFoot, m_MeasureUnitExpFootFont, recUnit, ContentAlignment.MiddleRight))
            Else
                e.Graphics.FillPath(System.Drawing.Brushes.Gray, SyriZa.DrawString(m_measureUnit, m_measureUnitFont, m_MeasureUnitExponent, m_MeasureUnitFoot, m_MeasureUnitExpFootFont, recUnit, ContentAlignment.MiddleRight))
            End If
        Else
            If Me.Enabled Then
                e.Graphics.FillPath(New SolidBrush(m_valueForeColor), SyriZa.DrawString(m_measureUnit, m_measureUnitFont, m_MeasureUnitExponent, m_MeasureUnitFoot, m_MeasureUnitExpFootFont, recUnit, ContentAlignment.BottomRight))
            Else
                e.Graphics.FillPath(System.Drawing.Brushes.Gray, SyriZa.DrawString(m_measureUnit, m_measureUnitFont, m_MeasureUnitExponent, m_MeasureUnitFoot, m_MeasureUnitExpFootFont, recUnit, ContentAlignment.BottomRight))
            End If
        End If


        'DISEGNO VALORE INSERITO DALL'OPERATORE
        If CanBeManual AndAlso m_isValueManual Then
            ' A value typed by the operator is drawn as typed, skipping the Minimum/Maximum
            ' replacement texts.
            If Me.Enabled Then
                e.Graphics.DrawString(Value, ValueFont, New SolidBrush(m_valueForeColor), recText, stringFormatValue)
            Else
                e.Graphics.DrawString(Value, ValueFont, System.Drawing.Brushes.Gray, recText, stringFormatValue)
            End If
        Else
            ' Replacement texts apply only when non-empty and compare valueD, which is 0 for
            ' dashes and free text. With Maximum 100 and ValueToShowAfterMaximum "HI", a reading
            ' of 120 shows "HI". With Minimum 5, a "----" reading shows the below-minimum text if
            ' one is set.
            If valueD > Maximum AndAlso m_valueToShowAfterMaximum <> "" Then
                If Me.Enabled Then
                    e.Graphics.DrawString(ValueToShowAfterMaximum, ValueFont, New SolidBrush(m_valueForeColor), recText, stringFormatValue)
                Else
                    e.Graphics.DrawString(ValueToShowAfterMaximum, ValueFont, System.Drawing.Brushes.Gray, recText, stringFormatValue)
                End If
            ElseIf valueD < Minimum AndAlso m_valueToShowBeforeMinimum <> "" Then
                If Me.Enabled Then
                    e.Graphics.DrawString(ValueToShowBeforeMinimum, ValueFont, New SolidBrush(m_valueForeColor), recText, stringFormatValue)
                Else
                    e.Graphics.DrawString(ValueToShowBeforeMinimum, ValueFont, System.Drawing.Brushes.Gray, recText, stringFormatValue)
                End If
            Else
                If Me.Enabled Then
                    e.Graphics.DrawString(Value, ValueFont, New SolidBrush(m_valueForeColor), recText, stringFormatValue)
                Else
                    e.Graphics.DrawString(Value, ValueFont, System.Drawing.Brushes.Gray, recText, stringFormatValue)
                End If
            End If
        End If

    End Sub

#End Region


End Class
End Namespace
