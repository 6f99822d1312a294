Imports ACAsaHost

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
        Assert.Empty(Directory.GetFiles(fx.Work, "*_AsanetResult.xml"))
    End Sub

    <Fact>
    Public Sub A1_MissingServiceFileWarnsAndCloses()
        Dim empty As String = Path.Combine(Path.GetTempPath(), "acasahost-empty-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(empty)
        File.WriteAllText(Path.Combine(empty, "OK_Services.xml"), "<AwnServices><DmsFolder>DMS</DmsFolder></AwnServices>")
        Dim form As frmMain = Nothing
        Try
            Environment.CurrentDirectory = empty
            Post(Sub()
                     form = New frmMain
                     form.Show()
                 End Sub)
            Dim warning As Form = Nothing
            Assert.True(WaitFor(Function()
                                    warning = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "RENTADEXAsaHost")
                                    Return warning IsNot Nothing
                                End Function))
            Run(Sub() warning.Close())
            Assert.True(WaitFor(Function() form IsNot Nothing AndAlso (form.IsDisposed OrElse Not form.Visible)))
        Finally
            Environment.CurrentDirectory = fx.Work
        End Try
    End Sub

    <Fact>
    Public Sub A2_OrdersAreListedAndFollowTheDmsFolder()
        Dim lines As String() = fx.Lines()
        Assert.Contains(lines, Function(l) l.StartsWith("M-AB 123;Volkswagen;Golf;") AndAlso l.Contains(";4711;1;"))
        Assert.All(lines, Sub(l) Assert.Equal(19, l.Split(";"c).Length - 1))
        Assert.Contains(lines, Function(l) l.StartsWith("B-CD 456;Opel;Astra;;;;120300;;4712;2;Start;;;Schulz;;Berlin;;;16/12/2026;"))
        Dim rows As Integer = Run(Function() CType(fx.Host.DataGrid1.DataSource, DataTable).Rows.Count)
        Assert.Equal(lines.Length, rows)

        Dim added As String = Path.Combine(fx.Dms, "4799_3.xml")
        File.WriteAllText(added, File.ReadAllText(Path.Combine(fx.Dms, "4711_1.xml")).Replace("4711", "4799").Replace("<Pos>1<", "<Pos>3<"))
        Assert.True(WaitFor(Function() fx.Lines().Any(Function(l) l.Contains(";4799;3;New;"))))
        File.Delete(added)
        Assert.True(WaitFor(Function() Not fx.Lines().Any(Function(l) l.Contains(";4799;"))))
    End Sub

    <Fact>
    Public Sub A8_AbortAsksAndAbortsOnlyAStartedOrder()
        Dim index As Integer = Run(Function() fx.Host.AwnOrderClient1.OrderList.FindIndex(Function(s) s.Reference.Order = "4711"))
        Run(Sub() fx.Host.DataGrid1.CurrentRowIndex = index)
        Run(Sub() fx.Host.Button1.PerformClick())
        Assert.Empty(Application.OpenForms.OfType(Of msgBoxAbort)())
        Assert.Equal("", fx.Answer("4712_2"))

        index = Run(Function() fx.Host.AwnOrderClient1.OrderList.FindIndex(Function(s) s.Reference.Order = "4712"))
        Run(Sub() fx.Host.DataGrid1.CurrentRowIndex = index)
        Post(Sub() fx.Host.Button1.PerformClick())
        Press(OpenForm(Of msgBoxAbort)(), "F1")
        Assert.True(WaitFor(Function() fx.Answer("4712_2").Contains("<OrderState>Aborted</OrderState>")))
        Assert.Contains("<Result>Abort</Result>", fx.Answer("4712_2"))
    End Sub

    <Fact>
    Public Sub A9_MinimizeHidesToTheTrayAndDoubleClickShows()
        Run(Sub() fx.Host.Activate())
        Press(fx.Host, "Button2")
        Assert.True(WaitFor(Function() Not fx.Host.Visible))
        Dim handler = GetType(frmMain).GetMethod("NotifyIcon1_MouseDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Run(Sub() handler.Invoke(fx.Host, New Object() {fx.Host.NotifyIcon, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)}))
        Assert.True(WaitFor(Function() fx.Host.Visible AndAlso fx.Host.WindowState = FormWindowState.Normal))
    End Sub

    <Fact>
    Public Sub A10_CloseAsksAndNoKeepsRunning()
        Post(Sub() fx.Host.btnESC.PerformClick())
        Press(OpenForm(Of msgBox)(), "Esc")
        Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of msgBox).Any(Function(f) f.Visible)))
        Assert.False(gblnCloseAll)
        Assert.True(Run(Function() fx.Host.Visible))
        Run(Sub() fx.Host.blnClosing = False)
    End Sub

    <Fact>
    Public Sub A10_CloseWithYesEndsTheProcess()
        Dim exe As String = GetType(ACAsaHostStartTests).Assembly.Location
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ close-yes """ & NewWorkFolder() & """") With {.UseShellExecute = False})
        Assert.True(p.WaitForExit(60000))
        Assert.Equal(0, p.ExitCode)
    End Sub
End Class
