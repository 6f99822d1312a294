Imports ACAsaHost
Imports AcStation

''' <summary>Two stations on this machine's loopback, played in-process by the station stand-in.</summary>
Public Class StationsFixture
    Implements IDisposable

    Public ReadOnly Ac788 As New Station("127.0.0.2", "AC788PRO", "788001")
    Public ReadOnly Ac1234 As New Station("127.0.0.3", "AC1234YF", "123002")

    Public Sub New()
        For Each s In {Ac788, Ac1234}
            s.Log = Sub(m) Return
            s.Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "station-" & Guid.NewGuid().ToString("N"))).FullName
            s.Start()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ac788.Stop()
        Ac1234.Stop()
    End Sub
End Class

<Collection("host")>
Public Class StationTests
    Implements IClassFixture(Of StationsFixture)

    Private ReadOnly fx As HostFixture
    Private ReadOnly st As StationsFixture

    Public Sub New(host As HostFixture, stations As StationsFixture)
        fx = host
        st = stations
        Assert.True(WaitFor(Function() Row("788001") Like "*|Ready..." AndAlso Row("123002") Like "*|Ready...", 30))
    End Sub

    Private Function Row(serial As String) As String
        Return Run(Function() fx.Host.listUDP.Items.Cast(Of ListViewItem).Where(Function(i) i.Text = serial).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).FirstOrDefault())
    End Function

    ''' <summary>Sends a station's command, or a result file, and waits for the host's answer.</summary>
    Private Function Answers(s As Station, send As Action, answer As String) As Boolean
        Dim mark As Integer = s.Received.Count
        send()
        Return Got(s, mark, answer)
    End Function

    ''' <summary>Waits until the station has taken each answer since the mark, as a message of its own.</summary>
    Private Function Got(s As Station, mark As Integer, ParamArray answer() As String) As Boolean
        Return WaitFor(Function()
                           SyncLock s.Received
                               Return answer.All(Function(a) s.Received.Skip(mark).Contains(a))
                           End SyncLock
                       End Function)
    End Function

    Private Sub AddOrder(order As String)
        fx.PutOrder(order & "_1.xml", "<AwnSend><Order>" & order & "</Order><Pos>1</Pos><LicensePlate>X-" & order & "</LicensePlate><AwnOrder><OrderState>New</OrderState></AwnOrder></AwnSend>")
        Assert.True(WaitFor(Function() fx.Lines().Any(Function(l) l.Contains(";" & order & ";1;"))))
    End Sub

    ''' <summary>The station asks for the order list and has it, with the order in the state given.</summary>
    Private Sub Listed(s As Station, order As String, state As String)
        ' The host takes what it reads at once as one message, so a command goes once the host has taken
        ' the confirmation of the last list it sent: before the request, of the list it pushes with the
        ' order, if the station has had one; after it, of the answer. The host clears the flag on its UI
        ' thread right after sending, and the flag is read there too, so a list that has come counts.
        Dim taken As Func(Of Boolean) = Function() Station_TCP.Any(Function(t) t IsNot Nothing AndAlso t.stazione.SerialNumber = s.Serial AndAlso t.AsanetFileReceived)
        Assert.True(WaitFor(Function() s.OrderList Is Nothing OrElse s.OrderList.Contains(";" & order & ";1;") AndAlso taken()))
        Dim mark As Integer = s.Received.Count
        s.Command("list")
        Assert.True(WaitFor(Function()
                                SyncLock s.Received
                                    Return s.Received.Skip(mark).Any(Function(m) m.StartsWith(s.StationType & "#W#ASALIST#I#")) AndAlso taken()
                                End SyncLock
                            End Function))
        Assert.Contains(";" & order & ";1;" & state & ";", s.OrderList)
    End Sub

    Private Sub Result(s As Station, name As String)
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        IO.File.WriteAllText(file, "<result/>")
        s.SendResult(file, name)
    End Sub

    <Fact>
    Public Sub A3_StationsAreFoundAndDroppedWhenGone()
        Assert.Equal("788001|AC788PRO|127.0.0.2|Ready...", Row("788001"))
        Assert.Equal("123002|AC1234YF|127.0.0.3|Ready...", Row("123002"))
        Dim gone As New Station("127.0.0.4", "AC788", "788009") With {.Log = Sub(m) Return}
        gone.Start()
        Assert.True(WaitFor(Function() Row("788009") IsNot Nothing, 30))
        gone.Stop()
        Assert.True(WaitFor(Function() Row("788009") Is Nothing, 30))
    End Sub

    <Fact>
    Public Sub A4_StationGetsTheOrderListAndItsChanges()
        st.Ac1234.Command("list")
        Assert.True(WaitFor(Function() st.Ac1234.OrderList IsNot Nothing AndAlso st.Ac1234.OrderList.Contains(";4711;1;")))
        Assert.Contains(st.Ac1234.Received, Function(m) m.StartsWith("1234YF#W#ASALIST#I#1#1#\NANDFlash\Ac\AsanetServices.txt#"))
        Assert.Equal(File.ReadAllText(Path.Combine(fx.Work, "AsanetServices.txt")), st.Ac1234.OrderList)
        AddOrder("5100")
        Assert.True(WaitFor(Function() st.Ac1234.OrderList.Contains(";5100;1;New;")))
    End Sub

    <Fact>
    Public Sub A5_A6_StartAndStopFromTheStationThatStarted()
        AddOrder("5001")
        Listed(st.Ac788, "5001", "New")
        Dim mark As Integer = st.Ac788.Received.Count
        ' Busy with the list that the start brings, the station reads nothing more until it has asked
        ' to stop, so the host's two answers reach it together: each must still be a message of its own.
        SyncLock st.Ac788.Received
            st.Ac788.Command("start 5001/1")
            Assert.True(WaitFor(Function() Row("788001").EndsWith("|Order:5001 Pos:1 in progress...")))
            Assert.Contains("<OrderState>Start</OrderState>", fx.Answer("5001_1"))
            Assert.Contains(OrderStarted, Function(o) o.Order = "5001" AndAlso o.Pos = 1 AndAlso o.SerialNumber = "788001")

            st.Ac1234.Command("stop 5001/1")
            Threading.Thread.Sleep(1000)
            Assert.Contains("<OrderState>Start</OrderState>", fx.Answer("5001_1"))
            st.Ac788.Command("stop 5001/1")
            Assert.True(WaitFor(Function() Row("788001").EndsWith("|Ready...")))
        End SyncLock
        Assert.True(Got(st.Ac788, mark, "AC788#W#ASASERVICE#OK#START", "AC788#W#ASASERVICE#OK#STOP#5001/1"))
        Assert.Contains("<OrderState>Aborted</OrderState>", fx.Answer("5001_1"))
        File.Delete(Path.Combine(fx.Dms, "Answers", "5001_1.xml"))
        st.Ac788.Command("stop 5001/1")
        Threading.Thread.Sleep(1000)
        Assert.Equal("", fx.Answer("5001_1"))
    End Sub

    <Fact>
    Public Sub A7_ResultFinishesTheOrderOfTheStationThatStarted()
        AddOrder("5002")
        Listed(st.Ac788, "5002", "New")
        ' A result whose name the host can't read counts as a failed attempt, and the station goes on.
        Result(st.Ac788, "5002.xml")
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(fx.Work, "5002.xml"))))
        Assert.True(Answers(st.Ac788, Sub() st.Ac788.Command("start 5002/1"), "AC788#W#ASASERVICE#OK#START"))
        Assert.True(Answers(st.Ac788, Sub() Result(st.Ac788, "5002_1_Y_AsanetResult.xml"), "AC788#W#SE#5002_1_Y_AsanetResult.xml#OK"))
        Assert.Contains("<OrderState>Finished</OrderState>", fx.Answer("5002_1"))
        Assert.Contains("<Result>OK</Result>", fx.Answer("5002_1"))
        Assert.True(WaitFor(Function() st.Ac788.OrderList.Contains(";5002;1;Finished;")))
        Assert.True(File.Exists(Path.Combine(fx.Dms, "Answers", "5002_1_Y_AsanetResult.xml")))
    End Sub

    <Fact>
    Public Sub A7_RefusedResultsFromAnotherStationOrOutsideTheFolder()
        AddOrder("5003")
        Assert.True(Answers(st.Ac788, Sub() st.Ac788.Command("start 5003/1"), "AC788#W#ASASERVICE#OK#START"))
        Dim ack As String = "1234YF#W#SE#5003_1_N_AsanetResult.xml#OK"
        Dim mark As Integer = st.Ac1234.Received.Count
        For attempt = 1 To 3
            Result(st.Ac1234, "5003_1_N_AsanetResult.xml")
            Threading.Thread.Sleep(800)
            Assert.DoesNotContain(ack, st.Ac1234.Received.Skip(mark))
            Assert.False(File.Exists(Path.Combine(fx.Work, "5003_1_N_AsanetResult.xml")))
        Next
        Assert.True(Answers(st.Ac1234, Sub() Result(st.Ac1234, "5003_1_N_AsanetResult.xml"), ack))
        Assert.Contains("<OrderState>Start</OrderState>", fx.Answer("5003_1"))

        Assert.True(Answers(st.Ac788, Sub() Result(st.Ac788, "5003_1_N_AsanetResult.xml"), "AC788#W#SE#5003_1_N_AsanetResult.xml#OK"))
        Assert.Contains("<Result>ModifyRefused</Result>", fx.Answer("5003_1"))

        Result(st.Ac788, "..\5003_1_Y_AsanetResult.xml")
        Threading.Thread.Sleep(1000)
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(fx.Work), "5003_1_Y_AsanetResult.xml")))
    End Sub
End Class
