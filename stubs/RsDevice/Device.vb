' Stand-in for an RS device, written from JalbeTra's LorraNix classes (RsSenzaEsito, RsConEsito).
' It opens a pseudo-terminal pair, keeps the master end and hands the slave end's name (Port) to
' the caller's serial port. It answers each frame
'   STX Type ETB Address ETB Command {ETB Field} CK1 CK2 ETX
' (CK: two hex digits of the low byte of the sum of the characters after STX) as the device of
' its type and address in a checkRs2.ini would: its values for the command, or, when it has none,
' for an MCTC section checked UGUALE the section it was sent. For a protected command it sends the salt (three
' random bytes as hex), the "@" values (an RSE device: its section) RC4-encrypted with the salt and its key, and the CRC field:
' the CRC-32 of the plain values joined, as eight hex digits, RC4-encrypted. A frame with a bad
' checksum or an unknown command gets NAK. Each entry of Faults spoils one answer, in turn: "nak",
' "cod <code>", "checksum", "crc", "frame" (no STX), "type", "address" or "command".
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class Device
    Private Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Private Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Private Declare Function read Lib "libc" (ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    Private Declare Function write Lib "libc" (ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer
    Private Const STX As Char = ChrW(2), ETX As Char = ChrW(3), ETB As Char = ChrW(23), NAK As Char = ChrW(21)

    Public ReadOnly DeviceType As String
    Public ReadOnly Address As String
    ''' <summary>The slave end, for the caller's SerialPort.</summary>
    Public ReadOnly Port As String
    ''' <summary>The RC4 key shared with the caller (RsDevice.RC4Key).</summary>
    Public Key As String = ""
    ''' <summary>The values the device answers, by command.</summary>
    Public ReadOnly Values As New Dictionary(Of String, String())
    ''' <summary>Wrong answers for the next frames, one each.</summary>
    Public ReadOnly Faults As New Queue(Of String)
    ''' <summary>Every frame received, without STX and ETX.</summary>
    Public ReadOnly Received As New List(Of String)
    Private ReadOnly Check As New Dictionary(Of String, Dictionary(Of String, String))
    Private ReadOnly Master As Integer
    Private ReadOnly Slave As FileStream

    Public Sub New(checkFile As String, type As String, address As String)
        DeviceType = type
        Me.Address = address
        Dim section As Dictionary(Of String, String) = Nothing
        For Each line As String In File.ReadAllLines(checkFile)
            If line.StartsWith("[") Then
                section = New Dictionary(Of String, String)
                Check(line.Trim("["c, "]"c)) = section
            ElseIf line.Contains("=") AndAlso section IsNot Nothing Then
                section(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1)
            End If
        Next
        Dim fd As Integer = posix_openpt(&H102) ' O_RDWR | O_NOCTTY
        If fd < 0 OrElse grantpt(fd) <> 0 OrElse unlockpt(fd) <> 0 Then Throw New IOException("no pseudo-terminal")
        Port = Marshal.PtrToStringAnsi(ptsname(fd))
        Master = fd
        ' Holding the slave open keeps the master readable while the caller's port is closed.
        Slave = New FileStream(Port, FileMode.Open, FileAccess.ReadWrite)
        Dim reader As New Thread(AddressOf Serve) With {.IsBackground = True}
        reader.Start()
    End Sub

    Private Sub Serve()
        Dim frame As New StringBuilder
        Dim one(0) As Byte
        Do
            If read(Master, one, New IntPtr(1)).ToInt32() <> 1 Then Return
            Dim b As Integer = one(0)
            If b = 2 Then frame.Clear()
            frame.Append(ChrW(b))
            If b = 3 AndAlso frame(0) = STX Then Answer(frame.ToString(1, frame.Length - 2))
        Loop
    End Sub

    Private Shared Function Sum(text As String) As String
        Return (text.Sum(Function(c) AscW(c)) And 255).ToString("X2")
    End Function

    Private Sub Answer(body As String)
        SyncLock Received
            Received.Add(body)
        End SyncLock
        Dim fields As String() = body.Substring(0, body.Length - 2).Split(ETB)
        If fields.Length < 3 OrElse fields(0) <> DeviceType OrElse fields(1) <> Address Then Return
        Dim fault As String = ""
        SyncLock Faults
            If Faults.Count > 0 Then fault = Faults.Dequeue()
        End SyncLock
        Dim payload As List(Of String) = Nothing
        If Sum(body.Substring(0, body.Length - 2)) <> body.Substring(body.Length - 2) OrElse fault = "nak" Then
            payload = New List(Of String) From {NAK}
        ElseIf fault.StartsWith("cod ") Then
            payload = New List(Of String) From {"COD", fault.Substring(4)}
        Else
            payload = Reply(fields(2), fields.Skip(3).ToArray())
            If fault = "crc" Then payload(payload.Count - 1) = New String("0"c, payload(payload.Count - 1).Length)
        End If
        Dim head As String() = {If(fault = "type", "X" & DeviceType, DeviceType), If(fault = "address", Address & "9", Address), If(fault = "command", fields(2) & "X", fields(2))}
        Dim text As String = String.Join(ETB, head.Concat(payload))
        Dim sumText As String = Sum(text)
        If fault = "checksum" Then sumText = If(sumText = "00", "01", "00")
        Dim bytes As Byte() = (If(fault = "frame", "", STX) & text & sumText & ETX).Select(Function(c) CByte(AscW(c) And 255)).ToArray()
        write(Master, bytes, New IntPtr(bytes.Length))
    End Sub

    ''' <summary>The fields of the answer to a command, by its section of the check file.</summary>
    Private Function Reply(command As String, arguments As String()) As List(Of String)
        Dim name As String = Check.Keys.FirstOrDefault(Function(k) k.StartsWith(DeviceType & "_" & command) AndAlso Check(k).ContainsKey("Info"))
        If name Is Nothing Then Return New List(Of String) From {NAK}
        Dim spec As Dictionary(Of String, String) = Check(name)
        Dim info As String() = spec("Info").Split({","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim isProtected As Boolean = spec.ContainsKey("Protected") AndAlso spec("Protected") = "Y"
        Dim own As String() = If(Values.ContainsKey(command), Values(command), {})
        Dim plain As New List(Of String)
        For i As Integer = If(isProtected, 1, 0) To info.Length - 1
            Dim field As String = spec(info(i))
            Dim sent As String = If(arguments.Length > 0, arguments(0), "")
            Dim section As String = If(sent.Contains("]"), sent.Substring(1, sent.IndexOf("]"c) - 1), "")
            If plain.Count < own.Length Then
                plain.Add(own(plain.Count))
            ElseIf section.Length > 0 AndAlso field.Split(","c).Any(Function(s) s.StartsWith(section & "-") AndAlso s.EndsWith("-UGUALE")) Then
                plain.Add(sent)
            Else
                plain.Add("")
            End If
        Next
        If Not isProtected Then Return plain
        Dim salt As Byte() = New Byte(2) {}
        Call New Random().NextBytes(salt)
        Dim rc4Key As String = New String(salt.Select(Function(b) ChrW(b)).ToArray()) & Key
        Dim answer As New List(Of String) From {String.Concat(salt.Select(Function(b) b.ToString("X2")))}
        For i As Integer = 0 To plain.Count - 1
            ' A con-esito (RSE) device encrypts its section, the first field after the salt, as RsConEsito reads it.
            Dim secret As Boolean = If(DeviceType = "RSE", i = 0, spec(info(i + 1)).Split(","c)(1).StartsWith("@"))
            answer.Add(If(secret, Rc4Hex(rc4Key, plain(i)), plain(i)))
        Next
        answer.Add(Rc4Hex(rc4Key, Crc32(String.Concat(plain)).ToString("X8")))
        Return answer
    End Function

    Private Shared Function Crc32(text As String) As UInteger
        Dim crc As UInteger = &HFFFFFFFFUI
        For Each c As Char In text
            crc = crc Xor CUInt(AscW(c) And 255)
            For bit As Integer = 1 To 8
                crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
            Next
        Next
        Return Not crc
    End Function

    ''' <summary>RC4 of the text with the key, as upper-case hex.</summary>
    Private Shared Function Rc4Hex(key As String, text As String) As String
        Dim s As Integer() = Enumerable.Range(0, 256).ToArray()
        Dim j As Integer = 0
        For i As Integer = 0 To 255
            j = (j + s(i) + AscW(key(i Mod key.Length))) And 255
            Dim t As Integer = s(i) : s(i) = s(j) : s(j) = t
        Next
        Dim x As Integer = 0, y As Integer = 0
        Dim hex As New StringBuilder
        For Each c As Char In text
            x = (x + 1) And 255
            y = (y + s(x)) And 255
            Dim t As Integer = s(x) : s(x) = s(y) : s(y) = t
            hex.Append(((AscW(c) Xor s((s(x) + s(y)) And 255)) And 255).ToString("X2"))
        Next
        Return hex.ToString()
    End Function

    Public Sub Close()
        Slave.Dispose()
        close(Master)
    End Sub
End Class
