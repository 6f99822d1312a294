Imports ACAsaHost

''' <summary>
''' The "host" collection shares one HostFixture, so these tests run one after another against the
''' same open host window and work folder. A test that changes shared state, such as A10 with
''' blnClosing, must put it back before it ends.
''' </summary>
<Collection("host")>
Public Class ACAsaHostStartTests
    Private ReadOnly fx As HostFixture

    Public Sub New(fixture As HostFixture)
        fx = fixture
    End Sub

    <Fact>
    Public Sub A1_StartOpensTheWindowAndDeletesOldResults()
        Assert.Equal("ACAsaHost v1.4", Run(Function() fx.Host.Text))
        Assert.Equal("A/C Asanetwork", Run(Function() fx.Host.frmMainBar.Title))
        Assert.Equal(New Drawing.Size(1024, 768), Run(Function() fx.Host.ClientSize))
        Assert.True(Run(Function() fx.Host.Visible AndAlso fx.Host.listUDP.Columns.Count = 4 AndAlso fx.Host.Button1.Text = "Abort"))
        ' By the time the fixture has started the host, any result files left in the work folder
        ' by an earlier run must be gone.
        Assert.Empty(Directory.GetFiles(fx.Work, "*_AsanetResult.xml"))
    End Sub

    ''' <summary>
    ''' Runs the program in the folder through "Tests.exe start" (Program.vb), on a display with a tray
    ''' (tests/run starts one), and gives its exit code, or -1 if it did not end.
    ''' </summary>
    Private Shared Function StartProgram(folder As String, ByRef output As String) As Integer
        ' The test assembly itself is the program mono starts, with "start" and the folder as
        ' arguments. The run therefore happens in a separate process with its own message loop.
        Dim exe As String = GetType(ACAsaHostStartTests).Assembly.Location
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ start """ & folder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Standard output is read asynchronously before waiting, so a child that fills the pipe
        ' cannot stall WaitForExit. After the 60-second limit the child is killed and output is
        ' left unset.
        Dim read = p.StandardOutput.ReadToEndAsync()
        If Not p.WaitForExit(60000) Then
            p.Kill()
            Return -1
        End If
        output = read.Result
        Return p.ExitCode
    End Function

    <Fact>
    Public Sub A1_MissingServiceFileWarnsAndEnds()
        ' Apart from a service list that names a DMS folder, the folder is empty. The run must end
        ' by itself with code 0, print a warning, and never print a captions line.
        Dim empty As String = Path.Combine(Path.GetTempPath(), "acasahost-empty-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(empty)
        File.WriteAllText(Path.Combine(empty, "OK_Services.xml"), "<AwnServices><DmsFolder>DMS</DmsFolder></AwnServices>")
        Dim output As String = Nothing
        Assert.Equal(0, StartProgram(empty, output))
        Assert.Contains("warning", output)
        Assert.DoesNotContain("captions", output)
    End Sub

    <Fact>
    Public Sub A2_OrdersAreListedAndFollowTheDmsFolder()
        Dim lines As String() = fx.Lines()
        Assert.Contains(lines, Function(l) l.StartsWith("M-AB 123;Volkswagen;Golf;") AndAlso l.Contains(";4711;1;"))
        ' Every row has exactly 19 separators, which is 20 fields. This holds even when most
        ' fields are empty, as in the 4712 row below, whose state field is "Start".
        Assert.All(lines, Sub(l) Assert.Equal(19, l.Split(";"c).Length - 1))
        Assert.Contains(lines, Function(l) l.StartsWith("B-CD 456;Opel;Astra;;;;120300;;4712;2;Start;;;Schulz;;Berlin;;;16/12/2026;"))
        ' The grid's bound DataTable must hold one row for each listed line.
        Dim rows As Integer = Run(Function() CType(fx.Host.DataGrid1.DataSource, DataTable).Rows.Count)
        Assert.Equal(lines.Length, rows)

        ' A copy of order 4711 position 1 is saved as order 4799 position 3. Its row must appear
        ' with state New, and deleting the file must remove the row again. WaitFor polls because
        ' the host picks up folder changes on its own schedule.
        fx.PutOrder("4799_3.xml", File.ReadAllText(Path.Combine(fx.Dms, "4711_1.xml")).Replace("4711", "4799").Replace("<Pos>1<", "<Pos>3<"))
        Assert.True(WaitFor(Function() fx.Lines().Any(Function(l) l.Contains(";4799;3;New;"))))
        File.Delete(Path.Combine(fx.Dms, "4799_3.xml"))
        Assert.True(WaitFor(Function() Not fx.Lines().Any(Function(l) l.Contains(";4799;"))))
    End Sub

    <Fact>
    Public Sub A8_AbortAsksAndAbortsOnlyAStartedOrder()
        ' Order 4711 is selected first. Abort on it must open no confirmation box and must leave
        ' the answer for 4712_2 empty.
        Dim index As Integer = Run(Function() fx.Host.AwnOrderClient1.OrderList.FindIndex(Function(s) s.Reference.Order = "4711"))
        Run(Sub() fx.Host.DataGrid1.CurrentRowIndex = index)
        Run(Sub() fx.Host.Button1.PerformClick())
        Assert.Empty(Application.OpenForms.OfType(Of msgBoxAbort)())
        Assert.Equal("", fx.Answer("4712_2"))

        index = Run(Function() fx.Host.AwnOrderClient1.OrderList.FindIndex(Function(s) s.Reference.Order = "4712"))
        Run(Sub() fx.Host.DataGrid1.CurrentRowIndex = index)
        ' The click is posted rather than run because it opens msgBoxAbort, which waits for a key.
        ' F1 on that box confirms, after which the 4712_2 answer carries both state Aborted and
        ' result Abort.
        Post(Sub() fx.Host.Button1.PerformClick())
        Press(OpenForm(Of msgBoxAbort)(), "F1")
        Assert.True(WaitFor(Function() fx.Answer("4712_2").Contains("<OrderState>Aborted</OrderState>")))
        Assert.Contains("<Result>Abort</Result>", fx.Answer("4712_2"))
    End Sub

    <Fact>
    Public Sub A9_MinimizeHidesToTheTrayAndDoubleClickShows()
        Run(Sub() fx.Host.Activate())
        ' Minimized once it is the active window, as under a user's click: an activation still on its way would restore it.
        Assert.True(WaitFor(Function() Form.ActiveForm Is fx.Host))
        Press(fx.Host, "Button2")
        Assert.True(WaitFor(Function() Not fx.Host.Visible))
        ' The tray icon's double-click handler is private, so it is reached by reflection. It is
        ' invoked with the icon and a left-button, two-click event, as the icon itself would raise
        ' it.
        Dim handler = GetType(frmMain).GetMethod("NotifyIcon1_MouseDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Run(Sub() handler.Invoke(fx.Host, New Object() {fx.Host.NotifyIcon, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)}))
        Assert.True(WaitFor(Function() fx.Host.Visible AndAlso fx.Host.WindowState = FormWindowState.Normal))
    End Sub

    <Fact>
    Public Sub A10_CloseAsksAndNoKeepsRunning()
        Post(Sub() fx.Host.btnESC.PerformClick())
        Dim box As msgBox = OpenForm(Of msgBox)()
        ' part reads a non-public property of TTMsgWindow by name from the open box. This gives
        ' access to its inner controls, such as the question label Info1 and the Esc button.
        Dim part = Function(name As String) Run(Function() CType(GetType(JalbeTra.ValsaTra.TTMsgWindow).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box, Nothing), Control))
        Dim question As Control = part("Info1")
        Assert.Equal("Close ACAsaHost?", question.Text)
        ' This is measured while the box is still open. The label must be at least as tall as its
        ' text in its font, and must end above the Esc button.
        Dim whole As Boolean = Run(Function() question.Height >= question.CreateGraphics().MeasureString(question.Text, question.Font).Height AndAlso question.Bottom <= part("Esc").Top)
        Press(box, "Esc")
        Assert.True(whole)
        Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of msgBox).Any(Function(f) f.Visible)))
        ' Esc answers no, so the global close flag stays False and the host stays visible.
        ' blnClosing is reset so later tests in the collection can ask to close again.
        Assert.False(gblnCloseAll)
        Assert.True(Run(Function() fx.Host.Visible))
        Run(Sub() fx.Host.blnClosing = False)
    End Sub

    <Fact>
    Public Sub A1_A10_TheStartedProgramShowsItsCaptionsAndYesEndsIt()
        Dim output As String = Nothing
        Dim ended As Integer = StartProgram(NewWorkFolder(), output)
        ' The child prints exactly one line starting with "captions " followed by integers. Every
        ' one of those integers must be above 50, and the child must exit with code 0.
        Dim light As Integer() = output.Split({vbLf}, StringSplitOptions.None).Single(Function(l) l.StartsWith("captions ")).Split(" "c).Skip(1).Select(Function(n) CInt(n)).ToArray()
        Assert.True(light.All(Function(n) n > 50), output)
        Assert.Equal(0, ended)
    End Sub
End Class
