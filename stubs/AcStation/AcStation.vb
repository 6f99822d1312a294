' Stand-in for an A/C service station, written from ACAsaHost's modComunicationManager.
' It answers the host's UDP question "SPXACSTATION#UDP" on port 3002 with
' "SPXACSTATION#UDP#<model>#<serial>", sent from its own address to the asker's port 3003. It
' listens for the host on TCP port 4001 at that address, prints every message, saves the order
' list it is sent and answers "<type>#W#ASALIST#OK". Lines on standard input send messages:
'   list                      <type>#R#ASALIST
'   start <order>/<pos>       <type>#W#ASASERVICE#<order>/<pos>#START
'   stop <order>/<pos>        <type>#W#ASASERVICE#<order>/<pos>#STOP
'   state <order>/<pos> <s>   <type>#W#ASASERVICESTATE#<order>/<pos>#<s>
'   result <file> [<name>]    <type>#W#SE#I#1#1#<name>#<length>#<type>#W#SE#D#<bytes>
' Usage: AcStation <address> <model> <serial>, e.g. AcStation 127.0.0.2 AC788PRO 788001
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Station
    Public ReadOnly Address As IPAddress
    Public ReadOnly Model As String
    Public ReadOnly Serial As String
    Public ReadOnly StationType As String
    ''' <summary>Every message received from the host, in order.</summary>
    Public ReadOnly Received As New List(Of String)
    ''' <summary>The text of the last order list the host sent.</summary>
    Public OrderList As String
    ''' <summary>Where the order list is saved.</summary>
    Public Folder As String = ""
    Public Log As Action(Of String) = Sub(s) Console.WriteLine(s)

    Private udp As UdpClient
    Private listener As TcpListener
    Private hostClient As TcpClient
    Private host As NetworkStream

    Public Sub New(address As String, model As String, serial As String)
        Me.Address = IPAddress.Parse(address)
        Me.Model = model
        Me.Serial = serial
        StationType = If(model.StartsWith("AC1234"), "1234YF", "AC788")
    End Sub

    Public Sub Start()
        udp = New UdpClient
        udp.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        udp.Client.Bind(New IPEndPoint(IPAddress.Any, 3002))
        listener = New TcpListener(Address, 4001)
        listener.Start()
        Background(AddressOf AnswerQuestions)
        Background(AddressOf ServeHost)
    End Sub

    ''' <summary>Closes the station's sockets, so that the host sees it go away.</summary>
    Public Sub [Stop]()
        udp.Close()
        listener.Stop()
        If host IsNot Nothing Then host.Close()
    End Sub

    Private Shared Sub Background(work As ThreadStart)
        Dim t As New Thread(work) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub AnswerQuestions()
        Try
            While True
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim question As String = Encoding.ASCII.GetString(udp.Receive(from))
                If question = "SPXACSTATION#UDP" Then
                    Using reply As New UdpClient(New IPEndPoint(Address, 0))
                        Dim answer As Byte() = Encoding.ASCII.GetBytes(question & "#" & Model & "#" & Serial)
                        reply.Send(answer, answer.Length, New IPEndPoint(from.Address, 3003))
                    End Using
                End If
            End While
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    Private Sub ServeHost()
        Try
            While True
                hostClient = listener.AcceptTcpClient()
                host = hostClient.GetStream()
                Log("host connected from " & hostClient.Client.RemoteEndPoint.ToString)
                ReadHost(host)
            End While
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the host's messages and handles every one in what it read, in order: an order-list frame
    ''' once it is whole (saved and confirmed), any other message up to the next one, which starts
    ''' with the station's type.
    ''' </summary>
    Private Sub ReadHost(stream As NetworkStream)
        Dim pending As New List(Of Byte)
        Dim buffer(10239) As Byte
        Dim fileHead As String = StationType & "#W#ASALIST#I#"
        Dim dataHead As String = StationType & "#W#ASALIST#D#"
        Try
            While True
                Dim n As Integer = stream.Read(buffer, 0, buffer.Length)
                If n = 0 Then Exit While
                pending.AddRange(buffer.Take(n))
                While pending.Count > 0
                    Dim text As String = Encoding.ASCII.GetString(pending.ToArray())
                    If text.StartsWith(fileHead) Then
                        Dim fields() As String = text.Split("#"c)
                        Dim start As Integer = text.IndexOf(dataHead)
                        If start < 0 OrElse fields.Length < 8 Then Exit While
                        start += dataHead.Length
                        Dim length As Integer = CInt(fields(7))
                        If pending.Count < start + length Then Exit While
                        ' Logged first: a caller that sees OrderList also finds the message.
                        Got(text.Substring(0, start) & "<" & length & " bytes>")
                        OrderList = Encoding.ASCII.GetString(pending.ToArray(), start, length)
                        File.WriteAllText(Path.Combine(Folder, fields(6).Split("\"c).Last()), OrderList)
                        pending.RemoveRange(0, start + length)
                        Send(StationType & "#W#ASALIST#OK")
                    Else
                        Dim ends As Integer = text.IndexOf(StationType & "#", 1)
                        If ends < 0 Then ends = text.Length
                        Got(text.Substring(0, ends))
                        pending.RemoveRange(0, ends)
                    End If
                End While
            End While
        Catch ex As IOException
        End Try
        Log("host gone")
    End Sub

    Private Sub Got(message As String)
        SyncLock Received
            Received.Add(message)
        End SyncLock
        Log("< " & message)
    End Sub

    Public Sub Send(message As String)
        Send(Encoding.ASCII.GetBytes(message))
        Log("> " & message)
    End Sub

    Private Sub Send(data As Byte())
        Try
            host.Write(data, 0, data.Length)
            host.Flush()
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is NullReferenceException
            Log("no host connected")
        End Try
    End Sub

    ''' <summary>Sends a file framed as the host's SendFilesTCP frames one.</summary>
    Public Sub SendResult(file As String, name As String)
        Dim content As Byte() = IO.File.ReadAllBytes(file)
        Dim head As String = StationType & "#W#SE#I#1#1#" & name & "#" & content.Length & "#" & StationType & "#W#SE#D#"
        Send(Encoding.ASCII.GetBytes(head).Concat(content).ToArray())
        Log("> " & head & "<" & content.Length & " bytes>")
    End Sub

    ''' <summary>Carries out one line of the console commands listed at the top of this file.</summary>
    Public Sub Command(line As String)
        Dim w() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If w.Length = 0 Then Exit Sub
        Select Case w(0)
            Case "list" : Send(StationType & "#R#ASALIST")
            Case "start" : Send(StationType & "#W#ASASERVICE#" & w(1) & "#START")
            Case "stop" : Send(StationType & "#W#ASASERVICE#" & w(1) & "#STOP")
            Case "state" : Send(StationType & "#W#ASASERVICESTATE#" & w(1) & "#" & w(2))
            Case "result"
                If File.Exists(w(1)) Then SendResult(w(1), If(w.Length > 2, w(2), Path.GetFileName(w(1)))) Else Log("no file " & w(1))
            Case Else : Log("commands: list, start o/p, stop o/p, state o/p s, result file [name]")
        End Select
    End Sub
End Class

Public Module Program
    Public Sub Main(args As String())
        If args.Length < 3 Then
            Console.WriteLine("usage: AcStation <address> <model> <serial>")
            Exit Sub
        End If
        Dim station As New Station(args(0), args(1), args(2))
        station.Start()
        Console.WriteLine("station " & station.Serial & " (" & station.StationType & ") at " & args(0))
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            station.Command(line)
            line = Console.ReadLine()
        End While
        ' At the end of standard input it keeps serving until it is stopped.
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
