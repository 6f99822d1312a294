' The RS device stand-in as a program: RsDevice <checkRs2.ini> <type> <address> [<key as hex>]
' It prints the port to open, then takes lines on standard input:
'   set <command> <value>|<value>...   the values it answers to that command
'   fault <nak|cod <code>|checksum|crc|frame|type|address|command>   spoils one more answer
'   quit
' Run the caller with LD_PRELOAD=<this folder's build>/ptyshim.so, so that its SerialPort can open
' the pseudo-terminal.
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: RsDevice <checkRs2.ini> <type> <address> [<key as hex>]")
            Return 2
        End If
        Dim device As New Device(args(0), args(1), args(2))
        If args.Length > 3 Then device.Key = String.Concat(Enumerable.Range(0, args(3).Length \ 2).Select(Function(i) ChrW(Convert.ToInt32(args(3).Substring(2 * i, 2), 16))))
        Console.WriteLine("port " & device.Port)
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing OrElse line = "quit" Then Exit Do
            Dim parts As String() = line.Split({" "c}, 3)
            If parts(0) = "set" AndAlso parts.Length = 3 Then
                device.Values(parts(1)) = parts(2).Split("|"c)
            ElseIf parts(0) = "fault" AndAlso parts.Length > 1 Then
                SyncLock device.Faults
                    device.Faults.Enqueue(line.Substring(6))
                End SyncLock
            End If
            Console.WriteLine(line)
        Loop
        device.Close()
        Return 0
    End Function
End Module
