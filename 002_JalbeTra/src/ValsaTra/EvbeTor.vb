' A Windows Forms control that plots incoming readings as a curve between a minimum and a maximum,
' with a title, a measure unit and a current-value label laid out around two axis lines. A button
' switches between recording and browsing, and in browsing mode the track bar scrolls through past
' readings. SetValue writes each reading into GraphValues and MyPoints at slot LastIndex, and
' OnPaint draws the curve from those points. OnResize sizes both arrays and the bar range from
' Width and PixelToShift, and clears the history. The shared nfi format parses and prints every
' number, so changing its separator or digit count reformats the labels.
Namespace ValsaTra
''' <summary>
''' DefaultEvent makes a designer double-click on the control create a StopButtonClick handler.
''' </summary>
<System.ComponentModel.DefaultEvent("StopButtonClick")> _
<Global.System.CLSCompliant(True)> _
Public Class EvbeTor
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' FWD_MODE records and plots readings, and STOP_MODE freezes recording so the bar can browse.
    ''' The button image shows the action the next click will take, not the current mode.
    ''' </summary>
    Private Enum enStatusButton
        FWD_MODE = 0
        STOP_MODE = 1
    End Enum

    ''' <summary>
    ''' Chooses which small labels go beside the title or the unit. EXPONENT is top-aligned like a
    ''' superscript, FOOTER is bottom-aligned like a subscript, and BOTH puts the two at the same
    ''' left edge.
    ''' </summary>
    Public Enum enTypeExpOrFoot
        NONE
        EXPONENT
        FOOTER
        BOTH
    End Enum

#Region " Variables "

    Private DirectoryImageVar As String
    Private StatusButton As enStatusButton
    Private TitleHasExponentVar As enTypeExpOrFoot
    Private MeasureUnitHasExponentVar As enTypeExpOrFoot
    ''' <summary>
    ''' Used for every parse and every display of numbers, so all labels share one decimal separator
    ''' and one digit count.
    ''' </summary>
    Private nfi As Globalization.NumberFormatInfo
    ''' <summary>
    ''' MyPoints and GraphValues are parallel arrays indexed by the same slot. OnResize gives each
    ''' of them BarValues.Maximum + 1 elements.
    ''' </summary>
    Private MyPoints As PointF()
    Private GraphValues As Double()
    Private PixelToShiftVar As Integer
    ''' <summary>
    ''' MinValue and MaxValue are the numeric forms of the min and max labels; SetValue clamps and
    ''' scales readings against them.
    ''' </summary>
    Private MinValue As Single
    Private MaxValue As Single
    Private StartIndex As Integer
    ''' <summary>
    ''' LastIndex is both the next slot SetValue writes and the number of points OnPaint draws.
    ''' </summary>
    Private LastIndex As Integer
    Private Const STOP_IMAGE As String = "Stop.gif"
    Private Const FWD_IMAGE As String = "Fwd.gif"

#End Region

#Region " Creator "

    ''' <summary>
    ''' Sets up the default status, image folder, layout modes and number format, then reads the
    ''' designer's min and max label texts as the starting range.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' This must come before DirectoryImage, because that setter picks the image from the
        ' current status.
        StatusButton = enStatusButton.FWD_MODE
        DirectoryImage = "img"
        TitleHasExponent = enTypeExpOrFoot.NONE
        MeasureUnitHasExponent = enTypeExpOrFoot.NONE

        ' Uses the it-IT number format as a base, then forces a dot decimal separator, no grouping
        ' and zero decimals, so parsing does not depend on the machine's culture.
        nfi = New Globalization.CultureInfo("it-IT", False).NumberFormat

        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ""
        nfi.NumberDecimalDigits = 0

        PixelToShiftVar = 2

        ' If a designer label text does not parse, the value silently stays 0.
        Try
            MinValue = Convert.ToSingle(MinimumLabel.Text, nfi)
        Catch ex As SystemException

        End Try

        Try
            MaxValue = Convert.ToSingle(MaximumLabel.Text, nfi)
        Catch ex As SystemException

        End Try

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' The setter loads the image that matches the current status from the new folder. A missing
    ''' file or a failed load leaves the previous image in place. A relative folder such as the
    ''' default "img" resolves against the process's current directory.
    ''' </summary>
    Public Property DirectoryImage() As String
        Get
            Return DirectoryImageVar
        End Get
        Set(ByVal Value As String)
            DirectoryImageVar = Value

            Dim ImageName As String = Nothing

            Select Case StatusButton
                Case enStatusButton.FWD_MODE
                    ImageName = IO.Path.Combine(DirectoryImageVar, STOP_IMAGE)
                Case enStatusButton.STOP_MODE
                    ImageName = IO.Path.Combine(DirectoryImageVar, FWD_IMAGE)
            End Select

            If IO.File.Exists(ImageName) = True Then
                Try
                    StopButton.Image = Image.FromFile(ImageName)
                Catch ex As SystemException

                End Try
            End If

        End Set
    End Property

    ''' <summary>
    ''' Each title-related setter reruns the layout chain, because a change in text or font changes
    ''' the measured widths that the next labels are placed after.
    ''' </summary>
    Public Property Title() As String
        Get
            Return TitleLabel.Text
        End Get
        Set(ByVal Value As String)
            TitleLabel.Text = Value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property TitleFont() As Font
        Get
            Return TitleLabel.Font
        End Get
        Set(ByVal Value As Font)
            TitleLabel.Font = Value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property TitleHasExponent() As enTypeExpOrFoot
        Get
            Return TitleHasExponentVar
        End Get
        Set(ByVal Value As enTypeExpOrFoot)
            TitleHasExponentVar = Value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property ExpTitle() As String
        Get
            Return ExpTitleLabel.Text
        End Get
        Set(ByVal Value As String)
            ExpTitleLabel.Text = Value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property ExpTitleFont() As Font
        Get
            Return ExpTitleLabel.Font
        End Get
        Set(ByVal Value As Font)
            ExpTitleLabel.Font = Value
            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property FootTitle() As String
        Get
            Return FootTitleLabel.Text
        End Get
        Set(ByVal Value As String)
            FootTitleLabel.Text = Value

            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    Public Property FootTitleFont() As Font
        Get
            Return FootTitleLabel.Font
        End Get
        Set(ByVal Value As Font)
            FootTitleLabel.Font = Value

            ReloadExpAndFootTitlePosition()
        End Set
    End Property

    ''' <summary>
    ''' The unit setters rerun only the unit's exponent and footer placement; the unit label itself
    ''' is positioned by the title chain.
    ''' </summary>
    Public Property MeasureUnitHasExponent() As enTypeExpOrFoot
        Get
            Return MeasureUnitHasExponentVar
        End Get
        Set(ByVal Value As enTypeExpOrFoot)
            MeasureUnitHasExponentVar = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property MeasureUnit() As String
        Get
            Return MeasureUnitLabel.Text
        End Get
        Set(ByVal Value As String)
            MeasureUnitLabel.Text = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property MeasureUnitFont() As Font
        Get
            Return MeasureUnitLabel.Font
        End Get
        Set(ByVal Value As Font)
            MeasureUnitLabel.Font = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property ExpMeasureUnit() As String
        Get
            Return ExpMeasureUnitLabel.Text
        End Get
        Set(ByVal Value As String)
            ExpMeasureUnitLabel.Text = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property ExpMeasureUnitFont() As Font
        Get
            Return ExpMeasureUnitLabel.Font
        End Get
        Set(ByVal Value As Font)
            ExpMeasureUnitLabel.Font = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property FootMeasureUnit() As String
        Get
            Return FootMeasureUnitLabel.Text
        End Get
        Set(ByVal Value As String)
            FootMeasureUnitLabel.Text = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    Public Property FootMeasureUnitFont() As Font
        Get
            Return FootMeasureUnitLabel.Font
        End Get
        Set(ByVal Value As Font)
            FootMeasureUnitLabel.Font = Value
            ReloadExpAndFootMeasureUnitPosition()
        End Set
    End Property

    ''' <summary>
    ''' X is forced to 0 so the line always starts at the left edge, and the vertical line's height
    ''' is set to Y. The title and the min/max labels are re-placed because their positions are
    ''' computed from this Y.
    ''' </summary>
    Public Property HorizontalLineLocation() As Point
        Get
            Return HorizontalLine.Location
        End Get
        Set(ByVal Value As Point)
            HorizontalLine.Location = New Point(0, Value.Y)
            VerticalLine.Height = Value.Y
            ReloadExpAndFootTitlePosition()
            ReloadMinimumAndMaximumPosition()
        End Set
    End Property

    ''' <summary>
    ''' The value, minimum and maximum labels share one colour, and OnPaint draws the curve with the
    ''' value label's colour.
    ''' </summary>
    Public Property ValueForeColor() As Drawing.Color
        Get
            Return ValueLabel.ForeColor
        End Get
        Set(ByVal Value As Drawing.Color)
            ValueLabel.ForeColor = Value
            MinimumLabel.ForeColor = Value
            MaximumLabel.ForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Reparses the three labels with nfi and rewrites them in "N" format with the new digit count.
    ''' For example, 2 digits turn a minimum of 0 into "0.00". A parse failure stops the rest
    ''' silently, so labels already rewritten keep their new text.
    ''' </summary>
    Public Property NumberDecimalDigits() As Integer
        Get
            Return nfi.NumberDecimalDigits
        End Get
        Set(ByVal Value As Integer)
            nfi.NumberDecimalDigits = Value

            Try
                MinValue = Convert.ToSingle(MinimumLabel.Text, nfi)
                MinimumLabel.Text = MinValue.ToString("N", nfi)

                MaxValue = Convert.ToSingle(MaximumLabel.Text, nfi)
                MaximumLabel.Text = MaxValue.ToString("N", nfi)

                If ValueLabel.Text.Length > 0 Then
                    ValueLabel.Text = Convert.ToDouble(ValueLabel.Text, nfi).ToString("N", nfi)
                Else
                    ValueLabel.Text = String.Empty
                End If

                ReloadValuePosition()

            Catch ex As SystemException

            End Try

        End Set
    End Property

    ''' <summary>
    ''' The labels are parsed with the old separator before it is replaced; after switching to ","
    ''' the text "12.5" would no longer read as twelve and a half. If min or max fail to parse, the
    ''' property leaves without changing the separator. If the value text fails, Val stays 0 and the
    ''' label is rewritten as zero.
    ''' </summary>
    Public Property NumberDecimalSeparator() As String
        Get
            Return nfi.NumberDecimalSeparator
        End Get
        Set(ByVal Value As String)
            Dim Val, MinVal, MaxVal As Double

            Try
                MinVal = Convert.ToDouble(MinimumLabel.Text, nfi)
                MaxVal = Convert.ToDouble(MaximumLabel.Text, nfi)
            Catch ex As SystemException
                Exit Property
            End Try

            Try
                If ValueLabel.Text.Length > 0 Then
                    Val = Convert.ToDouble(ValueLabel.Text, nfi)
                End If
            Catch ex As SystemException

            End Try

            nfi.NumberDecimalSeparator = Value

            Try
                MinimumLabel.Text = MinVal.ToString("N", nfi)
                MaximumLabel.Text = MaxVal.ToString("N", nfi)
            Catch ex As SystemException

            End Try

            Try
                If ValueLabel.Text.Length > 0 Then
                    ValueLabel.Text = Val.ToString("N", nfi)
                Else
                    ValueLabel.Text = String.Empty
                End If
            Catch ex As SystemException

            End Try

            ReloadValuePosition()

        End Set
    End Property

    ''' <summary>
    ''' A minimum above MaxValue is ignored, while one equal to it is accepted. For example, with
    ''' MaxValue 100, setting "150" changes nothing. Points already stored keep the y they got when
    ''' they were added, so a new range applies only to later readings.
    ''' </summary>
    Public Property MinimumValue() As String
        Get
            Return MinimumLabel.Text
        End Get
        Set(ByVal Value As String)

            If Convert.ToSingle(Value, nfi) > MaxValue Then
                Exit Property
            End If

            Try
                MinValue = Convert.ToSingle(Value, nfi)
                MinimumLabel.Text = MinValue.ToString("N", nfi)
            Catch ex As SystemException

            End Try

            ReloadMinimumAndMaximumPosition()

        End Set
    End Property

    ''' <summary>
    ''' This mirrors MinimumValue: a maximum below MinValue is ignored, and only later readings use
    ''' the new scale.
    ''' </summary>
    Public Property MaximumValue() As String
        Get
            Return MaximumLabel.Text
        End Get
        Set(ByVal Value As String)

            If Convert.ToSingle(Value, nfi) < MinValue Then
                Exit Property
            End If

            Try
                MaxValue = Convert.ToSingle(Value, nfi)
                MaximumLabel.Text = MaxValue.ToString("N", nfi)
            Catch ex As SystemException

            End Try

            ReloadMinimumAndMaximumPosition()

        End Set
    End Property

    Public Property MinimumMaximumFont() As Font
        Get
            Return MinimumLabel.Font
        End Get
        Set(ByVal Value As Font)
            MinimumLabel.Font = Value
            MaximumLabel.Font = Value

            ReloadMinimumAndMaximumPosition()
        End Set
    End Property

    ''' <summary>
    ''' The step is accepted only while no reading is stored, because existing points carry x
    ''' positions from the old step. The bar range becomes Width \ step; for example, width 300 with
    ''' step 3 gives 100.
    ''' </summary>
    Public Property PixelToShift() As Integer
        Get
            Return PixelToShiftVar
        End Get
        Set(ByVal Value As Integer)
            If LastIndex = 0 Then
                PixelToShiftVar = Value
                BarValues.Maximum = Me.Width \ PixelToShiftVar
            End If
        End Set
    End Property

    ''' <summary>
    ''' The axis lines take the bar's colour, so the plot frame and the bar match.
    ''' </summary>
    Public Property TrackBarBackColor() As System.Drawing.Color
        Get
            Return BarValues.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            BarValues.BackColor = Value
            HorizontalLine.BackColor = Value
            VerticalLine.BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' This is Overloads, not Overrides, so it only runs when called through an EvbeTor reference.
    ''' Child controls without their own BackColor follow the parent. The track bar colour is saved
    ''' and restored so it keeps its own colour, and the title label is set explicitly because its
    ''' designer colour would not follow.
    ''' </summary>
    Public Overloads Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Dim TempColor As Drawing.Color = BarValues.BackColor
            MyBase.BackColor = Value
            BarValues.BackColor = TempColor
            TitleLabel.BackColor = Value
        End Set
    End Property

#End Region

#Region " Events "

    Public Event StopButtonClick()

    ''' <summary>
    ''' Going from STOP back to FWD restarts recording: the index and bar go to 0 and the value
    ''' label is cleared. Refresh then repaints, and with LastIndex 0 OnPaint draws no curve. Going
    ''' from FWD to STOP just freezes the stored data where it is.
    ''' </summary>
    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click

        Dim ImageName As String = Nothing

        Select Case StatusButton
            Case enStatusButton.STOP_MODE
                ImageName = IO.Path.Combine(DirectoryImageVar, STOP_IMAGE)
                StatusButton = enStatusButton.FWD_MODE
                StartIndex = 0
                LastIndex = 0
                BarValues.Value = 0
                ValueLabel.Text = String.Empty
                Refresh()
            Case enStatusButton.FWD_MODE
                ImageName = IO.Path.Combine(DirectoryImageVar, FWD_IMAGE)
                StatusButton = enStatusButton.STOP_MODE
        End Select

        If IO.File.Exists(ImageName) = True Then
            Try
                StopButton.Image = Image.FromFile(ImageName)
            Catch ex As SystemException

            End Try
        End If

        ' Handlers run after the status has switched, so they see the new mode.
        RaiseEvent StopButtonClick()

        ' In STOP_MODE this shows the reading under the bar, which is the newest one because
        ' SetValue moves the bar there, and raises TrackBarTimeScroll. In FWD_MODE the scroll
        ' handler does nothing.
        TrackValuesPerformScroll(BarValues.Value)

    End Sub

    Public Event TrackBarTimeScroll()

    ''' <summary>
    ''' In FWD_MODE the bar is driven only by SetValue, so user scrolling is ignored. In STOP_MODE
    ''' the bar is clamped to the last filled slot; for example, with LastIndex 40 a drag to 70
    ''' snaps back to 39.
    ''' </summary>
    Private Sub BarValues_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BarValues.Scroll
        Select Case StatusButton
            Case enStatusButton.FWD_MODE

            Case enStatusButton.STOP_MODE
                If LastIndex = 0 Then Exit Sub
                If BarValues.Value > LastIndex - 1 Then
                    BarValues.Value = LastIndex - 1
                End If
                ' GraphValues holds the raw, unclamped reading, so the label shows the real value
                ' even when the curve was clamped. Because the status is STOP, SetValue only
                ' updates the label here.
                SetValue(Convert.ToSingle(GraphValues(BarValues.Value)))
                RaiseEvent TrackBarTimeScroll()
        End Select
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Feeds one reading. The label always shows it. In FWD_MODE the reading is also stored, with its
    ''' point: x steps PixelToShift per reading, y runs from the track bar (MinimumValue) up to the
    ''' horizontal line (MaximumValue), clamped to that range. The bar follows the new point and the
    ''' curve is redrawn; at the right edge the curve starts again from the left. In STOP_MODE only
    ''' the label changes, as when the bar browses the history.
    ''' </summary>
    Public Sub SetValue(ByVal NewValue As Single)
        ValueLabel.Text = NewValue.ToString("N", nfi)
        ReloadValuePosition()
        If StatusButton <> enStatusButton.FWD_MODE Then Exit Sub
        ' The arrays have slots 0..Maximum, so once every slot is used writing restarts at slot 0.
        ' For example, width 200 and step 2 give Maximum 100, and the 102nd reading lands in slot
        ' 0. OnPaint then draws only the first LastIndex points, so the old tail disappears.
        If LastIndex > BarValues.Maximum Then LastIndex = 0
        ' In pixels the bottom of the plot is the bar's top and the top of the plot is just under
        ' the horizontal line. Smaller y is higher on screen.
        Dim Bottom As Integer = BarValues.Top
        Dim Top As Integer = HorizontalLineLocation.Y + HorizontalLine.Height
        Dim Clamped As Single = Math.Min(Math.Max(NewValue, MinValue), MaxValue)
        ' Share is the reading's fraction of the range. For example, with range 0–100, a reading
        ' of 25 gives 0.25; with Bottom 180 and Top 30, y = 180 - 0.25 × 150 = 142.5. If the range
        ' is empty, Share is 0 and points sit on the bottom.
        Dim Share As Single = If(MaxValue > MinValue, (Clamped - MinValue) / (MaxValue - MinValue), 0)
        GraphValues(LastIndex) = NewValue
        MyPoints(LastIndex) = New PointF(LastIndex * PixelToShiftVar, Bottom - Share * (Bottom - Top))
        BarValues.Value = LastIndex
        LastIndex += 1
        Invalidate()
    End Sub

    Public Sub StopButtonPerformClick()
        StopButton.PerformClick()
    End Sub

    ''' <summary>
    ''' Setting TrackBar.Value from code does not raise Scroll, so the handler is called directly to
    ''' run the same clamp, display and event. NewValue must lie within the bar's range, because
    ''' TrackBar.Value rejects values outside it.
    ''' </summary>
    Public Sub TrackValuesPerformScroll(ByVal NewValue As Integer)
        Dim sender As New Object
        Dim e As New System.EventArgs
        If BarValues.Value <> NewValue Then
            BarValues.Value = NewValue
        End If
        BarValues_Scroll(sender, e)
    End Sub

    ''' <summary>
    ''' Returns a slot index, not pixels; the slot's x is the index times PixelToShift.
    ''' </summary>
    Public Function ReadXPosition() As Integer
        Return BarValues.Value
    End Function

    ''' <summary>
    ''' A throwaway PictureBox supplies a Graphics used only to measure strings. The title's bottom
    ''' sits on the horizontal line, and exponents share the title's top. With a footer, the
    ''' footer's bottom sits on the line and the title is lifted by the footer's height less 8 px of
    ''' overlap. For example, line Y 40, title height 20 and footer height 12 give a title top of 16
    ''' and a footer top of 28.
    ''' </summary>
    Private Sub ReloadExpAndFootTitlePosition()
        Dim pBox As New PictureBox()
        Dim g As Graphics = pBox.CreateGraphics()
        Dim TitleSize As SizeF = g.MeasureString(TitleLabel.Text, TitleLabel.Font)
        Dim FootTitleSize As SizeF

        Select Case TitleHasExponentVar
            Case enTypeExpOrFoot.NONE
                ExpTitleLabel.Visible = False
                FootTitleLabel.Visible = False
                TitleLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - TitleSize.Height)
                TitleLabel.Left = VerticalLine.Left + 10

            Case enTypeExpOrFoot.EXPONENT
                ExpTitleLabel.Visible = True
                FootTitleLabel.Visible = False
                TitleLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - TitleSize.Height)
                ExpTitleLabel.Top = TitleLabel.Top
                TitleLabel.Left = VerticalLine.Left + 10
                ExpTitleLabel.Left = Convert.ToInt32(TitleLabel.Left + TitleSize.Width)

            Case enTypeExpOrFoot.FOOTER
                ExpTitleLabel.Visible = False
                FootTitleLabel.Visible = True

                ' An empty footer measures as zero so it takes no vertical room.
                If FootTitleLabel.Text.Length = 0 Then
                    FootTitleSize = New SizeF(0.0F, 0.0F)
                Else
                    FootTitleSize = g.MeasureString(FootTitleLabel.Text, FootTitleLabel.Font)
                End If

                TitleLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - TitleSize.Height - FootTitleSize.Height) + 8
                FootTitleLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - FootTitleSize.Height)
                TitleLabel.Left = VerticalLine.Left + 10
                FootTitleLabel.Left = Convert.ToInt32(TitleLabel.Left + TitleSize.Width)

            Case enTypeExpOrFoot.BOTH
                ExpTitleLabel.Visible = True
                FootTitleLabel.Visible = True

                If FootTitleLabel.Text.Length = 0 Then
                    FootTitleSize = New SizeF(0.0F, 0.0F)
                Else
                    FootTitleSize = g.MeasureString(FootTitleLabel.Text, FootTitleLabel.Font)
                End If

                TitleLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - TitleSize.Height - FootTitleSize.Height) + 8
                ExpTitleLabel.Top = TitleLabel.Top
                FootTitleLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - FootTitleSize.Height)
                TitleLabel.Left = VerticalLine.Left + 10
                ExpTitleLabel.Left = Convert.ToInt32(TitleLabel.Left + TitleSize.Width)
                FootTitleLabel.Left = Convert.ToInt32(TitleLabel.Left + TitleSize.Width)

        End Select

        g.Dispose()
        pBox.Dispose()

        ' The unit is placed after the title's measured end, so it must be re-placed whenever the
        ' title moves.
        ReloadMeasureUnitPosition()

    End Sub

    ''' <summary>
    ''' The unit starts 20 px after the rightmost visible part of the title; with BOTH, that is the
    ''' wider of the exponent and the footer ends. Its bottom sits 5 px above the title label's
    ''' bottom. It then hands off to the unit's own exponent and footer placement.
    ''' </summary>
    Private Sub ReloadMeasureUnitPosition()
        Dim pBox As New PictureBox
        Dim g As Graphics = pBox.CreateGraphics()
        Dim MeasureUnitLeft As Double

        Select Case TitleHasExponentVar
            Case enTypeExpOrFoot.NONE
                MeasureUnitLeft = TitleLabel.Left + g.MeasureString(TitleLabel.Text, TitleLabel.Font).Width
            Case enTypeExpOrFoot.BOTH
                MeasureUnitLeft = Math.Max(ExpTitleLabel.Left + g.MeasureString(ExpTitleLabel.Text, ExpTitleLabel.Font).Width, _
                                           FootTitleLabel.Left + g.MeasureString(FootTitleLabel.Text, FootTitleLabel.Font).Width)
            Case enTypeExpOrFoot.EXPONENT
                MeasureUnitLeft = ExpTitleLabel.Left + g.MeasureString(ExpTitleLabel.Text, ExpTitleLabel.Font).Width
            Case enTypeExpOrFoot.FOOTER
                MeasureUnitLeft = FootTitleLabel.Left + g.MeasureString(FootTitleLabel.Text, FootTitleLabel.Font).Width
        End Select

        MeasureUnitLabel.Left = Convert.ToInt32(MeasureUnitLeft + 20)
        MeasureUnitLabel.Top = TitleLabel.Top + TitleLabel.Height - MeasureUnitLabel.Height - 5
        g.Dispose()
        pBox.Dispose()

        ReloadExpAndFootMeasureUnitPosition()

    End Sub

    ''' <summary>
    ''' This mirrors the title logic with a 3 px gap after the unit text. NONE only hides the extra
    ''' labels and leaves their positions alone.
    ''' </summary>
    Private Sub ReloadExpAndFootMeasureUnitPosition()
        Dim pBox As New PictureBox
        Dim g As Graphics = pBox.CreateGraphics()
        Dim MeasureUnitSize As SizeF = g.MeasureString(MeasureUnitLabel.Text, MeasureUnitLabel.Font)

        Select Case MeasureUnitHasExponentVar

            Case enTypeExpOrFoot.NONE
                ExpMeasureUnitLabel.Visible = False
                FootMeasureUnitLabel.Visible = False

            Case enTypeExpOrFoot.EXPONENT
                ExpMeasureUnitLabel.Visible = True
                FootMeasureUnitLabel.Visible = False
                ExpMeasureUnitLabel.Top = MeasureUnitLabel.Top
                ExpMeasureUnitLabel.Left = Convert.ToInt32(MeasureUnitLabel.Left + MeasureUnitSize.Width) + 3

            Case enTypeExpOrFoot.FOOTER
                ExpMeasureUnitLabel.Visible = False
                FootMeasureUnitLabel.Visible = True
                FootMeasureUnitLabel.Left = Convert.ToInt32(MeasureUnitLabel.Left + MeasureUnitSize.Width) + 3
                Dim FootMUHeight As Single = g.MeasureString(FootMeasureUnitLabel.Text, FootMeasureUnitLabel.Font).Height
                ' This bottom-aligns the footer with the unit text. For example, a unit at top 20
                ' with height 16 and a footer 10 high puts the footer's top at 26.
                FootMeasureUnitLabel.Top = Convert.ToInt32(MeasureUnitLabel.Top + MeasureUnitSize.Height - FootMUHeight)

            Case enTypeExpOrFoot.BOTH
                ExpMeasureUnitLabel.Visible = True
                ExpMeasureUnitLabel.Top = MeasureUnitLabel.Top
                ExpMeasureUnitLabel.Left = Convert.ToInt32(MeasureUnitLabel.Left + MeasureUnitSize.Width) + 3
                FootMeasureUnitLabel.Visible = True
                FootMeasureUnitLabel.Left = Convert.ToInt32(MeasureUnitLabel.Left + MeasureUnitSize.Width) + 3
                Dim FootMUHeight As Single = g.MeasureString(FootMeasureUnitLabel.Text, FootMeasureUnitLabel.Font).Height
                FootMeasureUnitLabel.Top = Convert.ToInt32(MeasureUnitLabel.Top + MeasureUnitSize.Height - FootMUHeight)

        End Select

        g.Dispose()
        pBox.Dispose()

    End Sub

    ''' <summary>
    ''' Right-aligns the value 10 px from the control's right edge, with its bottom 3 px above the
    ''' horizontal line.
    ''' </summary>
    Private Sub ReloadValuePosition()
        Dim pBox As New PictureBox
        Dim g As Graphics = pBox.CreateGraphics()
        Dim ValueSize As SizeF = g.MeasureString(ValueLabel.Text, ValueLabel.Font)
        ValueLabel.Left = Convert.ToInt32(Me.Width - 10 - ValueSize.Width)
        ValueLabel.Top = Convert.ToInt32(HorizontalLineLocation.Y - ValueSize.Height - 3)
        g.Dispose()
        pBox.Dispose()
    End Sub

    ''' <summary>
    ''' The min and max labels sit just inside the same pixel band that SetValue maps readings into:
    ''' the max below the horizontal line and the min above the track bar.
    ''' </summary>
    Private Sub ReloadMinimumAndMaximumPosition()
        MaximumLabel.Top = HorizontalLineLocation.Y + HorizontalLine.Height + 5
        MinimumLabel.Top = BarValues.Top - MinimumLabel.Height - 5
    End Sub

    ''' <summary>
    ''' Any resize discards the history: the bar range is recomputed, both arrays are reallocated
    ''' empty and the index returns to 0. A step of 0 falls back to 2 here.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        If PixelToShift = 0 Then
            BarValues.Maximum = Me.Width \ 2
        Else
            BarValues.Maximum = Me.Width \ PixelToShift
        End If
        ReloadMinimumAndMaximumPosition()
        ReDim GraphValues(BarValues.Maximum)
        ReDim MyPoints(BarValues.Maximum)
        StartIndex = 0
        LastIndex = 0
    End Sub

    ''' <summary>
    ''' The first LastIndex points are copied into an exact-length array, because DrawCurve draws
    ''' every element and unfilled slots would add points at (0,0). At least two points are needed
    ''' for a curve.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim G As Graphics = e.Graphics
        G.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        G.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        Dim p As Pen = New Pen(ValueLabel.ForeColor, 2)

        If Not MyPoints Is Nothing Then
            If LastIndex > 1 Then
                Dim pts(LastIndex - 1) As PointF
                For i As Integer = 0 To LastIndex - 1
                    pts(i) = MyPoints(i)
                Next
                G.DrawCurve(p, pts)

                ' Show the point where the Trackbar is
                If StatusButton = enStatusButton.STOP_MODE Then
                    ' The marker uses the bar's slot, which the scroll handler keeps within the
                    ' filled slots while in STOP_MODE.
                    Dim CurrentPosition As PointF = MyPoints(BarValues.Value)
                    G.DrawPie(Pens.GreenYellow, CurrentPosition.X - 3, CurrentPosition.Y - 3, 6, 6, 0, 360)
                    G.FillPie(Brushes.Yellow, CurrentPosition.X - 3, CurrentPosition.Y - 3, 6, 6, 0, 360)
                End If

            End If
        End If

        p.Dispose()

    End Sub

#End Region

End Class
End Namespace
