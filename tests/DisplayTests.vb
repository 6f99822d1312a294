Imports System.Drawing
Imports JalbeTra.ValsaTra

''' <summary>
''' JalbeTra's value displays, recorder and buttons, each placed on a form, driven as a caller
''' would and painted and taken from the screen.
''' </summary>
Public Class DisplayTests
    Implements IClassFixture(Of DisplayTests.StageCloser)

    ''' <summary>Closes the form the displays were shown on, once the class is done.</summary>
    Public Class StageCloser
        Implements IDisposable
        ''' <summary>
        ''' xUnit creates one StageCloser per test class and disposes it after the class's tests
        ''' have run, so the shared form outlives single tests and is closed once.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If stage IsNot Nothing Then Run(Sub() stage.Close())
            stage = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Shared by the class's tests: created by the first Paint and cleared in StageCloser.Dispose.
    ''' </summary>
    Private Shared stage As FenleNix

    ''' <summary>
    ''' Shows the control alone on one form that stays open (a control keeps its parent between
    ''' paints) and takes what the screen shows of it.
    ''' </summary>
    Private Shared Function Paint(c As Control) As Bitmap
        ' The stage is rebuilt only when c is not already on it, so repeated paints of one control
        ' keep its place and state. Another control empties the stage first, and the form is sized
        ' with a 10-pixel margin all round.
        Return Run(Function()
                       If stage Is Nothing Then
                           stage = New FenleNix With {.TopMost = True, .StartPosition = FormStartPosition.Manual, .Location = New Point(50, 50)}
                           stage.Show()
                       End If
                       If c.Parent IsNot stage Then
                           stage.Controls.Clear()
                           stage.ClientSize = New Size(c.Width + 20, c.Height + 20)
                           stage.Controls.Add(c)
                           c.Location = New Point(10, 10)
                       End If
                       ' Activate, Refresh and Settle bring the form forward and let the paint
                       ' reach the screen before the pixels are copied.
                       stage.Activate()
                       c.Refresh()
                       Settle()
                       Dim bmp As Bitmap = Capture(c)
                       ' When SHOTS is set, the bitmap is also saved there under the control's
                       ' type name, so a later paint of the same type overwrites the file.
                       If Environment.GetEnvironmentVariable("SHOTS") IsNot Nothing Then bmp.Save(Path.Combine(Environment.GetEnvironmentVariable("SHOTS"), c.GetType().Name & ".png"))
                       Return bmp
                   End Function)
    End Function

    ''' <summary>
    ''' The bitmap is copied from the screen, not from the control, so anything covering the
    ''' control's area is captured too. The forms used here are set TopMost.
    ''' </summary>
    Friend Shared Function Capture(c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' Pumps the message queue ten times with 30 ms pauses, about 300 ms in all, so pending paints
    ''' and focus changes get handled.
    ''' </summary>
    Friend Shared Sub Settle()
        For i = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(30)
        Next
    End Sub

    ''' <summary>How many pixels of the bitmap are close to the colour.</summary>
    Friend Shared Function Count(bmp As Bitmap, color As Color) As Integer
        Dim n As Integer
        For x = 0 To bmp.Width - 1
            For y = 0 To bmp.Height - 1
                Dim p As Color = bmp.GetPixel(x, y)
                ' A pixel counts when its three channel differences sum to under 40 and its alpha
                ' is over 200. For example, (240, 250, 255) counts as White: 15 + 5 + 0 = 20.
                If Math.Abs(CInt(p.R) - color.R) + Math.Abs(CInt(p.G) - color.G) + Math.Abs(CInt(p.B) - color.B) < 40 AndAlso p.A > 200 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub L3_DisplayValueShowsTitleValueAndUnit()
        Dim d As TTDisplayValue = Run(Function() New TTDisplayValue With {.Title = "Pressure", .Value = "12.5", .MeasureUnit = "bar", .MeasureUnitHasExponent = True})
        Run(Sub() d.ExpMeasureUnit = "2")
        Dim bmp As Bitmap = Paint(d)
        Assert.True(Count(bmp, Color.White) > 200)
        Assert.True(Count(bmp, Color.DimGray) > 1000)
        ' Set after the size, the unit and its exponent draw as a new layout of that size draws them.
        Run(Sub()
                ' Shrinking and then restoring the width forces a fresh layout at the same size,
                ' and the white count must match the earlier paint.
                d.Width -= 1
                d.Width += 1
            End Sub)
        Assert.Equal(Count(bmp, Color.White), Count(Paint(d), Color.White))
        ' A larger unit or exponent font set afterwards widens the unit box at once.
        Dim widths As Integer() = Run(Function()
                                          ' recUnit is read through Member. Its width grows once
                                          ' with the larger unit font and again with the larger
                                          ' exponent font, with no paint in between.
                                          Dim before As Integer = Member(Of Rectangle)(d, "recUnit").Width
                                          d.MeasureUnitFont = New Font("Arial", 28, FontStyle.Bold)
                                          Dim unit As Integer = Member(Of Rectangle)(d, "recUnit").Width
                                          d.ExpMeasureUnitFont = New Font("Arial", 24, FontStyle.Bold)
                                          Return {before, unit, Member(Of Rectangle)(d, "recUnit").Width}
                                      End Function)
        Assert.True(widths(1) > widths(0) AndAlso widths(2) > widths(1))
    End Sub

    <Fact>
    Public Sub L3_HorizontalDisplayShowsTitleValueAndUnit()
        Dim h As TTHorizontalDisplay = Run(Function() New TTHorizontalDisplay With {.Title = "Speed", .Value = "50", .MeasureUnit = "km/h", .ValueForeColor = Color.Lime})
        ' Lime is the value's fore colour, so over 100 lime pixels show that the value was drawn.
        Assert.True(Count(Paint(h), Color.Lime) > 100)
        ' Focus on the display passes on to the input with the next tab index.
        Assert.True(Run(Function()
                            ' Text boxes with tab indexes 0 and 2 sit on either side of the
                            ' display's index 1. Focusing the display must leave the box with
                            ' index 2 active.
                            Dim after As New TextBox With {.TabIndex = 2}
                            stage.Controls.AddRange({New TextBox With {.TabIndex = 0}, after})
                            h.TabIndex = 1
                            h.Focus()
                            Settle()
                            Return stage.ActiveControl Is after
                        End Function))
    End Sub

    ''' <summary>
    ''' A property is looked up first and then a field, public or not. If neither exists, GetField
    ''' returns Nothing and the call throws a NullReferenceException.
    ''' </summary>
    Private Shared Function Member(Of T)(owner As Object, name As String) As T
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Dim p = owner.GetType().GetProperty(name, flags)
        Return CType(If(p IsNot Nothing, p.GetValue(owner, Nothing), owner.GetType().GetField(name, flags).GetValue(owner)), T)
    End Function

    <Fact>
    Public Sub L3_HistogramBarStandsAtTheValueInTheAxisBox()
        Dim h As TTHistogramDisplay = Run(Function() New TTHistogramDisplay With {.MinimumScale = 0, .MaximumScale = 200, .AxisSize = New Size(150, 60), .UseLimit = True, .ValueLimit = 150})
        Run(Sub() h.Value = "50")
        Paint(h)
        Dim bar As Label = Member(Of Label)(h, "Histogram")
        Dim origin As Point = Member(Of Point)(h, "PtOrigin")
        Dim top As Point = Member(Of Point)(h, "PtTop")
        Assert.Equal(60, origin.Y - top.Y)
        Assert.Equal(15, bar.Height)
        Assert.Equal(origin.Y - 1, bar.Bottom)
        ' The bar lies strictly between the origin and the right end of the axis.
        Assert.True(bar.Left > origin.X AndAlso bar.Right < Member(Of Point)(h, "PtRight").X)
        Assert.Equal(origin.Y - 45, Member(Of Label)(h, "LineOfLimit").Top)
    End Sub

    <Fact>
    Public Sub L3_RpmColoursTheValueByLimitsAndManualEntry()
        ' LESS_OR_MAJOR with limits 100 and 1000 marks values below the lower limit or above the
        ' upper one. 900 draws no red, while 1200 and 50 both do.
        Dim rpm As TTRpm = Run(Function() New TTRpm With {.Minimum = 0, .Maximum = 5000, .HasLimits = True, .LowerLimit = 100, .UpperLimit = 1000, .LimitType = JalbeTra.enLimitType.LESS_OR_MAJOR, .Value = "900"})
        Assert.Equal(0, Count(Paint(rpm), Color.Red))
        Run(Sub() rpm.Value = "1200")
        Assert.True(Count(Paint(rpm), Color.Red) > 100)
        Run(Sub() rpm.Value = "50")
        Assert.True(Count(Paint(rpm), Color.Red) > 100)
        Run(Sub() rpm.CharDecimalSeparator = ","c)
        Run(Sub() rpm.Value = "12.5")
        Run(Sub() rpm.CharDecimalSeparator = "."c)
        ' Where the culture writes a decimal comma, 999,5 is under the maximum: the value itself is
        ' drawn, not the text for past the maximum.
        Run(Sub()
                ' The culture change happens inside one call and is undone in Finally, together
                ' with ValueToShowAfterMaximum, so later steps see the old culture and an empty
                ' text.
                Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                Try
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
                    rpm.Value = "999,5"
                    Dim drawn As Integer = Count(Paint(rpm), Color.White)
                    ' With 999,5 under the maximum of 5000, setting the text for past the maximum
                    ' must not change the white count.
                    rpm.ValueToShowAfterMaximum = "MAX"
                    Assert.Equal(drawn, Count(Paint(rpm), Color.White))
                Finally
                    Threading.Thread.CurrentThread.CurrentCulture = culture
                    rpm.ValueToShowAfterMaximum = ""
                End Try
            End Sub)

        Run(Sub()
                ' CanBeManual plus a click opens a TextBox in the control. The private key handler
                ' is then invoked with Enter (code 13) to commit "700", after which the value is
                ' flagged manual and drawn in yellow.
                rpm.CanBeManual = True
                rpm.PerformClick()
                Dim box As TextBox = rpm.Controls.OfType(Of TextBox).Single()
                ' The box lies in the control, from its middle across.
                Assert.InRange(box.Left, rpm.Width \ 2 - 1, rpm.Width \ 2 + 1)
                Assert.InRange(box.Top, rpm.Height \ 4 - 1, rpm.Height \ 4 + 1)
                box.Text = "700"
                rpm.GetType().GetMethod("inputValue_EditKeyPressed", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(rpm, {box, New KeyPressEventArgs(ChrW(13))})
            End Sub)
        Assert.True(rpm.IsValueManual)
        Assert.Equal("700", rpm.Value)
        Assert.True(Count(Paint(rpm), Color.Yellow) > 100)
    End Sub

    <Fact>
    Public Sub L3_TemperatureColoursTheThermometerByTheLimit()
        ' LESS with limit 80 draws values under 80 in lime green. The value 90 draws red with no
        ' green left.
        Dim t As TTTemperature = Run(Function() New TTTemperature With {.HasLimit = True, .Limit = 80, .LimitType = JalbeTra.enOneLimitType.LESS, .Value = "50"})
        Dim ok As Bitmap = Paint(t)
        Assert.True(Count(ok, Color.LimeGreen) > 50)
        Run(Sub() t.Value = "90")
        Dim nok As Bitmap = Paint(t)
        Assert.Equal(0, Count(nok, Color.LimeGreen))
        Assert.True(Count(nok, Color.Red) > 50)
        Run(Sub() t.CharDecimalSeparator = ","c)
        ' A number written with another separator is refused: the reading and its state stay.
        Run(Sub() t.Value = "95.5")
        Assert.Equal("90", t.Value)
        Assert.True(Count(Paint(t), Color.Red) > 50)
        ' With the comma separator in place, "70,5" is accepted and, being under 80, turns the
        ' thermometer green again.
        Run(Sub() t.Value = "70,5")
        Assert.True(Count(Paint(t), Color.LimeGreen) > 50)
        Run(Sub()
                t.CanBeManual = True
                t.PerformClick()
                Dim box As TextBox = t.Controls.OfType(Of TextBox).Single()
                ' The thermometer's entry box sits at Width / 2.2 across rather than at half the
                ' width, and a quarter of the way down.
                Assert.InRange(box.Left, CInt(t.Width / 2.2) - 1, CInt(t.Width / 2.2) + 1)
                Assert.InRange(box.Top, t.Height \ 4 - 1, t.Height \ 4 + 1)
                box.Dispose()
            End Sub)
    End Sub

    <Fact>
    Public Sub L3_TachoMeterArcFillsWithTheValue()
        Dim tacho As TTTachoMeterDisplay = Run(Function() New TTTachoMeterDisplay With {.Value = "2"})
        ' The red count at 2 is the baseline. At 8 the arc must show more than twice as much red.
        Dim low As Integer = Count(Paint(tacho), Color.Red)
        Run(Sub() tacho.Value = "8")
        Assert.True(Count(Paint(tacho), Color.Red) > low * 2)
        ' Past 80 % the ring goes on over the top: 95 % draws more of it than 85 %.
        Run(Sub()
                ' With a maximum of 20, the value 17 is 85 % and 19 is 95 %.
                tacho.MaximumValue = "20"
                tacho.Value = "17"
            End Sub)
        Dim at85 As Integer = Count(Paint(tacho), Color.Red)
        Run(Sub() tacho.Value = "19")
        Assert.True(Count(Paint(tacho), Color.Red) > at85)
        ' The ring starts at the minimum, and a value with decimals is drawn too.
        Run(Sub()
                ' With minimum 50 and maximum 100, the value 50 draws no arc and 75.5 (51 %) draws
                ' some.
                tacho.MaximumValue = "100"
                tacho.MinimumValue = "50"
                tacho.Value = "50"
            End Sub)
        Assert.Equal(0, Count(Paint(tacho), Color.Red))
        Run(Sub() tacho.Value = "75.5")
        Assert.True(Count(Paint(tacho), Color.Red) > 0)
    End Sub

    <Fact>
    Public Sub L3_CommunicationBlinksWhileOn()
        ' A 50 ms blink interval lets both phases be seen within WaitFor's limit. Each On colour
        ' alternates with the default colour between the left and right panels.
        Dim c As TTDisplayCommunication = Run(Function() New TTDisplayCommunication With {.BackColorLeftCommunicationOn = Color.Lime, .BackColorRightCommunicationOn = Color.Yellow, .DefaultColor = Color.Black, .BlinkingInterval = 50})
        Dim split As SplitContainer = Member(Of SplitContainer)(c, "CommunicationContainer")
        Run(Sub() c.CommunicationStatus = TTDisplayCommunication.enCommunicationStatus.COMMUNICATION_ON)
        Assert.True(WaitFor(Function() split.Panel1.BackColor = Color.Lime AndAlso split.Panel2.BackColor = Color.Black, 5))
        Assert.True(WaitFor(Function() split.Panel1.BackColor = Color.Black AndAlso split.Panel2.BackColor = Color.Yellow, 5))
        ' After COMMUNICATION_OFF the left panel holds one colour: two reads taken 300 ms apart,
        ' six blink intervals, must agree.
        Run(Sub() c.CommunicationStatus = TTDisplayCommunication.enCommunicationStatus.COMMUNICATION_OFF)
        Threading.Thread.Sleep(300)
        Dim a As Color = Run(Function() split.Panel1.BackColor)
        Threading.Thread.Sleep(300)
        Assert.Equal(a, Run(Function() split.Panel1.BackColor))
    End Sub

    <Fact>
    Public Sub L4_RecorderDrawsFreezesBrowsesAndResumes()
        Dim rec As EvbeTor = Run(Function() New EvbeTor With {.DirectoryImage = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "img"), .MaximumValue = "100", .MinimumValue = "0"})
        Dim label As Label = Member(Of Label)(rec, "ValueLabel")
        ' The count of the label's fore colour before any value is the baseline for the drawn
        ' trace.
        Dim empty As Integer = Count(Paint(rec), label.ForeColor)
        Run(Sub()
                ' Forty-one samples, for i from 0 to 40, follow a sine between 10 and 90, and the
                ' X position ends at 40.
                For i = 0 To 40
                    rec.SetValue(CSng(50 + 40 * Math.Sin(i / 5)))
                Next
            End Sub)
        Assert.True(Count(Paint(rec), label.ForeColor) > empty + 100)
        Assert.Equal(40, rec.ReadXPosition())

        ' The first stop click freezes the trace. A new value still shows in the label, and
        ' scrolling to 5 shows the sample taken at i = 5: 50 + 40 × sin(1) ≈ 83.7, shown as "84".
        Run(Sub() rec.StopButtonPerformClick())
        Run(Sub() rec.SetValue(3))
        Assert.Equal("3", Run(Function() label.Text))
        Run(Sub() rec.TrackValuesPerformScroll(5))
        Assert.Equal((50 + 40 * Math.Sin(1)).ToString("0"), Run(Function() label.Text))
        Assert.Equal(5, rec.ReadXPosition())

        ' A second click resumes the trace. The position goes back to 0 and stays there after the
        ' next value.
        Run(Sub() rec.StopButtonPerformClick())
        Assert.Equal(0, rec.ReadXPosition())
        Run(Sub() rec.SetValue(10))
        Assert.Equal(0, rec.ReadXPosition())
    End Sub

    <Fact>
    Public Sub L2_ButtonsShowKeyAndTextTakeFocusColourAndClick()
        Dim clicks As New List(Of String)
        ' Three kinds of button are tested, each shown on its own form next to a plain Button that
        ' takes the focus first.
        Dim buttons As Control() = Run(Function() New Control() {
            New JalbeTra.TTButton With {.Text = "Save", .Size = New Size(140, 80)},
            New TTButtonH With {.Text = "Print", .FunctionalKeyText = "F2"},
            New TTButtonV With {.Text = "Exit", .FunctionalKeyText = "Esc"}})
        For Each b In buttons
            Run(Sub() AddHandler b.Click, Sub() clicks.Add(b.Text))
            Run(Sub()
                    Dim form As New FenleNix With {.ClientSize = New Size(400, 200), .TopMost = True}
                    Dim other As New Button
                    form.Controls.Add(other)
                    form.Controls.Add(b)
                    b.Location = New Point(200, 20)
                    form.Show()
                    form.Activate()
                    other.Focus()
                    Settle()
                    ' Unfocused, each button shows its text in TTButtonForeColor. Taking the focus
                    ' adds over 100 LightCyan pixels.
                    Assert.True(Count(Capture(b), SyriZa.TTButtonForeColor) > 500)
                    Dim before As Integer = Count(Capture(b), Color.LightCyan)
                    b.Focus()
                    Settle()
                    Assert.True(Count(Capture(b), Color.LightCyan) > before + 100)
                    ' OnClick is called through reflection to raise Click, whose handler records
                    ' the button's text, so the three texts must come back in order.
                    b.GetType().GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(b, {EventArgs.Empty})
                    form.Close()
                End Sub)
        Next
        Assert.Equal({"Save", "Print", "Exit"}, clicks.ToArray())
    End Sub

    <Fact>
    Public Sub L1_BrandSwitchesTheBarGradient()
        Dim bar As TTFormBar = Run(Function() New TTFormBar With {.Size = New Size(400, 56), .Title = "Bench"})
        ' SetBrandingColor swaps the shared ColorBrand gradient, and the bar painted under two
        ' brands must differ at pixel (5, 50). The last call leaves a third brand selected for any
        ' later test.
        SyriZa.SetBrandingColor("RENTADEX")
        Assert.Same(SyriZa.TTBrandGreenGraduated, SyriZa.ColorBrand)
        Dim green As Bitmap = Paint(bar)
        SyriZa.SetBrandingColor("SELLATIX")
        Assert.Same(SyriZa.TTBrandCyanGraduated, SyriZa.ColorBrand)
        Dim cyan As Bitmap = Paint(bar)
        SyriZa.SetBrandingColor("QUATENOR")
        Assert.Same(SyriZa.TTBrandRedGraduated, SyriZa.ColorBrand)
        Assert.NotEqual(green.GetPixel(5, 50), cyan.GetPixel(5, 50))
    End Sub
End Class
