Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace ValsaTra
Public Class TTTachoMeterDisplay
    Const MIN_LAYOUTANGLE = 5
    Const MAX_LAYOUTANGLE = 90

    Dim nfi As System.Globalization.NumberFormatInfo

    Dim MinValue As Double
    Dim MaxValue As Double

    Dim GraphColorVar As Color
    Dim GraphInternalColorVar As Color

    Dim LayoutAngleVar As Integer
    Dim GraphWidthVar As Integer

    ' point 1 (x,y)
    Dim MinXPos1 As Single
    Dim MinYPos1 As Single

    ' point 2 (x,y)
    Dim MinXPos2 As Single
    Dim MinYPos2 As Single

    Dim MaxXPos1 As Single
    Dim MaxYPos1 As Single

    Dim MaxXPos2 As Single
    Dim MaxYPos2 As Single

    Dim RadiantAngle As Single

    Dim NumericValue As Double

    Dim OutRectangle As Rectangle
    Dim InRectangle As Rectangle

    Dim ValueTopVar As Integer
    Dim TTDarkDarkGray As New System.Drawing.SolidBrush(Color.FromArgb(255, 50, 50, 50))
    Dim AngMin As Integer = 59
    Dim AngMax As Integer = 120
    ''' <summary>
    ''' Degrees covered by the ring: 59 + (360 - 120) = 299, which leaves a gap from 59 to 120
    ''' degrees.
    ''' </summary>
    Dim LenhOfArc As Integer = (AngMin + (360 - AngMax))
    Dim shadowAngle As Integer = 75
    Dim a As Single = 0.0!
    Dim CurrentAngleForValue As Double
    Dim RectColor As Brush

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Dim c As System.Globalization.CultureInfo
        InitializeComponent()
        ' Italian culture with user overrides ignored, then forced to '.' decimals, no grouping
        ' and 0 decimals, so parsing and formatting through nfi don't follow the machine settings.
        c = New System.Globalization.CultureInfo("it-IT", False)
        nfi = c.NumberFormat
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ""
        nfi.NumberDecimalDigits = 0
        ' Add any initialization after the InitializeComponent() call.
        MeasureUnitLabel.Text = "Unit"

        MinValue = Convert.ToDouble(MinimumLabel.Text)
        MaxValue = Convert.ToDouble(MaximumLabel.Text)
        GraphColorVar = Color.Red
        GraphInternalColor = Color.White
        BackColor = Color.Transparent
        LayoutAngleVar = 30
        ' 30 degrees in radians (pi / 6), matching LayoutAngleVar.
        RadiantAngle = 0.5235988
        GraphWidthVar = 30
        ValueTopVar = 0
        ReloadMinimumAndMaximumPosition()
    End Sub

    Public Property ValueForeColor() As System.Drawing.Color
        Get
            Return ValueLabel.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ValueLabel.ForeColor = value
            Me.MeasureUnitLabel.ForeColor = value
            Refresh()
        End Set
    End Property

    'the font used for displaying the current value and the measure units
    Public Property ValueFont() As System.Drawing.Font
        Get
            Return ValueLabel.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Me.ValueLabel.Font = value
            Me.MeasureUnitLabel.Font = value
            ReloadValuePosition()
        End Set
    End Property

    'Sets or returns the value displayed in the display
    Public Property Value() As String
        Get
            Return ValueLabel.Text
        End Get
        Set(ByVal Value As String)
            ' An empty string keeps the previous NumericValue, and text that doesn't parse gives
            ' 0. The result is clamped to the limits, but the label still shows the text as given.
            If Value.Length > 0 Then
                Try
                    NumericValue = Convert.ToDouble(Value, nfi)
                Catch vSysEx As System.SystemException
                    NumericValue = 0
                End Try
            End If

            If NumericValue > MaxValue Then
                NumericValue = MaxValue
            End If

            If NumericValue < MinValue Then
                NumericValue = MinValue

            End If

            Me.ValueLabel.Text = Value
            ReloadValuePosition()
            Me.Refresh()
        End Set
    End Property

    'Sets or returns the distance of the value label from the top margin of the gauge
    Public Property ValueTop() As Integer
        Get
            Return ValueTopVar
        End Get
        Set(ByVal value As Integer)
            ValueTopVar = value
            ReloadValuePosition()
        End Set
    End Property

    'this property is used for displaying several digits after the decimal point in the display and consequently in the minimum and maximum values
    '(ex. 5.28)
    Public Property NumberDecimalDigits() As Int32
        Get
            Return nfi.NumberDecimalDigits
        End Get
        Set(ByVal value As Int32)
            nfi.NumberDecimalDigits = value
            ' A failed parse silently skips the remaining steps. The limits are reread as Single,
            ' so they lose precision beyond about 7 digits.
            Try
                MinValue = Convert.ToSingle(Me.MinimumLabel.Text, nfi)
                Me.MinimumLabel.Text = MinValue.ToString("N", nfi)

                MaxValue = Convert.ToSingle(Me.MaximumLabel.Text, nfi)
                Me.MaximumLabel.Text = MaxValue.ToString("N", nfi)

                If Me.ValueLabel.Text.Length > 0 Then
                    Me.ValueLabel.Text = Convert.ToDouble(Me.ValueLabel.Text, nfi).ToString("N", nfi)
                Else
                    Me.ValueLabel.Text = String.Empty
                End If
                ReloadValuePosition()

            Catch vSysEx As System.SystemException
            End Try
        End Set
    End Property

    ' Specifies the character to use as the decimal separator.
    Public Property NumberDecimalSeparator() As String
        Get
            Return nfi.NumberDecimalSeparator
        End Get
        Set(ByVal Value As String)
            Dim vValue As Double
            Dim vValueMin As Double
            Dim vValueMax As Double

            ' If either limit can't be parsed, the separator is left unchanged.
            Try
                vValueMin = Convert.ToDouble(Me.MinimumLabel.Text, nfi)
                vValueMax = Convert.ToDouble(Me.MaximumLabel.Text, nfi)
            Catch vSysEx As System.SystemException
                Exit Property
            End Try

            Try
                If Me.ValueLabel.Text.Length > 0 Then
                    vValue = Convert.ToDouble(Me.ValueLabel.Text, nfi)
                End If
            Catch vSysEx As System.SystemException
            End Try

            ' Min, max and value are read with the old separator first, because after switching
            ' they could no longer be parsed.
            nfi.NumberDecimalSeparator = Value

            Try
                Me.MinimumLabel.Text = vValueMin.ToString("N", nfi)
                Me.MaximumLabel.Text = vValueMax.ToString("N", nfi)
            Catch vSysEx As System.SystemException
            End Try

            Try
                If Me.ValueLabel.Text.Length > 0 Then
                    Me.ValueLabel.Text = vValue.ToString("N", nfi)
                Else
                    Me.ValueLabel.Text = String.Empty
                End If
            Catch vSysEx As System.SystemException
            End Try
            ReloadValuePosition()
        End Set
    End Property

    ' Specifies the text used as unit of measurement.
    Public Property MeasureUnit() As String
        Get
            Return MeasureUnitLabel.Text
        End Get
        Set(ByVal Value As String)
            MeasureUnitLabel.Text = Value
            ReloadValuePosition()
        End Set
    End Property

    'Specifies or returns the value of the minimum of the gauge expressed in string type
    Public Property MinimumValue() As String
        Get
            Return Me.MinimumLabel.Text
        End Get
        Set(ByVal Value As String)
            ' This parse is outside the Try, so unparsable text throws here. A minimum equal to
            ' the maximum is accepted.
            If Convert.ToSingle(Value, nfi) > MaxValue Then
                Exit Property
            End If
            Try
                MinValue = Convert.ToSingle(Value, nfi)
                Me.MinimumLabel.Text = MinValue.ToString("N", nfi)
            Catch vSysEx As SystemException
            End Try
            Me.Invalidate()
        End Set
    End Property

    'Specifies or returns the value of the maximum of the gauge expressed in string type
    Public Property MaximumValue() As String
        Get
            Return MaximumLabel.Text
        End Get
        Set(ByVal Value As String)

            ' As in MinimumValue, unparsable text throws before the Try, and equal limits are
            ' accepted.
            If Convert.ToSingle(Value, nfi) < MinValue Then
                Exit Property
            End If

            Try
                MaxValue = Convert.ToSingle(Value, nfi)
                Me.MaximumLabel.Text = MaxValue.ToString("N", nfi)
            Catch vSysEx As SystemException
            End Try
            Me.Invalidate()
        End Set
    End Property

    'specifies or returns the font for the maximum and minimum values on the gauge
    Public Property MinimumMaximumFont() As System.Drawing.Font
        Get
            Return Me.MinimumLabel.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MinimumLabel.Font = Value
            MaximumLabel.Font = Value
        End Set
    End Property

    ' Specifies or returns the color of the inside of the gauge
    Public Property GraphInternalColor() As Color
        Get
            Return GraphInternalColorVar
        End Get
        Set(ByVal Value As Color)
            GraphInternalColorVar = Value
            Invalidate()
        End Set
    End Property

    ' Specifies or returns the colour of the outside of the gauge
    Public Property GraphColor() As Color
        Get
            Return GraphColorVar
        End Get
        Set(ByVal Value As Color)
            GraphColorVar = Value
            Invalidate()
        End Set
    End Property

    'Sets or returns the layout angle (in degrees) of the range of the gauge from the minimum to the maximum
    Public Property LayoutAngle() As Integer
        Get
            Return LayoutAngleVar
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    ' Sets or returns the thickness of the sensor shape.
    Public Property GraphWidth() As Integer
        Get
            Return GraphWidthVar
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    ' For internal use
    Public Overloads Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal Value As Size)
            MyBase.Size = Value
        End Set
    End Property
    ' For internal use
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        MyBase.Refresh()

        ' Re-centres the value and unit labels for the new width.
        ReloadValuePosition()
    End Sub
    ' Carries out the graphics elements of the control.
    Protected Overrides Overloads Sub OnPaint(ByVal e As PaintEventArgs)

        ' Elementi grafici del quadrante analogico
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' The ring is centred on half the height on both axes, so it stays round and centred only
        ' while the control is square.
        Dim vCenter As Single = Me.Height / 2
        Dim XPos As Single = 0.0!
        Dim YPos As Single = 0.0!

        ' a is a field, so it has to be reset at every paint.
        a = 0.0!

        ' An empty text leaves the ring empty. Otherwise the ring follows NumericValue, which the
        ' Value setter parsed with this display's separator and clamped to the limits.
        If Me.Value.Length = 0 Then
            CurrentAngleForValue = 0
        Else
            ' Maps the value's place between minimum and maximum onto the 299-degree arc. For
            ' example, value 75 with limits 50 and 100 gives 149.5 degrees.
            CurrentAngleForValue = (LenhOfArc * (NumericValue - MinValue)) / (MaxValue - MinValue)
        End If

        ' Steps of 3.6 degrees give 100 segments. Angle 0 points right and positive angles turn
        ' clockwise on screen, so the gap from AngMin to AngMax sits around the bottom, where the
        ' minimum and maximum labels are.
        While a < 360
            e.Graphics.TranslateTransform(XPos + vCenter, YPos + vCenter)
            e.Graphics.RotateTransform(a)
            If (a >= 0 And a <= AngMin) OrElse (a >= AngMax And a <= 360) Then
                ' What is left of the value's angle once the arc has passed 360 degrees.
                Dim mTmp As Double = CurrentAngleForValue - (360 - AngMax)
                ' Filling starts at AngMax and runs clockwise, then goes on from 0 towards AngMin
                ' up to the value's angle.
                If (a <= AngMin AndAlso a < mTmp) OrElse (a >= AngMax AndAlso a < (CurrentAngleForValue + AngMax)) Then
                    ' For a 300-pixel height, vCenter is 150, so each segment starts 100 px from
                    ' the centre, is 25 px long and 12.5 px thick.
                    e.Graphics.FillRectangle(New System.Drawing.SolidBrush(GraphColor), vCenter / 1.5!, -vCenter / 12!, vCenter / 6!, vCenter / 12!)
                Else
                    e.Graphics.FillRectangle(New System.Drawing.SolidBrush(GraphInternalColor), vCenter / 1.5!, -vCenter / 12!, vCenter / 6!, vCenter / 12!)
                End If
            Else
                e.Graphics.FillRectangle(New System.Drawing.SolidBrush(Color.Transparent), vCenter / 1.5!, -vCenter / 12!, vCenter / 6!, vCenter / 12!)
            End If
            ' Clears the translation and rotation so the next segment is placed from the origin
            ' and not on top of this transform.
            e.Graphics.ResetTransform()
            a = a + 3.6
        End While
    End Sub

    Private Sub ReloadValuePosition()
        Dim X As Int32
        Dim vMeasure As SizeF
        Dim vPicture As PictureBox
        Dim vGraphics As Graphics
        vPicture = New PictureBox
        ' A separate PictureBox supplies the Graphics used only for MeasureString.
        vGraphics = vPicture.CreateGraphics()
        ' A negative ValueTop is kept in the property, but the label is held at 0.
        ValueLabel.Top = ValueTopVar
        If ValueLabel.Top < 0 Then
            ValueLabel.Top = 0
        End If
        vMeasure = vGraphics.MeasureString(Me.ValueLabel.Text, Me.ValueLabel.Font)
        ' Centres the text. For example, width 300 and text width 24 give 150 - 12 = 138. Wider
        ' text is pinned to the left edge.
        X = ((Me.Width \ 2) - (Convert.ToInt32(vMeasure.Width) \ 2))
        If X < 0 Then
            X = 0
        End If
        ValueLabel.Left = X

        ' The unit sits just under the value and overlaps it by 5 px.
        MeasureUnitLabel.Top = ValueLabel.Top - 5 + Convert.ToInt32(vMeasure.Height)

        vMeasure = vGraphics.MeasureString(MeasureUnitLabel.Text, Me.MeasureUnitLabel.Font)
        X = ((Me.Width \ 2) - (Convert.ToInt32(vMeasure.Width) \ 2))
        If X < 0 Then
            X = 0
        End If
        MeasureUnitLabel.Left = X
        vGraphics.Dispose()
        vPicture.Dispose()
    End Sub

    Private Sub ReloadMinimumAndMaximumPosition()
        ' For 300x300 this gives top 3 * 75 + 40 = 265, the maximum at x 225 and the minimum at x
        ' 75. It is called only from the constructor, so these labels don't follow later resizes.
        MaximumLabel.Top = 3 * CInt(Me.Size.Height / 4) + 40
        MaximumLabel.Left = 3 * CInt(Me.Size.Width / 4)
        MinimumLabel.Top = MaximumLabel.Top
        MinimumLabel.Left = CInt(Me.Size.Width / 4)
    End Sub

End Class
End Namespace
