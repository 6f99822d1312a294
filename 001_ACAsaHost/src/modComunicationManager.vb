Option Explicit On

Imports System.Text
Imports System.Net.Sockets
Imports System.Net
Imports TT
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem


Module modComunicationManager

#Region "DICHIARAZIONE STRUTTURE E VARIABILI"

    Public frm As frmMain

    ''' <summary>
    ''' The ports split the roles: an attached USB station is reached through the localhost port,
    ''' discovery broadcasts go out to the station UDP port, replies come back on the host client
    ''' port, and data exchange uses the station TCP port.
    ''' </summary>
    Const USB_ACTIVESYNC_PORT = 1026
    Const ASANET_AC_STATION_UDP_SERVER_PORT As Integer = 3002
    Const ASANET_SPXASAHOST_CLIENT_PORT As Integer = 3003
    Const ASANET_AC_STATION_TCP_SERVER_PORT = 4001
    ''' <summary>
    ''' Both question strings also start the replies. UDP_Receive keeps only datagrams that begin
    ''' with UDP_QUESTION, and DataManageTCP recognises the USB answer by the USB_QUESTION prefix.
    ''' </summary>
    Public Const UDP_QUESTION As String = "SPXACSTATION#UDP"
    Public Const USB_QUESTION As String = "SPXACSTATION#USB"
    Public Const LOCALHOST_IP As String = "127.0.0.1"

    ''' <summary>
    ''' The TYPE_ strings open every TCP frame in both directions. The MODEL_ strings are prefixes
    ''' matched against the model a station reports, and the constructor of AcStationTCP maps each
    ''' model prefix to its type.
    ''' </summary>
    Public Const TYPE_788 As String = "AC788"
    Public Const TYPE_1234 As String = "1234YF"
    Public Const MODEL_788 As String = "AC788"
    Public Const MODEL_1234 As String = "AC1234"
    Public Const ASANELISTFILE As String = "AsanetServices.txt"
    Public Const ASANELISTFILE_DEST As String = "\NANDFlash\Ac\AsanetServices.txt"

    Enum TYPE
        AC788
        AC1234
    End Enum

    ''' <summary>
    ''' These are the field positions of a UDP discovery reply split on '#'. For example,
    ''' "SPXACSTATION#UDP#AC788X#123" gives model at index 2 and serial number at index 3, which
    ''' UDP_Receive reads.
    ''' </summary>
    Private Enum UDP_PACK

        HEADER
        TYPE
        MODEL
        SN

    End Enum

    Enum COMMAND

        NONE = -1
        SN = 0
        SN_USB = 1
        DATETIME = 2
        SETUL = 3
        BACKUP = 4
        RESET = 5
        UPDATE = 6
        BACKUPINSTALL = 7
        INSTALL = 8
        RESTORE = 9
        COMUNICATION = 10
        APPRUNNING = 11
        KILLAPP = 12
        SENDESITO_OK = 13
        TESTACTIVATION = 14
        LAUNCHAPP = 15
        SENDASANETLIST = 16
        ASASERVICE_OK_START = 17
        ASASERVICE_OK_STOP = 18
        STATION_MODEL = 19
        ASALIST = 20

    End Enum

    Enum MODE
        READ
        WRITE
    End Enum

    Enum DATETYPE
        APPLICATION = 0
        PRODUCTION = 1
    End Enum

    Private Enum STS
        MENU
        SN
        DATETIME
        RESTORE
    End Enum

    Private Enum STS_RESEARCH_STATION

        IDLE
        CONNECTION_LOST
        USB_SEARCH
        USB_WAIT
        UDP_SEARCH
        UDP_WAIT
        UDP_RESET
        UDP_SEND_TCP_PORT
        TCP_START
        COM_ERROR

        last

    End Enum

    ''' <summary>
    ''' These are the field positions of a file-transfer frame split on '#'. The header is repeated
    ''' at indexes 8 to 11 and closed by "D", after which the raw file bytes follow; DataReadTCP
    ''' uses index 7 as the byte count.
    ''' </summary>
    Private Enum FILE_PACK
        STATION_MODEL 'AC788
        RW_MODE ' #R# or #W#
        COMMAND '1 solo comando null in caso di scaricamento firmware a retrocompatibilit
        INFO '# oppure I#
        FILE_COUNT '#0#
        FILE_TOT '#00#
        FILE_NAME 'setup.zip
        FILE_DIM '#00000#
        STATION_MODEL2 '# AC788
        RW_MODE2 '# oppure #R#
        COMMAND2 '#SE # solo comando null in caso di scaricamento firmware a retrocompatibilit
        END_HEADER '#D
    End Enum

    Dim intSts As STS = STS.MENU

    ''' <summary>
    ''' This holds the last command passed to SendCommandTCP by any station object.
    ''' </summary>
    Public gCmd As COMMAND
    Public gDateType As DATETYPE
    ''' <summary>
    ''' This is a one-shot timeout. The Tick handler sets timeoutConnectionElapsed and disables the
    ''' timer, and the search loop clears the flag after acting on it.
    ''' </summary>
    Friend WithEvents timeoutConnection As New System.Windows.Forms.Timer

    '---threads
    Public UDP_ThreadReceive As Threading.Thread

    ''' <summary>
    ''' This client is bound to the reply port when the module is first used. Stations answer the
    ''' broadcast here, and only the UDP_Receive thread reads from it.
    ''' </summary>
    Public cliRentadexAsaHostBroadCast As UdpClient = New UdpClient(ASANET_SPXASAHOST_CLIENT_PORT)

    ''' <summary>
    ''' Station_UDP is filled by the UDP receive thread. The search loop moves it into Station and
    ''' sets it to Nothing, so each search round starts a new list.
    ''' </summary>
    Public Station_UDP() As AcStationUDP
    Public Station() As AcStationUDP
    ''' <summary>
    ''' Station_TCP holds the open connections. A slot set to Nothing by TCP_ControlConnections is
    ''' reused by TCP_StartConnections before the array grows.
    ''' </summary>
    Public Station_TCP() As AcStationTCP
    Public Station_USB As AcStationTCP


    ''' <summary>
    ''' This is the upper index of Station_UDP, not a count. It is reset to 0 when the first reply
    ''' arrives into an empty list.
    ''' </summary>
    Public gcountACstations As Integer = 0

    Public timeoutConnectionElapsed As Boolean = False
    Public di As DirectoryInfo
    Public aryFi As FileInfo()
    Public fi As FileInfo

    Public Structure AcStationUDP
        Public IpAddress As String
        Public StationModel As String
        Public SerialNumber As String
        Public StationType As String
    End Structure

    ' Holds the state of the receive operation
    Public Class DataAsync
        Public netstream As NetworkStream

        Public Const BufferSize As Integer = 10240

        ''' <summary>
        ''' A VB array bound is the upper index, so this buffer holds BufferSize + 1 bytes.
        ''' </summary>
        Public buffer(BufferSize) As Byte
    End Class

    ''' <summary>
    ''' This type wraps one TCP link to a station. It sends command strings and file frames, and its
    ''' own thread reads replies and stores their results in the public flags below.
    ''' </summary>
    Public Class AcStationTCP
        Public blnSocketOK As Boolean = True
        Public stazione As AcStationUDP
        Public tcpClient As TcpClient
        Public netStream As NetworkStream

        Public Const BufferSize As Integer = 10240
        Public buffer(BufferSize) As Byte
        Public bufferFile() As Byte

        ''' <summary>
        ''' These fields are written by DataManageTCP on the receive thread and read by other code.
        ''' Only AsanetOrderStateChangeFlag and AsanetOrderInProcess are ever set back to False
        ''' here.
        ''' </summary>
        Public AsanetOrderStateChangeFlag As Boolean = False
        Public AsanetOrderInProcess As Boolean = False
        Public AsanetOrderNumber As String
        Public AsanetOrderPos As Integer
        Public AsanetOrderState As String
        Public AsanetFileReceived As Boolean = False
        Public AsanetFileRequest As Boolean = False
        Public AsanetXMLFileReceived As Boolean = False
        Public gstrFileNameResXml As String = Nothing
        Public gcountFileXMLErr As Integer = 0

        Dim ThreadReceiveTCP As Threading.Thread

        ''' <summary>
        ''' The type string is derived from the reported model. For example, "AC1234B" gives
        ''' "1234YF". Any other model, including the empty one used for USB, leaves StationType
        ''' unchanged. Connect blocks the caller. If it fails, blnSocketOK is False and no receive
        ''' thread starts, so TCP_ControlConnections later drops the object.
        ''' </summary>
        Public Sub New(ByVal instazione As AcStationUDP, ByVal port As Integer)

            Dim inValue As Byte()
            Dim outValue As Byte()

            stazione = instazione

            If stazione.StationModel.StartsWith(MODEL_788) Then
                stazione.StationType = TYPE_788
            ElseIf stazione.StationModel.StartsWith(MODEL_1234) Then
                stazione.StationType = TYPE_1234
            End If

            tcpClient = New TcpClient

            ' These twelve bytes are the input buffer for the Windows keep-alive control code,
            ' which expects three 32-bit little-endian fields. Keep-alive makes a silently dead
            ' link end the blocked Read.
            inValue = New Byte() {1, 0, 0, 0, &H30, &H75, 0, 0, 1, 0, 0, 0}
            outValue = New Byte(10) {}

            tcpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)
            tcpClient.Client.IOControl(IOControlCode.KeepAliveValues, inValue, outValue)

            Try
                tcpClient.Connect(stazione.IpAddress, port)
                netStream = tcpClient.GetStream()
                ThreadReceiveTCP = New Threading.Thread(AddressOf DataReadTCP)
                ThreadReceiveTCP.Start()
            Catch ex As Exception
                blnSocketOK = False
            End Try

        End Sub

        ''' <summary>
        ''' The text sent is the station type plus "#R#" or "#W#" and the command. For example, type
        ''' AC788 with SENDESITO_OK and param "res.xml" sends "AC788#W#SE#res.xml#OK". Any mode and
        ''' command pair not listed leaves datastr Nothing, so GetBytes throws, the empty catch
        ''' drops it, and nothing is sent.
        ''' </summary>
        Public Sub SendCommandTCP(ByVal cmd As Integer, ByVal intmode As MODE, Optional ByVal param As String = Nothing)

            Dim datastr As String = Nothing 'stringa da trasmettere
            Dim dataBuf As Byte() 'array di byte da trasmettere

            gCmd = cmd

            Select Case intmode

                Case MODE.READ

                    Select Case cmd

                        Case COMMAND.SN

                            datastr = stazione.StationType & "#R#SN"

                        Case COMMAND.SN_USB

                            datastr = USB_QUESTION

                    End Select

                Case MODE.WRITE

                    Select Case cmd

                        Case COMMAND.COMUNICATION

                            datastr = stazione.StationType & "#W#COMUNICATION"

                        Case COMMAND.SENDESITO_OK
                            datastr = stazione.StationType & "#W#SE#" & param & "#OK"

                        Case COMMAND.ASASERVICE_OK_START
                            datastr = stazione.StationType & "#W#ASASERVICE#OK#START"

                        Case COMMAND.ASASERVICE_OK_STOP
                            ' This echoes back the order number and position last stored by
                            ' DataManageTCP from an ASASERVICE or ASASERVICESTATE message.
                            datastr = stazione.StationType & "#W#ASASERVICE#OK#STOP#" & AsanetOrderNumber & "/" & AsanetOrderPos.ToString

                    End Select

            End Select

            Try
                dataBuf = Encoding.ASCII.GetBytes(datastr)

                netStream.Write(dataBuf, 0, dataBuf.Length)
                netStream.Flush()

            Catch ex As Exception
            End Try

        End Sub
       
        ''' <summary>
        ''' The whole file is read into memory and sent as a single write: a header, a second
        ''' marker, then the raw bytes. For example, a 512-byte file as part 1 of 1 is sent as
        ''' "AC788#W#ASALIST#I#1#1#&lt;destNf&gt;#512#AC788#W#ASALIST#D#" followed by the 512 bytes.
        ''' Only SENDASANETLIST sets infoStr; for other commands it stays Nothing, which
        ''' concatenates as an empty field. It returns False if any step throws.
        ''' </summary>
        Public Function SendFilesTCP(ByVal cmd As COMMAND, sourceNf As String, destNf As String, cnt As Integer, tot As Integer) As Boolean

            Dim fileHead As String = Nothing
            Dim infoStr As String = Nothing
            Dim fileDim As Integer

            Try

                Dim NomeFileStream As FileStream = File.Open(sourceNf, FileMode.Open)

                Select Case cmd

                    Case COMMAND.SENDASANETLIST

                        infoStr = "ASALIST"

                End Select

                fileHead = stazione.StationType & "#W#" & infoStr & "#I#" & cnt & "#" & tot & "#" & destNf & "#" & NomeFileStream.Length & "#"

                Dim binReader As New BinaryReader(NomeFileStream)

                ' Read the entire file into a byte array.
                Dim fileContent() As Byte = binReader.ReadBytes(CType(NomeFileStream.Length, Integer))

                ' Close the reader and the stream.
                binReader.Close()
                NomeFileStream.Close()

                Dim binHead As String = fileHead & stazione.StationType & "#W#" & infoStr & "#D#"

                Dim binFileHead() As Byte = Encoding.ASCII.GetBytes(binHead)

                ' This is an upper bound, not a length. A 40-byte header and a 512-byte file give
                ' 551, which is an array of 552 bytes.
                fileDim = CInt((fileContent.Length + binFileHead.Length) - 1)

                Dim BinFile(fileDim) As Byte

                ' Copy the first array and then the second into the third.
                binFileHead.CopyTo(BinFile, 0)
                ' The file bytes start right after the header. The string length equals the byte
                ' count because the header is ASCII.
                fileContent.CopyTo(BinFile, binHead.Length)

                netStream.Write(BinFile, 0, BinFile.Length)
                netStream.Flush()

                Return True

            Catch ex As Exception

                Return False

            End Try

        End Function

        ''' <summary>
        ''' This runs on the station's own thread until the socket fails. It accumulates text in msg
        ''' and raw bytes in bufferFile, and dispatches to DataManageTCP once no more data is
        ''' waiting and the content is either a complete file frame or ordinary text. Static locals
        ''' in an instance method are kept per object, so each station has its own partial message.
        ''' </summary>
        Private Sub DataReadTCP()

            Static msg As String = Nothing
            Static datapos As Integer = 0

            Dim intRead As Integer


            While True

                Try

                    intRead = netStream.Read(buffer, 0, buffer.Length)
                    ' A read of 0 bytes means the station closed the link.
                    If intRead = 0 Then Throw New IOException("Station closed the connection")

                    msg += Encoding.UTF8.GetString(buffer, 0, intRead)

                    ' This grows the byte buffer to hold everything received so far. For example,
                    ' datapos 100 and 50 new bytes give an upper bound of 149, and datapos becomes
                    ' 150. After a dispatch, datapos is 0, so the next read resizes the buffer
                    ' down to the new bytes alone.
                    ReDim Preserve bufferFile(intRead - 1 + datapos)

                    Array.Copy(buffer, 0, bufferFile, datapos, intRead)
                    datapos = bufferFile.Length

                    ' An empty socket queue is taken as the end of a burst. Parsing waits until
                    ' then, so a frame split across several reads is checked as a whole.
                    If netStream.DataAvailable Then

                    Else

                        Dim returncheck As Integer = 0

                        Dim returnstr() As String = msg.Split("#")

                        ' Only a reply with more than eight fields can be a file frame; field 7 is
                        ' the declared size. Shorter replies and replies with a different shape
                        ' are passed on as they are.
                        If returnstr.Length > 8 Then

                            If returnstr(0) = stazione.StationType And returnstr(1) = "W" And returnstr(3) = "I" Then

                                If IsNumeric(returnstr(7)) Then

                                    ' startpos is the offset just past the "#D#" marker that
                                    ' precedes the file bytes, counted in characters of msg.
                                    Dim startpos As Integer = msg.IndexOf(stazione.StationType & "#W#" & returnstr(2) & "#D#") _
                                                              + (stazione.StationType & "#W#" & returnstr(2) & "#D#").Length

                                    ' The frame is complete once the bytes received cover startpos
                                    ' plus the declared size. If not, returncheck 1 keeps msg and
                                    ' bufferFile and waits for more reads.
                                    If bufferFile.Length >= CInt(returnstr(7)) + startpos Then
                                        returncheck = 0
                                    Else
                                        returncheck = 1
                                    End If

                                Else
                                    returncheck = 2
                                End If

                            Else

                                returncheck = 0
                            End If

                        Else

                            returncheck = 0

                        End If

                        If returncheck = 0 Then

                            Dim str As String = msg

                            msg = ""
                            datapos = 0
                            DataManageTCP(str, bufferFile)

                        ElseIf returncheck = 1 Then

                            'attendo il completamento pacchetto

                        ElseIf returncheck = 2 Then

                            ' A non-numeric size field discards the partial frame. The text "ERR"
                            ' is passed on, and it matches none of the prefixes DataManageTCP
                            ' handles.
                            msg = "ERR"

                            Dim str As String = msg

                            msg = ""
                            datapos = 0
                            DataManageTCP(str, bufferFile)

                        End If


                    End If

                Catch ex As System.Net.Sockets.SocketException

                    ' All three failure types mark the link dead and end the thread.
                    ' TCP_ControlConnections then closes the object and removes it.
                    blnSocketOK = False
                    Exit While
                Catch ex As IOException

                    blnSocketOK = False
                    Exit While
                Catch ex As ObjectDisposedException
                    blnSocketOK = False
                    Exit While
                End Try

            End While

        End Sub

        ''' <summary>
        ''' This routes a finished message by its prefix. "&lt;type&gt;#W#" carries results pushed
        ''' by the station, "&lt;type&gt;#R#" carries station requests, and a USB_QUESTION reply
        ''' carries identity. Results are stored in the object's fields and flags for other code to
        ''' read.
        ''' </summary>
        Private Sub DataManageTCP(ByVal returndata As String, bufFile As Byte())

            Dim returnstr() As String = returndata.Split("#")

            Dim Field As String

            If returndata.StartsWith(stazione.StationType & "#W#") Then

                Field = returnstr(2)

                Select Case Field

                    Case "SE"
                        ' Twelve fields are needed to reach the repeated header at indexes 8 to 11
                        ' before the file bytes are located.
                        If returnstr.Length < 12 Then Exit Sub

                        If returnstr(2) = "SE" And returnstr(3) = "I" And returnstr(8) = stazione.StationType And returnstr(9) = "W" And returnstr(10) = "SE" And returnstr(11) = "D" Then

                            Dim basePath As String = IO.Path.GetFullPath(System.Environment.CurrentDirectory)
                            ' The file name from field 6 is joined to the current directory and
                            ' normalised. The prefix check that follows ignores any name that
                            ' resolves outside that directory, for example "..\x.xml".
                            Dim filePath As String = IO.Path.GetFullPath(System.Environment.CurrentDirectory & "\" & returnstr(6))
                            Dim basePrefix As String = basePath.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

                            If Not filePath.StartsWith(basePrefix, StringComparison.OrdinalIgnoreCase) Then Exit Sub

                            If IO.File.Exists(filePath) Then
                                IO.File.Delete(filePath)
                            End If

                            Dim BinFile As FileStream = IO.File.OpenWrite(filePath)

                            gstrFileNameResXml = returnstr(6)

                            ' The added 13 or 14 is the length of the marker "AC788#W#SE#D#" or
                            ' "1234YF#W#SE#D#". The offset is therefore the first file byte, and
                            ' everything from there to the end of the buffer is written.
                            Dim offset As Integer = returndata.IndexOf(stazione.StationType & "#W#" & "SE#D#") + IIf(stazione.StationType = TYPE_788, 13, 14)

                            BinFile.Write(bufFile, offset, bufFile.Length - offset)
                            BinFile.Close()


                            AsanetXMLFileReceived = True

                        End If

                    Case "ASASERVICE"

                        ' Field 3 has the form order/position. For example,
                        ' "AC788#W#ASASERVICE#4711/2#DONE" stores order "4711", position 2 and
                        ' state "DONE". A missing or non-numeric position lands in the catch.
                        Dim returnservicestr() As String = returnstr(3).Split("/")

                        If returnstr.Length = 5 Then
                            Try
                                AsanetOrderNumber = returnservicestr(0)
                                AsanetOrderPos = CInt(returnservicestr(1))
                                AsanetOrderState = returnstr(4)
                                AsanetOrderStateChangeFlag = True
                            Catch ex As Exception
                                AsanetOrderStateChangeFlag = False
                            End Try
                        End If

                    Case "ASASERVICESTATE"

                        Dim returnservicestr() As String = returnstr(3).Split("/")

                        If returnstr.Length = 5 Then
                            Try
                                AsanetOrderNumber = returnservicestr(0)
                                AsanetOrderPos = CInt(returnservicestr(1))
                                AsanetOrderState = returnstr(4)
                                AsanetOrderInProcess = True
                            Catch ex As Exception
                                AsanetOrderInProcess = False
                            End Try

                        End If

                    Case "ASALIST"

                        ' A file-list acknowledgement sets AsanetFileReceived after a 200 ms
                        ' pause. The pause runs on this station's receive thread, so reading is
                        ' held up for that time.
                        If returnstr(3) = "OK" Then
                            Threading.Thread.Sleep(200)
                            AsanetFileReceived = True
                        End If

                End Select

            ElseIf returndata.StartsWith(stazione.StationType & "#R#") Then

                Field = returnstr(2)

                Select Case Field

                    Case "ASALIST"

                        AsanetFileRequest = True

                End Select

            ElseIf returndata.StartsWith(USB_QUESTION) Then

                ' A USB answer has the form "SPXACSTATION#USB#model#serial". Only this object's
                ' copy of stazione is updated; StationType is not derived again here.
                stazione.SerialNumber = returnstr(3)
                stazione.StationModel = returnstr(2)

            End If

        End Sub

    End Class

#End Region

#Region "FUNZIONI"

    ''' <summary>
    ''' This never returns. It is a state machine stepped every 250 ms. The normal cycle starts at
    ''' UDP_SEARCH and goes to UDP_WAIT (a 2 s pause for replies), then UDP_RESET, TCP_START, and
    ''' CONNECTION_LOST, which prunes dead links and goes back to UDP_SEARCH. DoEvents lets the
    ''' Windows Forms timer raise its Tick, which the timeout states depend on.
    ''' </summary>
    Public Sub GEN_SearchAcStations()

        Static sts As STS_RESEARCH_STATION = STS_RESEARCH_STATION.UDP_SEARCH

firstrun:

        Select Case sts

            Case STS_RESEARCH_STATION.IDLE

            Case STS_RESEARCH_STATION.CONNECTION_LOST

                TCP_ControlConnections()

                sts = STS_RESEARCH_STATION.UDP_SEARCH

            Case STS_RESEARCH_STATION.USB_SEARCH

                ' The USB station is reached through the localhost port, and the identity question
                ' is sent at once. USB_WAIT then waits up to 5 s for the link to show as
                ' connected, and discards the object if it does not.
                If Station_USB Is Nothing Then
                    Dim UsbStation As AcStationUDP
                    UsbStation.IpAddress = LOCALHOST_IP
                    UsbStation.StationModel = ""
                    UsbStation.SerialNumber = ""
                    UsbStation.StationType = ""

                    Station_USB = New AcStationTCP(UsbStation, USB_ACTIVESYNC_PORT)

                    Station_USB.SendCommandTCP(COMMAND.SN_USB, MODE.READ)

                    If timeoutConnection.Enabled = False Then
                        TIMER_TimeoutConnectionStart(5000)
                    End If

                    sts = STS_RESEARCH_STATION.USB_WAIT
                Else
                    sts = STS_RESEARCH_STATION.UDP_SEARCH
                End If

            Case STS_RESEARCH_STATION.USB_WAIT

                If timeoutConnectionElapsed = False Then
                    If Station_USB.tcpClient.Connected Then
                        timeoutConnection.Enabled = False
                        sts = STS_RESEARCH_STATION.UDP_SEARCH
                    End If
                Else
                    timeoutConnection.Enabled = False
                    timeoutConnectionElapsed = False
                    If Station_USB.tcpClient IsNot Nothing Then Station_USB.tcpClient.Close()
                    If Station_USB.netStream IsNot Nothing Then Station_USB.netStream.Close()
                    Station_USB = Nothing
                    sts = STS_RESEARCH_STATION.UDP_SEARCH
                End If

            Case STS_RESEARCH_STATION.UDP_SEARCH

                UDP_LaunchThreadReceive()
                UDP_TestBroadCast()

                sts = STS_RESEARCH_STATION.UDP_WAIT

            Case STS_RESEARCH_STATION.UDP_WAIT
                System.Threading.Thread.Sleep(2000)

                sts = STS_RESEARCH_STATION.UDP_RESET

            ' If replies arrived, the list is handed to Station and cleared so that UDP_Receive
            ' starts a new one. If none arrived, a 1 s timeout is started and this state is
            ' polled. When the timeout elapses, Station is cleared and the cycle goes through
            ' CONNECTION_LOST.
            Case STS_RESEARCH_STATION.UDP_RESET

                If timeoutConnectionElapsed = True Then

                    timeoutConnectionElapsed = False
                    Station = Nothing
                    sts = STS_RESEARCH_STATION.CONNECTION_LOST
                ElseIf Station_UDP IsNot Nothing Then
                    Try
                        Station = Station_UDP
                        Station_UDP = Nothing
                        sts = STS_RESEARCH_STATION.TCP_START
                    Catch ex As Exception

                        sts = STS_RESEARCH_STATION.CONNECTION_LOST
                    End Try
                Else
                    If timeoutConnection.Enabled = False Then
                        TIMER_TimeoutConnectionStart(1000)
                    End If
                End If

            Case STS_RESEARCH_STATION.TCP_START

                TCP_StartConnections()

                sts = STS_RESEARCH_STATION.CONNECTION_LOST


            Case STS_RESEARCH_STATION.COM_ERROR

                sts = STS_RESEARCH_STATION.CONNECTION_LOST

            Case Else

                sts = STS_RESEARCH_STATION.COM_ERROR
        End Select

        Threading.Thread.Sleep(250)
        Application.DoEvents()

        GoTo firstrun

    End Sub

    ''' <summary>
    ''' This stops the timeout and closes every stream and client. Closing makes the blocked Read in
    ''' each receive thread throw, which ends that thread through its catch blocks. The arrays
    ''' themselves are left as they are.
    ''' </summary>
    Public Sub GEN_DisconnectAll()

        If Not IsNothing(timeoutConnection) Then
            timeoutConnection.Enabled = False
        End If

        If Station_TCP IsNot Nothing Then
            For n = 0 To UBound(Station_TCP)
                If Station_TCP(n) IsNot Nothing Then
                    If Station_TCP(n).tcpClient IsNot Nothing Then Station_TCP(n).tcpClient.Close()
                    If Station_TCP(n).netStream IsNot Nothing Then Station_TCP(n).netStream.Close()
                End If


            Next
        End If

        If Station_USB IsNot Nothing Then
            Station_USB.tcpClient.Close()
            Station_USB.netStream.Close()
        End If


    End Sub

    ''' <summary>
    ''' This sends the question string to the directed broadcast address of each IPv4 unicast
    ''' address, from a client bound to the station UDP port. Replies do not come back here; they
    ''' arrive on cliRentadexAsaHostBroadCast.
    ''' </summary>
    Public Sub UDP_TestBroadCast()

        Dim udp As UdpClient
        Dim targetEP As IPEndPoint

        udp = New UdpClient(ASANET_AC_STATION_UDP_SERVER_PORT)
        targetEP = New IPEndPoint(System.Net.IPAddress.Any, ASANET_AC_STATION_UDP_SERVER_PORT)
        Dim sendBuf() As Byte
        Dim sendStr As String
        sendStr = UDP_QUESTION
        sendBuf = Encoding.ASCII.GetBytes(sendStr)
        udp.EnableBroadcast = True

        Dim SendAddress As Integer
        Dim IpAddress As Integer
        Dim subnetMask As Integer
        Dim BroadcastAddress As IPAddress

        Try

            For Each eachNetworkInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

                For Each eachIpAddress As System.Net.NetworkInformation.UnicastIPAddressInformation In eachNetworkInterface.GetIPProperties.UnicastAddresses
                    If eachIpAddress.IPv4Mask IsNot Nothing AndAlso eachIpAddress.Address.IsIPv6LinkLocal = False Then

                        'Ip Address
                        IpAddress = BitConverter.ToInt32(eachIpAddress.Address.GetAddressBytes, 0)

                        'Subnet Mask
                        subnetMask = BitConverter.ToInt32(eachIpAddress.IPv4Mask.GetAddressBytes, 0)

                        SendAddress = (Not subnetMask) Or IpAddress
                        BroadcastAddress = New IPAddress(BitConverter.GetBytes(SendAddress))
                        targetEP.Address = BroadcastAddress
                        targetEP.Port = ASANET_AC_STATION_UDP_SERVER_PORT
                        udp.Send(sendBuf, sendBuf.Length, targetEP)
                        System.Threading.Thread.Sleep(100)

                    End If
                Next

            Next

        Catch ex As Exception
            If udp IsNot Nothing Then
                udp.Close()
            End If
        End Try

        udp.Close()

    End Sub

    Public Sub UDP_Receive()

        Dim remoteEP As IPEndPoint = New IPEndPoint(IPAddress.Broadcast, ASANET_SPXASAHOST_CLIENT_PORT)
        Dim receiveData() As Byte
        Dim returndata As String
        Dim ParseDataStr() As String
        Dim gtemp As Integer

        Try

receiveloop:

            receiveData = cliRentadexAsaHostBroadCast.Receive(remoteEP)

            If receiveData.Length > 0 Then

                returndata = Encoding.ASCII.GetString(receiveData, 0, receiveData.Length)

                If returndata.StartsWith(UDP_QUESTION) Then

                    ParseDataStr = returndata.Split(CChar("#"))

                    If Not Station_UDP Is Nothing Then
                        For gtemp = 0 To UBound(Station_UDP)
                            If Station_UDP(gtemp).SerialNumber = ParseDataStr(3) Then GoTo receiveloop
                        Next
                        gcountACstations += 1

                    Else
                        gcountACstations = 0
                    End If

                    ReDim Preserve Station_UDP(gcountACstations)

                    Station_UDP(gcountACstations).IpAddress = remoteEP.Address.ToString
                    Station_UDP(gcountACstations).SerialNumber = ParseDataStr(3)
                    Station_UDP(gcountACstations).StationModel = ParseDataStr(2)
                    Station_UDP(gcountACstations).StationType = ""

                End If

            End If

            GoTo receiveloop

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' The thread is created only once. While UDP_ThreadReceive is set, later calls do nothing.
    ''' </summary>
    Public Sub UDP_LaunchThreadReceive()

        If UDP_ThreadReceive Is Nothing Then
            UDP_ThreadReceive = New Threading.Thread(AddressOf UDP_Receive)
            UDP_ThreadReceive.Name = "UDP Thread"
            UDP_ThreadReceive.Start()
        End If

    End Sub

    ''' <summary>
    ''' This opens a TCP connection for each entry in Station whose serial number matches no
    ''' existing Station_TCP entry. The new connection goes into the first empty slot, or the array
    ''' grows by one. On the first call, the array is sized to match Station and filled one to one.
    ''' </summary>
    Public Sub TCP_StartConnections()

        Dim NewStationConnection As Boolean = False
        Dim ix As Integer
        Dim ixx As Integer


        If Station_TCP IsNot Nothing Then


            For ix = 0 To UBound(Station)
                For ixx = 0 To UBound(Station_TCP)
                    If Station_TCP(ixx) IsNot Nothing Then
                        If Station(ix).SerialNumber = Station_TCP(ixx).stazione.SerialNumber Then
                            NewStationConnection = True
                            Exit For
                        Else

                            NewStationConnection = False
                        End If
                    End If
                Next

                If NewStationConnection = False Then
                    Dim emptyredim As Boolean = False
                    Dim emptypos As Integer
                    For ixx = 0 To UBound(Station_TCP)
                        If Station_TCP(ixx) Is Nothing Then
                            emptyredim = True
                            emptypos = ixx
                            Exit For
                        End If
                    Next
                    If emptyredim Then
                        Station_TCP(emptypos) = New AcStationTCP(Station(ix), ASANET_AC_STATION_TCP_SERVER_PORT)
                    Else
                        ReDim Preserve Station_TCP(UBound(Station_TCP) + 1)
                        Station_TCP(UBound(Station_TCP)) = New AcStationTCP(Station(ix), ASANET_AC_STATION_TCP_SERVER_PORT)
                    End If
                End If
            Next
        Else
            ReDim Preserve Station_TCP(UBound(Station))
            For ix = 0 To UBound(Station)
                Station_TCP(ix) = New AcStationTCP(Station(ix), ASANET_AC_STATION_TCP_SERVER_PORT)
            Next
        End If

    End Sub

    ''' <summary>
    ''' This closes and clears every connection whose receive thread or constructor set blnSocketOK
    ''' to False. The freed slots are reused by TCP_StartConnections.
    ''' </summary>
    Public Sub TCP_ControlConnections()
        Dim ix As Integer

        If Station_USB IsNot Nothing Then
            If Station_USB.blnSocketOK = False Then
                SyncLock StationTcpLock
                    Station_USB.tcpClient.Close()
                    Station_USB.netStream.Close()
                    Station_USB = Nothing
                End SyncLock
            End If
        End If

        If Station_TCP IsNot Nothing Then
            For ix = 0 To UBound(Station_TCP)
                If Station_TCP(ix) IsNot Nothing Then
                    If Station_TCP(ix).blnSocketOK = False Then
                        SyncLock StationTcpLock
                            If Station_TCP(ix).tcpClient IsNot Nothing Then Station_TCP(ix).tcpClient.Close()
                            If Station_TCP(ix).netStream IsNot Nothing Then Station_TCP(ix).netStream.Close()
                            Station_TCP(ix) = Nothing
                        End SyncLock

                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' This is a linear search over the client's order list. It returns the index of the first
    ''' entry whose reference order and position both match.
    ''' </summary>
    Function AwnSearchOrderIndex(ByVal awnClient As AxoNet.AwnClient.AwnOrderClient, ByVal order As String, ByVal pos As Integer) As Integer

        Dim tempIndex As Integer

        For tempIndex = 0 To awnClient.OrderList.Count - 1

            Dim PacketTransmitting As AxoNet.AwnCore.AwnSend = awnClient.OrderList(tempIndex)
            Dim orderTransmitting As AxoNet.AwnCore.AwnOrder = CType(PacketTransmitting.Data, AxoNet.AwnCore.AwnOrder)

            If PacketTransmitting.Reference.Order = order And PacketTransmitting.Pos = pos Then
                Return tempIndex
            End If

        Next

    End Function

#End Region

#Region "GESTIONE TIMER"

    ''' <summary>
    ''' Disabling the timer inside Tick makes each start fire only once.
    ''' </summary>
    Private Sub TIMER_timeoutConnection_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timeoutConnection.Tick

        timeoutConnectionElapsed = True
        timeoutConnection.Enabled = False

    End Sub

    ''' <summary>
    ''' The interval is in milliseconds. Callers clear timeoutConnectionElapsed themselves before
    ''' relying on it again.
    ''' </summary>
    Public Sub TIMER_TimeoutConnectionStart(ByVal time As Integer)

        timeoutConnection.Interval = time
        timeoutConnection.Enabled = True

    End Sub

#End Region

End Module
