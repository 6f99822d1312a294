Imports System.Globalization

Namespace ValsaTra
''' <summary>
''' A panel built from two horizontal SplitContainers: title and unit on top, then the scale with
''' the bar, then the numeric value. Several members shadow base members with Overloads and act only
''' through a TTHistogramDisplay reference.
''' </summary>
<System.CLSCompliant(True)> Public Class TTHistogramDisplay
    Inherits System.Windows.Forms.Panel

#Region "1 - Control's variables"
    Private WithEvents PrincipalContainer As SplitContainer
    Private WithEvents SecondaryContainer As SplitContainer

    Private WithEvents TitleLabel As Label
    Private WithEvents ExpTitleLabel As Label
    Private WithEvents FootTitleLabel As Label

    Private WithEvents MeasureUnitLabel As Label
    Private WithEvents ExpMeasureUnitLabel As Label
    Private WithEvents FootMeasureUnitLabel As Label

    Private WithEvents ValueLabel As Label
    Private WithEvents Histogram As Label
    Private AxisX As Label
    Private AxisY As Label
    Private LineOfLimit As Label

    Private TitleHasExponentVar As enTypeExpOrFoot
    Private MeasureUnitHasExponentVar As enTypeExpOrFoot
    ''' <summary>
    ''' One instance serves both scale formatting and Value parsing, so changing it affects both.
    ''' </summary>
    Private nfi As NumberFormatInfo 'Information used for formatting numbers.
    Private ShowValueOutOfLimitsVar As Boolean
    Private MaximumScaleVar As Double
    Private MinimumScaleVar As Double
    Private NumberScaleValuesVar As Integer
    Private AxisValueFontVar As Font
    Private AxisSizeVar As Drawing.Size
    ''' <summary>
    ''' Requested splitter positions, kept unclamped so a resize can reapply them.
    ''' </summary>
    Private FirstLinePosVar As Integer
    Private SecondLinePosVar As Integer

    'Title and measure unit colors;
    Private TitleDisableForeColorVar As Color
    Private TitleDisableBackColorVar As Color

    'Histogram and value colors;
    Private HistogramDisableBackColorVar As Color
    Private HistogramDisableForeColorVar As Color
    Private HistogramDisableColorVar As Color
    Private ValueDisableBackColorVar As Color
    Private ValueDisableForeColorVar As Color

    Private TitleForeColorVar As Color
    Private TitleBackColorVar As Color
    Private AxisValueBackColorVar As Color
    Private AxisValueForeColorVar As Color
    Private HistogramColorVar As Color
    Private ValueBackColorVar As Color
    Private ValueForeColorVar As Color

    Private EnabledWithMyColorVar As Boolean
    Private EnabledControl As Boolean
    Private UseLimitVar As Boolean
    Private ValueLimitVar As Double

    Private PtTop As Drawing.Point
    Private PtRight As Drawing.Point
    Private PtOrigin As Drawing.Point
    ''' <summary>
    ''' Scale value labels currently in SecondaryContainer.Panel1; they are rebuilt as a whole on
    ''' every scale change.
    ''' </summary>
    Private ListOfLabel As List(Of Label)
#End Region

#Region "2 - Control's completed by code"

    Public Sub New()
        InitializeComponent()
        ' MyBase.Size is used so the shadowing Size setter below does not run yet; that setter
        ' lays out labels and containers that do not exist at this point.
        MyBase.Size = New Size(250, 350)

        'Set control's look;
        Me.BorderStyle = BorderStyle.FixedSingle


        'initializing control's components;
        CreatePrincipalContainer()
        CreateSecondaryContainer()
        CreateTitleLabel()
        CreateExpTitleLabel()
        CreateFootTitleLabel()
        ReloadExpAndFootTitlePosition()
        CreateMeasureUnitLabel()
        CreateExpMeasureUnitLabel()
        CreateFootMeasureUnitLabel()
        ReloadExpAndFootMeasureUnitPosition()
        CreateValueLabel()
        ' Computed once from the panel size after the containers exist, and not recomputed on
        ' resize. Assigned before CreateAxis, so the setter's null check skips the axis rebuild.
        Me.AxisSize = New Size(Me.Width - 20, SecondaryContainer.Panel1.Height - 20)
        CreateAxis()
        CreateHistogram()
        HistogramColorVar = Color.Red
        HistogramDisableColorVar = Color.Red

        'Initializing;
        nfi = New NumberFormatInfo()
        ' Set a property of the NumberFormatInfo.
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ""
        ' Zero decimals, so the default scale reads 0, 10, …, 100.
        nfi.NumberDecimalDigits = 0
        ShowValueOutOfLimitsVar = True
        MaximumScaleVar = 100
        MinimumScaleVar = 0
        ListOfLabel = New List(Of Label)
        ' Goes through the property so the scale labels get built. nfi, ListOfLabel and the 0..100
        ' limits must already be set, otherwise CreateAxisValues formats with no NumberFormatInfo
        ' or builds nothing.
        Me.NumberScaleValues = 10
        ' Set after the labels exist, because only this setter pushes the font onto the labels
        ' already in ListOfLabel.
        AxisValueFont = New Drawing.Font("Arial", 10, FontStyle.Bold)
        ' EnabledWithMyColorVar is still False here, so this sets MyBase.Enabled and records
        ' EnabledControl = True.
        Me.Enabled = True
        EnabledWithMyColor = False
        UseLimitVar = False
        ' Assigned to the field, not the property, so ReCreateAxis does not run while the scale is
        ' still being set up.
        ValueLimitVar = MinimumScaleVar


        RefreshColor()
    End Sub


    ''' <summary>
    ''' gets a System.Drawing.Color that represents the foreground color of the histogram's title area.
    ''' </summary>
    Public Property TitleForeColor() As System.Drawing.Color
        Get
            Return TitleForeColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            TitleForeColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets a System.Drawing.Color that represents the background color of the histogram's title area.
    ''' </summary>
    Public Property TitleBackColor() As System.Drawing.Color
        Get
            Return TitleBackColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            TitleBackColorVar = value
            RefreshColor()
        End Set
    End Property

    Public Property TitleDisableForeColor() As Color
        Get
            Return TitleDisableForeColorVar
        End Get
        Set(ByVal value As Color)
            TitleDisableForeColorVar = value
            RefreshColor()
        End Set
    End Property

    Public Property TitleDisableBackColor() As Color
        Get
            Return TitleDisableBackColorVar
        End Get
        Set(ByVal value As Color)
            TitleDisableBackColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets value that represents the title of the histogram
    ''' </summary>
    Public Property Title() As String
        Get
            Return TitleLabel.Text
        End Get
        Set(ByVal value As String)
            TitleLabel.Text = value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the title font of the histogram
    ''' </summary>
    Public Overloads Property TitleFont() As Drawing.Font
        Get
            Return TitleLabel.Font
        End Get
        Set(ByVal value As Drawing.Font)
            TitleLabel.Font = value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the coordinates in pixels of the upper-left corner of the label.
    ''' </summary>
    Public Overloads Property TitleLocation() As Drawing.Point
        Get
            Return TitleLabel.Location
        End Get
        Set(ByVal value As Drawing.Point)
            TitleLabel.Location = value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value representing the vertical line position that separates the 
    ''' histogram's title label and the histogram's label
    ''' </summary>
    Public Property FirstLinePosition() As Integer
        Get
            Return PrincipalContainer.SplitterDistance
        End Get
        Set(ByVal value As Integer)
            ' The request is stored before clamping so the Size setter can reapply it. The getter
            ' returns the actual SplitterDistance instead.
            FirstLinePosVar = value
            PrincipalContainer.Panel1Collapsed = False
            PrincipalContainer.Panel2Collapsed = False

            ' At or past Height − SplitterWidth the lower area collapses, and negatives collapse
            ' the title band. Example: Height 350 with a 1 px splitter collapses from 349 up.
            If value >= Me.Height - PrincipalContainer.SplitterWidth Then
                value = Me.Height
                PrincipalContainer.Panel2Collapsed = True
            ElseIf value < 0 Then
                value = 0
                PrincipalContainer.Panel1Collapsed = True
            End If

            PrincipalContainer.SplitterDistance = value
            ReloadExpAndFootTitlePosition()
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' Matched by exact value in Select Case, not tested as bit flags. A value other than these
    ''' four leaves the exponent and footer labels as they were.
    ''' </summary>
    Public Enum enTypeExpOrFoot
        NONE = 0
        EXPONENT = 1
        FOOTER = 2
        BOTH = 3
    End Enum

    ''' <summary>
    ''' gets or set a value that determines if the histogram's title label has exponent or footer or both or none.
    ''' </summary>
    Public Property TitleHasExponent() As enTypeExpOrFoot
        Get
            Return TitleHasExponentVar
        End Get
        Set(ByVal value As enTypeExpOrFoot)
            TitleHasExponentVar = value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the exponent's title font of the histogram's title
    ''' </summary>
    Public Property ExpTitleFont() As Drawing.Font
        Get
            Return ExpTitleLabel.Font
        End Get
        Set(ByVal value As Drawing.Font)
            ExpTitleLabel.Font = value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's title. The characters that 
    ''' you enter this property will be shown as histogram's title exponent.
    ''' </summary>
    ''' <remarks>Insert characters that you want see as histogram's title exponent</remarks>
    Public Property ExpTitle() As String
        Get
            Return ExpTitleLabel.Text
        End Get
        Set(ByVal value As String)
            ' Does not re-run the layout. The exponent's position depends only on the title's
            ' text, font and location.
            ExpTitleLabel.Text = value
        End Set
    End Property


    ''' <summary>
    ''' gets or sets a value that represents the footer's title font of the histogram's title
    ''' </summary>
    Public Property FootTitleFont() As Drawing.Font
        Get
            Return FootTitleLabel.Font
        End Get
        Set(ByVal value As Drawing.Font)
            FootTitleLabel.Font = value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's title footer. The characters that 
    ''' you enter this property will be shown as histogram's title footer.
    ''' </summary>
    ''' <remarks>Insert characters that you want see as histogram's title footer</remarks>
    Public Property FootTitle() As String
        Get
            Return FootTitleLabel.Text
        End Get
        Set(ByVal value As String)
            ' The footer's Top uses its measured height, so a text change alone does not
            ' re-measure it; FootTitleFont does.
            FootTitleLabel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that determines if the histogram's measure unit label has 
    ''' exponent and if it is visible or not.
    ''' </summary>
    Public Property MeasureUnitHasExponent() As enTypeExpOrFoot
        Get
            Return MeasureUnitHasExponentVar
        End Get
        Set(ByVal value As enTypeExpOrFoot)
            MeasureUnitHasExponentVar = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the measure unit of the control's data.
    ''' This property will be used as measure unit value.
    ''' </summary>
    Public Property MeasureUnit() As String
        Get
            Return MeasureUnitLabel.Text
        End Get
        Set(ByVal value As String)
            MeasureUnitLabel.Text = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the measure unit's title font of the histogram's measure unit.
    ''' </summary>
    Public Property MeasureUnitFont() As Drawing.Font
        Get
            Return MeasureUnitLabel.Font
        End Get
        Set(ByVal value As Drawing.Font)
            MeasureUnitLabel.Font = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's measure unit exponent.
    ''' </summary>
    Public Property ExpMeasureUnit() As String
        Get
            Return ExpMeasureUnitLabel.Text
        End Get
        Set(ByVal value As String)
            ExpMeasureUnitLabel.Text = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the exponent's measure unit font of the histogram's measure unit
    ''' </summary>
    Public Overloads Property ExpMeasureUnitFont() As Drawing.Font
        Get
            Return ExpMeasureUnitLabel.Font
        End Get
        Set(ByVal value As Drawing.Font)
            ExpMeasureUnitLabel.Font = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's measure unit footer.
    ''' </summary>
    Public Property FootMeasureUnit() As String
        Get
            Return FootMeasureUnitLabel.Text
        End Get
        Set(ByVal value As String)
            FootMeasureUnitLabel.Text = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the footer's measure unit font of the histogram's measure unit
    ''' </summary>
    Public Overloads Property FootMeasureUnitFont() As Drawing.Font
        Get
            Return FootMeasureUnitLabel.Font
        End Get
        Set(ByVal value As Drawing.Font)
            FootMeasureUnitLabel.Font = value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the AxisLabel's size of the histogram's label.
    ''' </summary>
    Public Overloads Property AxisSize() As System.Drawing.Size
        Get
            Return AxisSizeVar
        End Get
        Set(ByVal value As System.Drawing.Size)
            AxisSizeVar = value
            CreatePoints()
            ' The axes exist only after CreateAxis, so during construction this rebuild is
            ' skipped.
            If Not AxisX Is Nothing And Not AxisY Is Nothing Then
                ReCreateAxis()
                CreateAxisValues()
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the font of AxisLabel's value labels and it'called 
    ''' also scale's font
    ''' </summary>
    Public Overloads Property AxisValueFont() As Drawing.Font
        Get
            Return AxisValueFontVar
        End Get
        Set(ByVal value As Drawing.Font)
            AxisValueFontVar = value
            For I As Integer = 0 To ListOfLabel.Count - 1
                ' Only the font changes. Label positions stay as computed for the previous font
                ' until the scale is rebuilt.
                CType(ListOfLabel(I), Label).Font = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the AxisLabel's value background color.
    ''' </summary>
    Public Overloads Property AxisValueBackColor() As System.Drawing.Color
        Get
            Return AxisValueBackColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            AxisValueBackColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the AxisLabel's value foreColor.
    ''' </summary>
    Public Overloads Property AxisValueForeColor() As System.Drawing.Color
        Get
            Return AxisValueForeColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            AxisValueForeColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the Histogram's color.
    ''' </summary>
    Public Property HistogramColor() As System.Drawing.Color
        Get
            Return HistogramColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            HistogramColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's background color when the control is disabled.
    ''' </summary>
    Public Property HistogramDisableBackColor() As Color
        Get
            Return HistogramDisableBackColorVar
        End Get
        Set(ByVal value As Color)
            HistogramDisableBackColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's foreground color when the control is disabled.
    ''' </summary>
    Public Property HistogramDisableForeColor() As Color
        Get
            Return HistogramDisableForeColorVar
        End Get
        Set(ByVal value As Color)
            HistogramDisableForeColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's color when the control is disabled.
    ''' </summary>
    Public Property HistogramDisableColor() As Color
        Get
            Return HistogramDisableColorVar
        End Get
        Set(ByVal value As Color)
            HistogramDisableColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the character used as decimal separator in the 
    ''' AxisLabel's numeric value.
    ''' </summary>
    Public Property DecimalSeparator() As String
        Get
            Return nfi.NumberDecimalSeparator
        End Get
        Set(ByVal value As String)
            ' Also changes how the Value text is parsed for the bar height.
            nfi.NumberDecimalSeparator = value
            'Update all AxisLabel's numeric value;
            CreateAxisValues()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the number of digits after the decimal separator 
    ''' of the AxisLabel's number values.
    ''' </summary>
    Public Property NumDecimalDigits() As Integer
        Get
            Return nfi.NumberDecimalDigits
        End Get
        Set(ByVal value As Integer)
            ' NumberFormatInfo rejects values outside 0..99 with ArgumentOutOfRangeException
            ' before the scale is rebuilt.
            nfi.NumberDecimalDigits = value
            'Update all AxisLabel's numeric value;
            CreateAxisValues()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents a boolean value that determines if histogram shows value out of histogram's scale.
    ''' </summary>
    Public Property ShowValueOutOfLimits() As Boolean
        Get
            Return ShowValueOutOfLimitsVar
        End Get
        Set(ByVal value As Boolean)
            ShowValueOutOfLimitsVar = value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets double value that represents the Maximum value of the histogram's value.
    ''' </summary>
    ''' <remarks>Insert double number!</remarks>
    Public Property MaximumScale() As Double
        Get
            Return MaximumScaleVar
        End Get
        Set(ByVal value As Double)
            ' Rebuilds the scale labels only; the bar and limit line keep their old positions.
            MaximumScaleVar = value
            'Update all AxisLabel's numeric value;
            CreateAxisValues()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets double value that represents the Minimum value of the histogram's value.
    ''' </summary>
    ''' <remarks>Insert double number!</remarks>
    Public Property MinimumScale() As Double
        Get
            Return MinimumScaleVar
        End Get
        Set(ByVal value As Double)
            MinimumScaleVar = value
            'Update all AxisLabel's numeric value;
            CreateAxisValues()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the Histogram scale's visible values number.
    ''' </summary>
    Public Property NumberScaleValues() As Integer
        Get
            Return NumberScaleValuesVar
        End Get
        Set(ByVal value As Integer)
            NumberScaleValuesVar = value
            'Update all AxisLabel's numeric value;
            CreateAxisValues()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the Width and the Height of the TTHistogramDisplay. It is expressed in pixel.
    ''' </summary>
    Public Overloads Property Size() As System.Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As System.Drawing.Size)
            MyBase.Size = value
            ' These run again inside the FirstLinePosition setter, so the measure unit ends up
            ' placed against the restored splitter.
            ReloadExpAndFootTitlePosition()
            ReloadExpAndFootMeasureUnitPosition()
            ' Reapplies the requested positions, not the clamped ones, so the collapse limits are
            ' rechecked against the new size. FirstLinePosition must come first because
            ' SecondLinePosition is measured from it.
            Me.FirstLinePosition = FirstLinePosVar
            Me.SecondLinePosition = SecondLinePosVar
            CreatePoints()
            ' Same guard as in AxisSize. ReCreateAxis and CreateAxisValues place items from
            ' PtOrigin, PtTop and PtRight.
            If Not AxisX Is Nothing And Not AxisY Is Nothing Then
                ReCreateAxis()
                CreateAxisValues()
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogram's value.
    ''' </summary>
    Public Property Value() As String
        Get
            Return ValueLabel.Text
        End Get
        Set(ByVal value As String)
            ValueLabel.Text = value
            ShowHistogramValue()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the font applied to the HistogramValue's text.
    ''' </summary>
    Public Overloads Property ValueFont() As System.Drawing.Font
        Get
            Return PrincipalContainer.Panel2.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' ValueLabel sets no font of its own, so it takes this one from its parent containers.
            PrincipalContainer.Panel2.Font = value
        End Set
    End Property


    ''' <summary>
    ''' gets or sets the horizontal and vertical alignment of HistogramValue's text.
    ''' </summary>
    Public Overloads Property ValueTextAlign() As System.Drawing.ContentAlignment
        Get
            Return ValueLabel.TextAlign
        End Get
        Set(ByVal value As System.Drawing.ContentAlignment)
            ValueLabel.TextAlign = value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value representing the vertical line position that separates the 
    ''' HistogramValue's label and the Histogram's label
    ''' </summary>
    Public Property SecondLinePosition() As Integer
        Get
            ' Returned as an offset from the top of the control, the same form the setter expects.
            Return Me.FirstLinePosition + SecondaryContainer.SplitterDistance
        End Get
        Set(ByVal value As Integer)
            SecondLinePosVar = value
            If Not SecondaryContainer Is Nothing Then

                SecondaryContainer.Panel1Collapsed = False
                SecondaryContainer.Panel2Collapsed = False
                ' A position at or above the first line hides the scale and bar area; one near the
                ' bottom edge hides the value area.
                If value <= Me.FirstLinePosition Then
                    value = Me.FirstLinePosition
                    SecondaryContainer.Panel1Collapsed = True
                ElseIf value >= Me.Height - SecondaryContainer.SplitterWidth - PrincipalContainer.SplitterWidth Then
                    value = Me.Height
                    SecondaryContainer.Panel2Collapsed = True
                End If
                ' The secondary splitter is relative to the first line. Example: FirstLinePosition
                ' 125 and SecondLinePosition 300 give SplitterDistance 175.
                SecondaryContainer.SplitterDistance = value - Me.FirstLinePosition
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogramValue's background color.
    ''' </summary>
    Public Property ValueBackColor() As System.Drawing.Color
        Get
            Return ValueBackColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            ValueBackColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the histogramValue's foreground color.
    ''' </summary>
    Public Property ValueForeColor() As System.Drawing.Color
        Get
            Return ValueForeColorVar
        End Get
        Set(ByVal value As System.Drawing.Color)
            ValueForeColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the HistogramValue's background color when the control is disabled.
    ''' </summary>
    Public Property ValueDisableBackColor() As Color
        Get
            Return ValueDisableBackColorVar
        End Get
        Set(ByVal value As Color)
            ValueDisableBackColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the HistogramValue's foreground color when the control is disabled.
    ''' </summary>
    Public Property ValueDisableForeColor() As Color
        Get
            Return ValueDisableForeColorVar
        End Get
        Set(ByVal value As Color)
            ValueDisableForeColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that determines whether the control colors change when Enabled property is changed.
    ''' </summary>
    ''' <remarks>If true you must set colors when control is enabled and disabled;
    ''' If false the control 's colors don't change.</remarks>
    Public Property EnabledWithMyColor() As Boolean
        Get
            Return EnabledWithMyColorVar
        End Get
        Set(ByVal value As Boolean)
            EnabledWithMyColorVar = value
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value representing if control is enabled.
    ''' </summary>
    ''' <remarks>If EnabledWithMyColor is set as False this property works normal,
    ''' otherwise you change the colors</remarks>
    Overloads Property Enabled() As Boolean
        Get
            If Me.EnabledWithMyColor Then
                Return EnabledControl
            Else
                Return MyBase.Enabled
            End If
        End Get
        Set(ByVal value As Boolean)
            ' EnabledControl always records the requested state, so RefreshColor can use it
            ' whichever mode is active.
            EnabledControl = value
            ' With EnabledWithMyColor on, MyBase.Enabled is left untouched, so the control stays
            ' interactive and only switches to the disable colours. Switching EnabledWithMyColor
            ' later does not restore MyBase.Enabled.
            If Me.EnabledWithMyColor Then
                RefreshColor()
            Else
                MyBase.Enabled = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents a boolean value that determines if histogram has limit value.
    ''' </summary>
    Public Property UseLimit() As Boolean
        Get
            Return UseLimitVar
        End Get
        Set(ByVal value As Boolean)
            ' Toggles visibility and places the line when switched on. Otherwise the line is moved
            ' only by ValueLimit, AxisSize and Size, not by scale changes.
            UseLimitVar = value
            If value Then
                LineOfLimit.Visible = True
                Me.ReCreateAxis()
            Else
                LineOfLimit.Visible = False
            End If
            RefreshColor()
        End Set
    End Property

    ''' <summary>
    ''' gets or sets a value that represents the Histogram's limit value. 
    ''' If UseLimit is set as True, a limit line is drawn at this value.
    ''' </summary>
    Public Property ValueLimit() As Double
        Get
            Return ValueLimitVar
        End Get
        Set(ByVal value As Double)
            ValueLimitVar = value
            Me.ReCreateAxis()
        End Set
    End Property
#End Region

#Region "3 - Functions and Sub"
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
    End Sub

    ''' <summary>
    ''' Places the axis box of AxisSize in the bottom-right corner of SecondaryContainer.Panel1, 10 px
    ''' from its edges, so the scale values fit on its left. PtOrigin is the bottom-left corner, PtTop
    ''' the top of the Y axis and PtRight the end of the X axis. The bar, once it exists, stands in
    ''' the middle half of the box.
    ''' </summary>
    Private Sub CreatePoints()
        PtRight = New Point(SecondaryContainer.Panel1.Width - 10, SecondaryContainer.Panel1.Height - 10)
        PtOrigin = New Point(PtRight.X - AxisSizeVar.Width, PtRight.Y)
        PtTop = New Point(PtOrigin.X, PtOrigin.Y - AxisSizeVar.Height)
        If Histogram IsNot Nothing Then
            Histogram.Left = PtOrigin.X + AxisSizeVar.Width \ 4
            Histogram.Width = AxisSizeVar.Width \ 2
        End If
    End Sub

    Private Sub ReCreateAxis()
        AxisX.Location = Me.PtOrigin
        AxisX.Width = Me.PtRight.X - Me.PtOrigin.X
        AxisY.Location = Me.PtTop
        AxisY.Height = Me.PtOrigin.Y - Me.PtTop.Y
        If Me.UseLimit Then
            ' A limit outside the scale range leaves the line wherever it was last placed.
            If Me.ValueLimitVar <= Me.MaximumScale And Me.ValueLimitVar >= Me.MinimumScale Then
                Dim LineOfLimitHeight As Single
                ' Linear map where MinimumScale lands on PtOrigin.Y and MaximumScale on PtTop.Y;
                ' screen Y grows downward, so the factor is negative. Example: min 0, max 100,
                ' origin Y 200, top Y 20, limit 75 gives 200 + 75 × (−180) / 100 = 65.
                LineOfLimitHeight = CSng(Me.PtOrigin.Y + (Me.ValueLimitVar - Me.MinimumScale) * (Me.PtTop.Y - Me.PtOrigin.Y) / (Me.MaximumScale - Me.MinimumScale))
                LineOfLimit.Location = New Point(Me.PtTop.X, CInt(LineOfLimitHeight))
                LineOfLimit.Width = AxisX.Width
            End If
        End If
    End Sub

    ''' <summary>
    ''' The axes and limit line are 2 px bordered labels. The limit line starts on the X axis until
    ''' ValueLimit or UseLimit places it.
    ''' </summary>
    Private Sub CreateAxis()
        AxisX = New Label
        AxisY = New Label
        SecondaryContainer.Panel1.Controls.Add(AxisX)
        SecondaryContainer.Panel1.Controls.Add(AxisY)
        AxisX.Text = String.Empty
        AxisY.Text = String.Empty
        AxisX.AutoSize = False
        AxisX.BorderStyle = BorderStyle.FixedSingle
        AxisX.Height = 2
        AxisY.AutoSize = False
        AxisY.BorderStyle = BorderStyle.FixedSingle
        AxisY.Width = 2
        CreatePoints()

        AxisX.Location = Me.PtOrigin
        AxisX.Width = Me.PtRight.X - Me.PtOrigin.X
        AxisY.Location = Me.PtTop
        AxisY.Height = Me.PtOrigin.Y - Me.PtTop.Y

        LineOfLimit = New Label
        SecondaryContainer.Panel1.Controls.Add(LineOfLimit)
        LineOfLimit.Text = String.Empty

        LineOfLimit.AutoSize = False
        LineOfLimit.BorderStyle = BorderStyle.FixedSingle
        LineOfLimit.Height = 2
        LineOfLimit.Location = AxisX.Location
        LineOfLimit.Width = AxisX.Width
    End Sub

    ''' <summary>
    ''' Set the histogram component of the control
    ''' </summary>
    Private Sub CreateHistogram()
        Histogram = New Label
        ' Added after the axes and limit line, so it sits below them in z-order and they stay
        ' visible over the bar.
        SecondaryContainer.Panel1.Controls.Add(Histogram)
        Histogram.BorderStyle = BorderStyle.Fixed3D
        Histogram.BackColor = Color.Red
        ' Places the bar in the axis box, which was laid out before the bar existed.
        CreatePoints()
    End Sub

    ''' <summary>
    ''' Set the principal Container component of the control
    ''' </summary>
    Private Sub CreatePrincipalContainer()
        PrincipalContainer = New SplitContainer
        Me.Controls.Add(PrincipalContainer)
        PrincipalContainer.TabStop = False
        PrincipalContainer.Orientation = Orientation.Horizontal
        TitleBackColorVar = Color.Silver
        TitleDisableBackColorVar = Color.Silver
        TitleForeColorVar = Color.Black
        TitleDisableForeColorVar = Color.Black
        PrincipalContainer.SplitterWidth = 1
        PrincipalContainer.Dock = DockStyle.Fill
        ' Integer division of the 250 px width from the constructor gives 125. The value takes
        ' effect only when the Size setter reapplies it.
        FirstLinePosVar = Me.Width \ 2
        ' Zero minimum sizes let the splitter sit right against either edge when a panel is
        ' collapsed.
        PrincipalContainer.Panel1MinSize = 0
        PrincipalContainer.Panel2MinSize = 0
        ' The splitters cannot be dragged; their positions come only from FirstLinePosition and
        ' SecondLinePosition.
        PrincipalContainer.IsSplitterFixed = True
        ' Becomes the ambient font for TitleLabel and ValueLabel, which set no font of their own.
        Me.Font = New Drawing.Font("Arial", 30, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Set the secondary Container component of the control
    ''' </summary>
    Private Sub CreateSecondaryContainer()
        SecondaryContainer = New SplitContainer
        Me.PrincipalContainer.Panel2.Controls.Add(SecondaryContainer)
        SecondaryContainer.TabStop = False
        SecondaryContainer.Orientation = Orientation.Horizontal
        AxisValueBackColorVar = System.Windows.Forms.Control.DefaultBackColor
        HistogramDisableBackColorVar = System.Windows.Forms.Control.DefaultBackColor
        AxisValueForeColorVar = Color.Black
        ' Color is a value type, so this copies the current colour. Later AxisValueForeColor
        ' changes do not carry over.
        HistogramDisableForeColorVar = AxisValueForeColorVar
        ValueBackColorVar = Color.Black
        ValueDisableBackColorVar = Color.Black
        SecondaryContainer.SplitterWidth = 1
        SecondaryContainer.Dock = DockStyle.Fill
        ' \ binds tighter than +, so only Panel2's width is halved.
        SecondLinePosVar = FirstLinePosVar + Me.PrincipalContainer.Panel2.Width \ 2

        SecondaryContainer.Panel1MinSize = 0
        SecondaryContainer.Panel2MinSize = 0
        SecondaryContainer.IsSplitterFixed = True
    End Sub

    ''' <summary>
    ''' Set the histogram's Title component of the control
    ''' </summary>
    Private Sub CreateTitleLabel()
        'Create TitleLabel and set it inside PrincipalContainer.Panel1;
        TitleLabel = New Label
        PrincipalContainer.Panel1.Controls.Add(TitleLabel)
        TitleLabel.Location = New Drawing.Point(3, 12)
        TitleLabel.Text = "Title"
        ' Docked left at full height, so layout replaces the Location set above.
        TitleLabel.Dock = DockStyle.Left
        TitleLabel.AutoSize = True
    End Sub

    ''' <summary>
    ''' Set the histogram's Exponent Title component of the control
    ''' </summary>
    Private Sub CreateExpTitleLabel()
        'Create ExpTitleLabel and set it inside PrincipalContainer.Panel1;
        ExpTitleLabel = New Label
        PrincipalContainer.Panel1.Controls.Add(ExpTitleLabel)
        ExpTitleLabel.AutoSize = True
        ExpTitleLabel.Font = New Drawing.Font("Arial", 12, FontStyle.Bold)
        ' Placeholder text; it shows only when TitleHasExponent selects an exponent.
        ExpTitleLabel.Text = "-1"
    End Sub

    ''' <summary>
    ''' Set the histogram's Footer Title component of the control
    ''' </summary>
    Private Sub CreateFootTitleLabel()
        'Create Footer TitleLabel and set it inside PrincipalContainer.Panel1;
        FootTitleLabel = New Label
        PrincipalContainer.Panel1.Controls.Add(FootTitleLabel)
        FootTitleLabel.AutoSize = True
        FootTitleLabel.Font = New Drawing.Font("Arial", 12, FontStyle.Bold)
        FootTitleLabel.Text = "-1"
    End Sub

    ''' <summary>
    ''' Set the histogram's MeasureUnit component of the control
    ''' </summary>
    Private Sub CreateMeasureUnitLabel()
        'Create Measure Unit and set it inside PrincipalContainer.Panel1;
        MeasureUnitLabel = New Label
        PrincipalContainer.Panel1.Controls.Add(MeasureUnitLabel)
        ' Overwritten by ReloadExpAndFootMeasureUnitPosition in every mode.
        MeasureUnitLabel.Location = New Drawing.Point(3, 12)
        MeasureUnitLabel.Text = "Unit"
        MeasureUnitLabel.AutoSize = True
        MeasureUnitLabel.Font = New Drawing.Font("Arial", 14, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Set the histogram's MeasureUnit Exponent component of the control
    ''' </summary>
    Private Sub CreateExpMeasureUnitLabel()
        'Create ExpMeasureUnitLabel and set it inside PrincipalContainer.Panel1;
        ExpMeasureUnitLabel = New Label
        PrincipalContainer.Panel1.Controls.Add(ExpMeasureUnitLabel)
        ExpMeasureUnitLabel.AutoSize = True
        ExpMeasureUnitLabel.Font = New Drawing.Font("Arial", 8, FontStyle.Bold)
        ExpMeasureUnitLabel.Text = "-1"
    End Sub

    ''' <summary>
    ''' Set the histogram's MeasureUnit footer component of the control
    ''' </summary>
    Private Sub CreateFootMeasureUnitLabel()
        'Create FootMeasureUnitLabel and set it inside PrincipalContainer.Panel1;
        FootMeasureUnitLabel = New Label
        PrincipalContainer.Panel1.Controls.Add(FootMeasureUnitLabel)
        FootMeasureUnitLabel.AutoSize = True
        FootMeasureUnitLabel.Font = New Drawing.Font("Arial", 8, FontStyle.Bold)
        FootMeasureUnitLabel.Text = "-1"
    End Sub

    ''' <summary>
    ''' Set the histogram's Value component of the control
    ''' </summary>
    Private Sub CreateValueLabel()
        'Create ValueLabel and set it inside SecondaryContainer.Panel2;
        ValueLabel = New Label
        SecondaryContainer.Panel2.Controls.Add(ValueLabel)
        ValueLabel.AutoSize = False
        ValueLabel.Dock = DockStyle.Fill
        ValueLabel.TextAlign = ContentAlignment.MiddleCenter
        ValueLabel.Text = "---"
        ValueForeColorVar = Color.White
        ValueDisableForeColorVar = Color.White
    End Sub

    Private Sub ReloadExpAndFootTitlePosition()
        'Reload ExpTitle and FootTitle's layout, please reload this to show in the right position;
        Dim TitleLabelSize As System.Drawing.SizeF
        ' The PictureBox only supplies a Graphics for MeasureString. The measured text width, not
        ' the label's own size, places the exponent and footer.
        Dim PictureTest As New System.Windows.Forms.PictureBox
        Dim g As Graphics
        g = PictureTest.CreateGraphics
        TitleLabelSize = g.MeasureString(TitleLabel.Text, TitleLabel.Font)
        Select Case TitleHasExponentVar
            Case enTypeExpOrFoot.NONE
                ExpTitleLabel.Visible = False
                FootTitleLabel.Visible = False
            Case enTypeExpOrFoot.EXPONENT
                ExpTitleLabel.Visible = True
                FootTitleLabel.Visible = False
                ExpTitleLabel.Top = TitleLabel.Top
                ' The exponent is top-aligned with the title and starts 2 px after the measured
                ' title text.
                ExpTitleLabel.Left = CInt(TitleLabel.Left + TitleLabelSize.Width) + 2

            Case enTypeExpOrFoot.FOOTER
                ExpTitleLabel.Visible = False
                FootTitleLabel.Visible = True
                FootTitleLabel.Left = CInt(TitleLabel.Left + TitleLabelSize.Width) + 2
                Dim FootTitleLabelSize As Single
                FootTitleLabelSize = g.MeasureString(FootTitleLabel.Text, FootTitleLabel.Font).Height
                ' Aligns the footer's bottom with the title text's bottom. Example: title top 0,
                ' title height 46, footer height 19 gives footer top 27.
                FootTitleLabel.Top = CInt(TitleLabel.Top + TitleLabelSize.Height - FootTitleLabelSize)

            Case enTypeExpOrFoot.BOTH
                ExpTitleLabel.Visible = True
                ExpTitleLabel.Top = TitleLabel.Top
                ExpTitleLabel.Left = CInt(TitleLabel.Left + TitleLabelSize.Width) + 2
                FootTitleLabel.Visible = True
                FootTitleLabel.Left = CInt(TitleLabel.Left + TitleLabelSize.Width) + 2
                Dim FootTitleLabelSize As Single
                FootTitleLabelSize = g.MeasureString(FootTitleLabel.Text, FootTitleLabel.Font).Height
                FootTitleLabel.Top = CInt(TitleLabel.Top + TitleLabelSize.Height - FootTitleLabelSize)
        End Select
        g.Dispose()
        PictureTest.Dispose()
    End Sub

    Private Sub ReloadExpAndFootMeasureUnitPosition()
        'Reload ExpMeasureUnit and FootMeasureUnit's layout, please reload this to show in the right position;
        Dim PictureTest As New System.Windows.Forms.PictureBox
        Dim MeasureUnitLabelSize As System.Drawing.SizeF
        Dim g As Graphics
        g = PictureTest.CreateGraphics
        MeasureUnitLabelSize = g.MeasureString(MeasureUnitLabel.Text, MeasureUnitLabel.Font)
        ' The measure unit is right-aligned 5 px from the control's right edge and sits just above
        ' the first splitter line.
        Select Case MeasureUnitHasExponentVar
            Case enTypeExpOrFoot.NONE
                ExpMeasureUnitLabel.Visible = False
                FootMeasureUnitLabel.Visible = False
                MeasureUnitLabel.Top = CInt(Me.FirstLinePosition - MeasureUnitLabelSize.Height) - 3
                MeasureUnitLabel.Left = CInt(Size.Width - MeasureUnitLabelSize.Width) - 5

            Case enTypeExpOrFoot.EXPONENT
                ExpMeasureUnitLabel.Visible = True
                FootMeasureUnitLabel.Visible = False
                MeasureUnitLabel.Top = CInt(Me.FirstLinePosition - MeasureUnitLabelSize.Height)
                ExpMeasureUnitLabel.Top = MeasureUnitLabel.Top
                Dim ExpMeasureUnitLabelSize As System.Drawing.SizeF
                ' An empty exponent counts as zero width, so the unit text moves up to the right
                ' margin.
                If ExpMeasureUnitLabel.Text.Length = 0 Then
                    ExpMeasureUnitLabelSize = New System.Drawing.SizeF(0, 0)
                Else
                    ExpMeasureUnitLabelSize = g.MeasureString(ExpMeasureUnitLabel.Text, ExpMeasureUnitLabel.Font)
                End If
                ExpMeasureUnitLabel.Left = CInt(Me.Width - ExpMeasureUnitLabelSize.Width) - 5
                MeasureUnitLabel.Left = ExpMeasureUnitLabel.Left - CInt(MeasureUnitLabelSize.Width) - 3

            Case enTypeExpOrFoot.FOOTER
                ExpMeasureUnitLabel.Visible = False
                FootMeasureUnitLabel.Visible = True
                Dim FootMeasureUnitLabelSize As System.Drawing.SizeF
                If FootMeasureUnitLabel.Text.Length = 0 Then
                    FootMeasureUnitLabelSize = New System.Drawing.SizeF(0, 0)
                Else
                    FootMeasureUnitLabelSize = g.MeasureString(FootMeasureUnitLabel.Text, FootMeasureUnitLabel.Font)
                End If
                ' Raises the unit by the footer height, then adds 5 px back so the footer overlaps
                ' the unit's lower edge.
                MeasureUnitLabel.Top = CInt(Me.FirstLinePosition - MeasureUnitLabelSize.Height - FootMeasureUnitLabelSize.Height) + 5
                FootMeasureUnitLabel.Top = CInt(Me.FirstLinePosition - FootMeasureUnitLabelSize.Height)
                FootMeasureUnitLabel.Left = CInt(Me.Width - FootMeasureUnitLabelSize.Width) - 5
                MeasureUnitLabel.Left = FootMeasureUnitLabel.Left - CInt(MeasureUnitLabelSize.Width) - 3

            Case enTypeExpOrFoot.BOTH
                ExpMeasureUnitLabel.Visible = True
                FootMeasureUnitLabel.Visible = True
                Dim ExpMeasureUnitLabelSize As System.Drawing.SizeF
                If ExpMeasureUnitLabel.Text.Length = 0 Then
                    ExpMeasureUnitLabelSize = New System.Drawing.SizeF(0, 0)
                Else
                    ExpMeasureUnitLabelSize = g.MeasureString(ExpMeasureUnitLabel.Text, ExpMeasureUnitLabel.Font)
                End If
                Dim FootMeasureUnitLabelSize As System.Drawing.SizeF
                If FootMeasureUnitLabel.Text.Length = 0 Then
                    FootMeasureUnitLabelSize = New System.Drawing.SizeF(0, 0)
                Else
                    FootMeasureUnitLabelSize = g.MeasureString(FootMeasureUnitLabel.Text, FootMeasureUnitLabel.Font)
                End If
                MeasureUnitLabel.Top = CInt(Me.FirstLinePosition - MeasureUnitLabelSize.Height - FootMeasureUnitLabelSize.Height) + 5
                ExpMeasureUnitLabel.Top = MeasureUnitLabel.Top
                FootMeasureUnitLabel.Top = CInt(Me.FirstLinePosition - FootMeasureUnitLabelSize.Height)
                Dim MaxWidth As Integer
                ' Exponent and footer share the left edge of the wider one, stacking them in one
                ' column. Example: width 250, exponent 12 px and footer 20 px put both at 225, and
                ' the unit at 225 − unit width − 3.
                MaxWidth = CInt(Math.Max(ExpMeasureUnitLabelSize.Width, FootMeasureUnitLabelSize.Width))
                ExpMeasureUnitLabel.Left = Me.Size.Width - MaxWidth - 5
                FootMeasureUnitLabel.Left = Me.Size.Width - MaxWidth - 5
                MeasureUnitLabel.Left = FootMeasureUnitLabel.Left - CInt(MeasureUnitLabelSize.Width) - 3
        End Select
        g.Dispose()
        PictureTest.Dispose()
    End Sub

    Private Sub RefreshColor()
        ' Enabled colours apply unless EnabledWithMyColor is on and EnabledControl is False. With
        ' EnabledWithMyColor off, the enabled colours always stay and the base class handles the
        ' disabled look.
        If EnabledControl Or (Not EnabledControl And Not EnabledWithMyColor) Then
            'Set colors Containers and Labels;
            PrincipalContainer.Panel1.BackColor = Me.TitleBackColorVar
            PrincipalContainer.Panel1.ForeColor = Me.TitleForeColorVar
            TitleLabel.BackColor = Me.TitleBackColorVar
            ExpTitleLabel.BackColor = Me.TitleBackColorVar
            FootTitleLabel.BackColor = Me.TitleBackColorVar
            MeasureUnitLabel.BackColor = Me.TitleBackColorVar
            ExpMeasureUnitLabel.BackColor = Me.TitleBackColorVar
            FootMeasureUnitLabel.BackColor = Me.TitleBackColorVar
            TitleLabel.ForeColor = Me.TitleForeColorVar
            ExpTitleLabel.ForeColor = Me.TitleForeColorVar
            FootTitleLabel.ForeColor = Me.TitleForeColorVar
            MeasureUnitLabel.ForeColor = Me.TitleForeColorVar
            ExpMeasureUnitLabel.ForeColor = Me.TitleForeColorVar
            FootMeasureUnitLabel.ForeColor = Me.TitleForeColorVar

            SecondaryContainer.Panel1.BackColor = Me.AxisValueBackColorVar
            SecondaryContainer.Panel1.ForeColor = Me.AxisValueForeColorVar
            SecondaryContainer.Panel2.BackColor = Me.ValueBackColorVar
            SecondaryContainer.Panel2.ForeColor = Me.ValueForeColorVar
            ValueLabel.BackColor = Me.ValueBackColorVar
            ValueLabel.ForeColor = Me.ValueForeColorVar
            If Not ListOfLabel Is Nothing Then
                For I As Integer = 0 To ListOfLabel.Count - 1
                    CType(ListOfLabel(I), Label).ForeColor = Me.AxisValueForeColorVar
                    CType(ListOfLabel(I), Label).BackColor = Me.AxisValueBackColorVar
                Next
            End If
            Histogram.BackColor = Me.HistogramColorVar

        Else
            If Not EnabledControl And EnabledWithMyColor Then
                'Set colors Containers and Labels;
                PrincipalContainer.Panel1.BackColor = Me.TitleDisableBackColorVar
                PrincipalContainer.Panel1.ForeColor = Me.TitleDisableForeColorVar
                TitleLabel.BackColor = Me.TitleDisableBackColorVar
                ExpTitleLabel.BackColor = Me.TitleDisableBackColorVar
                FootTitleLabel.BackColor = Me.TitleDisableBackColorVar
                MeasureUnitLabel.BackColor = Me.TitleDisableBackColorVar
                ExpMeasureUnitLabel.BackColor = Me.TitleDisableBackColorVar
                FootMeasureUnitLabel.BackColor = Me.TitleDisableBackColorVar
                TitleLabel.ForeColor = Me.TitleDisableForeColorVar
                ExpTitleLabel.ForeColor = Me.TitleDisableForeColorVar
                FootTitleLabel.ForeColor = Me.TitleDisableForeColorVar
                MeasureUnitLabel.ForeColor = Me.TitleDisableForeColorVar
                ExpMeasureUnitLabel.ForeColor = Me.TitleDisableForeColorVar
                FootMeasureUnitLabel.ForeColor = Me.TitleDisableForeColorVar

                SecondaryContainer.Panel1.BackColor = Me.HistogramDisableBackColorVar
                SecondaryContainer.Panel1.ForeColor = Me.HistogramDisableForeColorVar
                SecondaryContainer.Panel2.BackColor = Me.ValueDisableBackColorVar
                SecondaryContainer.Panel2.ForeColor = Me.ValueDisableForeColorVar
                ValueLabel.BackColor = Me.ValueDisableBackColorVar
                ValueLabel.ForeColor = Me.ValueDisableForeColorVar
                For I As Integer = 0 To ListOfLabel.Count - 1
                    CType(ListOfLabel(I), Label).ForeColor = Me.HistogramDisableForeColorVar
                    CType(ListOfLabel(I), Label).BackColor = Me.HistogramDisableBackColorVar
                Next
                Histogram.BackColor = Me.HistogramDisableColorVar

            End If
        End If
    End Sub

    ''' <summary>
    ''' The bar is recomputed only when Value is assigned. Changing the scale limits,
    ''' NumberScaleValues or DecimalSeparator leaves the bar as it was until the next Value.
    ''' </summary>
    Private Sub ShowHistogramValue()
        Dim DoubleValue As Double
        Dim HistogramScale As Double
        Dim CurrentHistogramValue As Double
        Try
            ' Parsed with nfi, so the text must use DecimalSeparator, not the current culture.
            ' Text that fails to parse, such as the initial "---", draws the bar as if the value
            ' were 0.
            DoubleValue = Convert.ToDouble(Me.Value, Me.nfi)
        Catch ex As Exception
            DoubleValue = 0
        End Try
        HistogramScale = Me.AxisSize.Height / Me.NumberScaleValues
        ' Counts how many scale steps the value spans, and HistogramScale turns steps into pixels.
        ' NumberScaleValues cancels out. Example: min 0, max 100, 10 steps, AxisSize.Height 300,
        ' value 45 gives 4.5 steps × 30 px = 135 px.
        CurrentHistogramValue = (DoubleValue - Me.MinimumScale) / ((Me.MaximumScale - Me.MinimumScale) / Me.NumberScaleValues)
        Histogram.Height = CInt(CurrentHistogramValue * HistogramScale)
        ' The bar grows upward: its bottom edge sits one pixel above PtOrigin.Y, on the X axis
        ' line.
        Histogram.Top = Me.PtOrigin.Y - Me.Histogram.Height - 1
    End Sub

    Private Sub CreateAxisValues()
        Dim IndN As Integer
        If Not ListOfLabel Is Nothing Then

            ' Old scale labels are taken out of Panel1 by identity before the list is cleared.
            ' Without this, each rebuild would stack new labels on top of the old ones.
            For I As Integer = 0 To ListOfLabel.Count - 1
                For N As Integer = 0 To SecondaryContainer.Panel1.Controls.Count - 1
                    If ListOfLabel(I) Is SecondaryContainer.Panel1.Controls.Item(N) Then
                        SecondaryContainer.Panel1.Controls.RemoveAt(N)
                        Exit For
                    End If
                Next
                ListOfLabel(I).Dispose()
            Next

            ListOfLabel.Clear()
            ' When MaximumScale is not above MinimumScale, the old labels are still removed and
            ' the scale is left empty.
            If Me.MaximumScale > Me.MinimumScale Then
                Dim Label As Windows.Forms.Label
                Dim ScaleValue As Double
                Dim ScaleHeight As Double
                Dim ValueLabel As String                      'Value to show
                Dim ValueLabelHeight As Integer               'Coordinate Y
                Dim ValueLabelLength As Integer               'Coordinate X

                ScaleValue = (Me.MaximumScaleVar - Me.MinimumScaleVar) / Me.NumberScaleValuesVar
                ' Inclusive of both ends, so NumberScaleValues + 1 labels are built. Example:
                ' 0..100 with 10 steps gives 0, 10, …, 100.
                For IndN = 0 To Me.NumberScaleValuesVar
                    ' Formatted with "N" and nfi, so NumDecimalDigits and DecimalSeparator control
                    ' the text.
                    ValueLabel = (Me.MinimumScale + IndN * ScaleValue).ToString("N", nfi)
                    Label = New Windows.Forms.Label
                    Label.Text = ValueLabel
                    Label.AutoSize = True
                    Label.TextAlign = ContentAlignment.MiddleRight
                    Label.Font = Me.AxisValueFont
                    Label.ForeColor = Me.AxisValueForeColor
                    Label.BackColor = Me.AxisValueBackColor
                    SecondaryContainer.Panel1.Controls.Add(Label)

                    ScaleHeight = (Me.PtOrigin.Y - Me.PtTop.Y) / Me.NumberScaleValuesVar

                    ' Right-aligns the label so it ends 5 px left of the Y axis. Labels wider than
                    ' that space are clamped to x = 0 and may overlap the axis.
                    ValueLabelLength = Me.PtOrigin.X - Label.Width - 5

                    If ValueLabelLength < 0 Then
                        ValueLabelLength = 0
                    End If

                    ' Centres each label vertically on its tick. Example: origin Y 200, top Y 20,
                    ' 10 steps gives ScaleHeight 18, so step 3 sits at 200 − 54 − Height/2.
                    ValueLabelHeight = CInt(Me.PtOrigin.Y - IndN * ScaleHeight - Label.Height / 2)

                    ' Pulls a label that would start below the panel back up so it stays fully
                    ' inside.
                    If ValueLabelHeight > SecondaryContainer.Panel1.Height Then
                        ValueLabelHeight = SecondaryContainer.Panel1.Height - Label.Height
                    End If

                    Label.Location = New Drawing.Point(ValueLabelLength, ValueLabelHeight)
                    ListOfLabel.Add(Label)
                Next
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
