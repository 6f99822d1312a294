' Paints a labelled reading in three areas. A title band runs across the top, a value area fills
' the space below it, and a measure-unit box sits at the right end of the value area. The title
' and the unit can each carry exponent and foot strings in a smaller font. RedrawControl computes
' the three rectangles from the control size, LinePosition and the measured unit text. OnPaint
' fills them and draws each string as a path from SyriZa.DrawString. Setters for the unit text and
' fonts, ValueFont and LinePosition call RedrawControl before Invalidate; the others only
' Invalidate.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace ValsaTra
Partial Public Class TTDisplayValue
    Inherits System.Windows.Forms.UserControl

    Private sFormat As StringFormat

#Region "Private properties"

    Private m_value As String
    Private m_valueFont As Font

    Private m_measureUnit As String
    Private m_measureUnitFont As Font

    Private m_measureUnitColor As Color
    ''' <summary>
    ''' The separator currently used inside m_value; CharDecimalSeparator swaps the old one for the
    ''' new one in the text.
    ''' </summary>
    Private m_decimalSeparator As Char

    'titolo, valore e unità di misura
    Private m_LinePosition As Integer       'Posizione della linea divisoria

    Private m_TitleExpFootFont As Font      'se il titolo ha un numero decimale il font viene visualizzato con questo
    Private m_MeasureUnitFoot As String     'piede dell'unità di misura
    Private m_MeasureUnitExpFootFont As Font 'Font di esponente e piede dell'unità di misura
    Private m_MeasureUnitExponent As String 'esponente dell'unità di misura
    Private m_TitleFont As Font
    Private m_TitleBackColor As Color
    Private m_Title As String
    Private m_TitleForeColor As Color
    Private m_ValueColor As Color
    Private m_ValueBackColor As Color
    Private m_ValueTextAlign As ContentAlignment    'allineamento per il valore

    Private m_dValue As Double

    Private cultureNumberFormat As Char

#End Region

#Region "User properties"

    ''' <summary>
    ''' Turning the flag off clears the exponent and foot strings. While it is off, ExpMeasureUnit
    ''' and FootMeasureUnit ignore writes, so set it to True before assigning them. This setter does
    ''' not call RedrawControl, so the unit box keeps its old width until the next resize or
    ''' layout-changing setter.
    ''' </summary>
    Public Property MeasureUnitHasExponent() As Boolean
        Get
            Return m_measureUnitHasExponent
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                m_MeasureUnitExponent = String.Empty
                m_MeasureUnitFoot = String.Empty
            End If
            m_measureUnitHasExponent = value
            Me.Invalidate()
        End Set
    End Property

    Private m_measureUnitHasExponent As Boolean

    ''' <summary>
    ''' The same gate applies to the title's exponent and foot. Title strings do not affect the
    ''' layout, so Invalidate is enough here.
    ''' </summary>
    Public Property TitleHasExponent() As Boolean
        Get
            Return m_titleHasExponent
        End Get
        Set(ByVal value As Boolean)
            If Not value Then
                m_TitleExponent = String.Empty
                m_TitleFoot = String.Empty
            End If
            m_titleHasExponent = value
            Me.Invalidate()
        End Set
    End Property

    Private m_titleHasExponent As Boolean
    Private m_TitleExponent As String
    Private m_TitleFoot As String

    ''' <summary>
    ''' Shares its field with ExpMeasureUnitFont, so both properties read and write the one font
    ''' used for the unit's exponent and foot.
    ''' </summary>
    Public Property FootMeasureUnitFont() As Font
        Get
            Return m_MeasureUnitExpFootFont
        End Get
        Set(ByVal value As Font)
            m_MeasureUnitExpFootFont = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    Private sizeSourceBack As Size

    Private recTitle As Rectangle       'rettangolo contenente il titolo
    Private recText As Rectangle        'rettangolo contenente il valore
    Private recUnit As Rectangle        'rettangolo contenente l'unità di misura
    Private recValue As Rectangle       'rettangolo contenente l'unità di misura e il valore

    Private lb As Label
    Private lbTitle As Label
    Private lbUnit As Label
    Private TTDarkDarkGray As SolidBrush

    Public Property ValueTextAlign() As ContentAlignment
        Get
            Return m_ValueTextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            'allineamenti che hanno senso
            If value = ContentAlignment.BottomCenter Or _
                value = ContentAlignment.BottomLeft Or _
                value = ContentAlignment.BottomRight Then
                ' Any other alignment is ignored and the previous one stays, but the control still
                ' repaints.
                m_ValueTextAlign = value
            End If
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Get or set the upper left corner of the title rectangle
    ''' </summary>
    ''' <value>Returns or sets a System.Drawing.Point that represents
    ''' the upper left corner of the title rectangle</value>
    ''' <returns>A System.Drawing.Point that represents
    ''' the upper left corner of the title rectangle</returns>
    ''' <remarks>For TeTime you should set either X and Y property 
    ''' of the returned value or the complete point and re-assign it to the property</remarks>
    Public Property TitleLocation() As Point
        Get
            ' RedrawControl places recTitle at (0, 0) on every layout, so this returns that point.
            Return New Point(Me.recTitle.X, Me.recTitle.Y)
        End Get
        Set(ByVal value As Point)
            Me.Invalidate()
        End Set
    End Property

    Public Property ValueBackColor() As Color
        Get
            Return m_ValueBackColor
        End Get
        Set(ByVal value As Color)
            m_ValueBackColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property TitleBackColor() As Color
        Get
            Return m_TitleBackColor
        End Get
        Set(ByVal value As Color)
            m_TitleBackColor = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Custom"), System.ComponentModel.Description("Displayed title")> _
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Custom"), System.ComponentModel.Description("Heigth of title area")> _
    Public Property LinePosition() As Integer
        Get
            Return m_LinePosition
        End Get
        Set(ByVal value As Integer)
            'validation
            If Me.Size.Height < value Then value = Me.Size.Height
            'set
            m_LinePosition = value
            ' Clamped to the current height, e.g. 120 on a 90-pixel control becomes 90, which
            ' leaves a value area of zero height.
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Custom"), System.ComponentModel.Description("The displayed value")> _
    Public Property Value() As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)
            'check for changes
            If value.CompareTo(m_value) = 0 Then Exit Property
            ' Text equal to the current value exits before any repaint. Every branch below stores
            ' value as given, so "----", "12", "3.5" and "abc" all display exactly as passed.
            Dim isRawDouble As Boolean
            Dim rawDouble As Double
            isRawDouble = Double.TryParse(value, rawDouble)
            If value.CompareTo("----") = 0 OrElse value.CompareTo("---") = 0 Then
                m_value = value
            ElseIf Not value.Contains(".") AndAlso isRawDouble Then
                'set the value
                m_value = value
            Else
                m_value = value
            End If
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("The font of the value")> _
    Public Property ValueFont() As Font
        Get
            Return m_valueFont
        End Get
        Set(ByVal value As Font)
            m_valueFont = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("The font of the title")> _
    Public Property TitleFont() As Font
        Get
            Return m_TitleFont
        End Get
        Set(ByVal value As Font)
            m_TitleFont = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("The measure unit of the value")> _
    Public Property MeasureUnit() As String
        Get
            Return m_measureUnit
        End Get
        Set(ByVal value As String)
            m_measureUnit = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("The font of the measure unit")> _
    Public Property ExpMeasureUnitFont() As Font
        Get
            Return m_MeasureUnitExpFootFont
        End Get
        Set(ByVal value As Font)
            m_MeasureUnitExpFootFont = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("GColor of the measure unit")> _
    Public Property MeasureUnitColor() As Color
        Get
            Return m_measureUnitColor
        End Get
        Set(ByVal value As Color)
            m_measureUnitColor = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("Character used as decimal separator")> _
    Public Property CharDecimalSeparator() As Char
        Get
            Return m_decimalSeparator
        End Get
        Set(ByVal value As Char)
            'build decimal number format depending on current culture settings
            Dim cultureFormat As Globalization.NumberFormatInfo
            cultureFormat = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone
            ' The new separator is stored even when the text is not touched. Otherwise the old
            ' separator is replaced in the current text, e.g. "3.5" with "," becomes "3,5". Text
            ' equal to "----", or text without the old separator, is left as is and causes no
            ' repaint.
            Dim old As Char = m_decimalSeparator
            m_decimalSeparator = value
            If m_value = "----" Then Exit Property
            If m_value.Contains(old.ToString) Then
                m_value = m_value.ToString().Replace(old, value)
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the exponent of the title.
    ''' </summary>
    <Category("Custom"), Description("Gets or sets the exponent of the title.")> _
    Public Property ExpTitle() As String
        Get
            Return Me.m_TitleExponent
        End Get
        Set(ByVal value As String)
            ' Writes are ignored unless TitleHasExponent is True, and FootTitle follows the same
            ' gate.
            If Not m_titleHasExponent Then Exit Property
            m_TitleExponent = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the foot of the title.
    ''' </summary>
    ''' <returns>The foot of the title.</returns>
    <Category("Custom"), Description("Gets or sets the foot of the title.")> _
    Public Property FootTitle() As String
        Get
            Return Me.m_TitleFoot
        End Get
        Set(ByVal value As String)
            If Not m_titleHasExponent Then Exit Property
            m_TitleFoot = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the font of the exponent and/or foot.
    ''' </summary>
    ''' <returns>The font that describes the text that is used for both the exponent and foot.</returns>
    <Category("Custom"), Description("Gets or sets the font of the exponent and/or foot.")> _
    Public Property FootTitleFont() As Font
        Get
            Return m_TitleExpFootFont
        End Get
        Set(ByVal value As Font)
            m_TitleExpFootFont = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("Exponent of the measure unit")> _
    Public Property ExpMeasureUnit() As String
        Get
            Return m_MeasureUnitExponent
        End Get
        Set(ByVal value As String)
            ' Ignored while MeasureUnitHasExponent is False. Otherwise the unit box is
            ' re-measured, because the exponent column adds to its width.
            If Not m_measureUnitHasExponent Then Exit Property
            m_MeasureUnitExponent = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("Footer of the measure unit")> _
    Public Property FootMeasureUnit() As String
        Get
            Return m_MeasureUnitFoot
        End Get
        Set(ByVal value As String)
            If Not m_measureUnitHasExponent Then Exit Property
            m_MeasureUnitFoot = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("Font of the footer and exponent of the measure unit")> _
    Public Property MeasureUnitFont() As Font
        Get
            Return m_measureUnitFont
        End Get
        Set(ByVal value As Font)
            ' Used for the unit text itself when measuring and drawing; the exponent and foot use
            ' m_MeasureUnitExpFootFont.
            m_measureUnitFont = value
            Me.RedrawControl()
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("Color of the value")> _
    Public Property ValueForeColor() As Color
        Get
            Return m_ValueColor
        End Get
        Set(ByVal value As Color)
            m_ValueColor = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Custom"), Description("Color of the title")> _
    Public Property TitleForeColor() As Color
        Get
            Return m_TitleForeColor
        End Get
        Set(ByVal value As Color)
            m_TitleForeColor = value
            Me.Invalidate()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Gives the fields their defaults, so that the control paints before a caller sets anything:
    ''' the string format, the fonts, "----" as value, empty title and unit strings, the value at the
    ''' bottom centre and the title band a third of the height. Resize recomputes the bands.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sFormat = New StringFormat
        m_value = "----"
        m_Title = String.Empty
        m_TitleExponent = String.Empty
        m_TitleFoot = String.Empty
        m_measureUnit = String.Empty
        m_MeasureUnitExponent = String.Empty
        m_MeasureUnitFoot = String.Empty
        m_TitleFont = New Font("Arial", 12, FontStyle.Bold)
        m_TitleExpFootFont = New Font("Arial", 8, FontStyle.Bold)
        m_valueFont = New Font("Arial", 36, FontStyle.Bold)
        m_measureUnitFont = New Font("Arial", 14, FontStyle.Bold)
        m_MeasureUnitExpFootFont = New Font("Arial", 8, FontStyle.Bold)
        m_ValueTextAlign = ContentAlignment.BottomCenter
        m_decimalSeparator = "."c
        m_TitleForeColor = Color.White
        m_TitleBackColor = Color.DimGray
        m_ValueColor = Color.White
        m_ValueBackColor = Color.Black
        m_measureUnitColor = Color.White
        ' The handler is attached before LinePosition is set. That setter calls RedrawControl
        ' itself, so the rectangles exist before the first paint.
        AddHandler Me.Resize, AddressOf TTRpm_Resize
        ' Height is whatever InitializeComponent left, e.g. a 90-pixel control gets a 30-pixel
        ' title band and a 60-pixel value area.
        LinePosition = Height \ 3
    End Sub

    ''' <summary>
    ''' Only the rectangles are recomputed. m_LinePosition keeps its pixel value, so the title band
    ''' does not scale with the control.
    ''' </summary>
    Private Sub TTRpm_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.RedrawControl()
    End Sub

    ''' <summary>
    ''' recTitle spans the full width from the top with height m_LinePosition, and recValue takes
    ''' everything below it. recUnit copies recValue, is narrowed to the measured unit width, and is
    ''' pushed to the right edge, so it overlaps the right end of the value area.
    ''' </summary>
    Private Sub RedrawControl()
        Dim scaleFactor As Single = 0.83F
        Me.recTitle.X = 0
        Me.recTitle.Y = 0
        Me.recTitle.Width = Me.Size.Width
        Me.recTitle.Height = Me.m_LinePosition
        Me.recValue.X = Me.recTitle.X
        Me.recValue.Y = Me.recTitle.Y + Me.m_LinePosition
        Me.recValue.Width = Me.Width
        Me.recValue.Height = Me.Height - Me.m_LinePosition
        ' A temporary PictureBox provides a Graphics for MeasureString outside of painting, and
        ' both are disposed right after measuring.
        Dim tmp As New PictureBox
        Dim gr As Graphics = tmp.CreateGraphics()
        Dim measureUnitExponentWidth, measureUnitFootWidth As Single
        Dim measureUnitWidth As Single = gr.MeasureString(Me.m_measureUnit, m_measureUnitFont).Width
        ' The foot and exponent widths stay at their default of 0 when their strings are empty.
        If Me.FootMeasureUnit.Length > 0 Then
            measureUnitFootWidth = gr.MeasureString(Me.m_MeasureUnitFoot, m_MeasureUnitExpFootFont).Width
        End If
        If Me.ExpMeasureUnit.Length > 0 Then
            measureUnitExponentWidth = gr.MeasureString(Me.m_MeasureUnitExponent, Me.m_MeasureUnitExpFootFont).Width
        End If
        gr.Dispose()
        tmp.Dispose()
        ' Exponent and foot share one column, so only the wider one counts, plus 10 pixels of
        ' padding. E.g. a unit of 30.2, an exponent of 8.5 and a foot of 6 give 48.7, which rounds
        ' up to 49.
        measureUnitWidth += Math.Max(measureUnitExponentWidth, measureUnitFootWidth) + 10
        Me.recUnit = Me.recValue
        Me.recUnit.Width = Convert.ToInt32(Math.Ceiling(measureUnitWidth))
        ' The box is right-aligned, e.g. on a 200-pixel-wide control a 49-pixel unit box starts at
        ' x = 151.
        Me.recUnit.X = Me.Width - Me.recUnit.Width
    End Sub

    ''' <summary>
    ''' Each paint redraws all three areas from the current fields. Text is anti-aliased and filled
    ''' as a path, so its colour comes from the FillPath brush.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        Dim sbTitleBackColor As New SolidBrush(m_TitleBackColor)
        e.Graphics.FillRectangle(sbTitleBackColor, recTitle)
        ' The title keeps its colours when the control is disabled; only the value and unit areas
        ' change.
        e.Graphics.FillPath(New SolidBrush(m_TitleForeColor), SyriZa.DrawString(m_Title, m_TitleFont, m_TitleExponent, m_TitleFoot, m_TitleExpFootFont, recTitle, ContentAlignment.MiddleLeft))


        Dim decimalPoint As Char
        decimalPoint = "."c

        Dim IsNumericDouble As Double
        Double.TryParse(m_value.Replace(decimalPoint, System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator(0)), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, IsNumericDouble)

        sFormat.LineAlignment = StringAlignment.Far
        sFormat.Alignment = StringAlignment.Far

        Dim sbF As Brush, sbUnit As Brush
        sbF = New SolidBrush(m_ValueColor)
        If Not Me.Enabled Then sbF = New SolidBrush(Color.Black)

        sbUnit = New SolidBrush(m_ValueBackColor)
        ' sbUnit fills both the value area and the unit box, so they share one background:
        ' ValueBackColor when enabled, DimGray when disabled.
        If Not Me.Enabled Then sbUnit = New SolidBrush(Color.DimGray)

        e.Graphics.FillRectangle(sbUnit, recValue)
        If Me.Enabled Then
            ' The value has no exponent or foot, so empty strings and no font are passed, and its
            ' position comes from ValueTextAlign, which is always a bottom alignment.
            e.Graphics.FillPath(New SolidBrush(m_ValueColor), SyriZa.DrawString(m_value, m_valueFont, String.Empty, String.Empty, Nothing, recValue, Me.m_ValueTextAlign))
        Else
            e.Graphics.FillPath(Brushes.Black, SyriZa.DrawString(m_value, m_valueFont, String.Empty, String.Empty, Nothing, recValue, Me.m_ValueTextAlign))
        End If

        ' Refilling the unit box after drawing the value covers any part of the value text that
        ' reaches into it, e.g. a long value aligned bottom right.
        e.Graphics.FillRectangle(sbUnit, recUnit)
        If Me.Enabled Then
            ' The unit is centred at the bottom of its box, with its exponent and foot drawn in
            ' m_MeasureUnitExpFootFont.
            e.Graphics.FillPath(New SolidBrush(m_measureUnitColor), SyriZa.DrawString(m_measureUnit, m_measureUnitFont, m_MeasureUnitExponent, m_MeasureUnitFoot, m_MeasureUnitExpFootFont, recUnit, ContentAlignment.BottomCenter))
        Else
            e.Graphics.FillPath(Brushes.Black, SyriZa.DrawString(m_measureUnit, m_measureUnitFont, m_MeasureUnitExponent, m_MeasureUnitFoot, m_MeasureUnitExpFootFont, recUnit, ContentAlignment.BottomCenter))
        End If
    End Sub

End Class
End Namespace
