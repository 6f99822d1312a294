' Wraps a serial port for a device that is addressed by command strings, and keeps a list of such
' devices plus a record type for reported errors. InitializeComm builds and opens a new SerialPort
' from PortName, BaudRate and the timeout properties. SendCommand then writes a command,
' optionally spacing sends by TimeBetweenTwoCommands, and ReadToEnd reads the reply up to a
' character with code 3. Failures do not propagate as exceptions; they are recorded in
' CommunicationError and the internal status for callers to inspect. RsDeviceList finds devices by
' their Type string and can make two devices share one SerialPort object.
Imports System.IO.Ports

Namespace LorraNix


    ''' <summary>
    ''' One device on a serial line, with its configuration, the last traffic recorded by assembly
    ''' code, and error and status fields that replace exceptions as the way failures are reported.
    ''' </summary>
    <CLSCompliant(True)> Public Class RsDevice

        ''' <summary>
        ''' Values stored in CommunicationError by InitializeComm, CloseCommunication and
        ''' SendCommand; NONE means the last of those operations raised nothing it catches.
        ''' </summary>
        Public Enum enCommunicationError
            NONE = 0
            ERROR_OPEN_PORT = 1
            ERROR_PARAMETERS_TO_OPEN_PORT = 2
            ERROR_INVALID_PORT_NAME = 3
            ERROR_CLOSING_PORT = 4
            ERROR_PORT_NOT_OPEN = 5
            INTERNAL_ERROR_PORT = 6
            TIMEOUT_ERROR = 7
            ERROR_CHECKSUM_RECEIVED_PACKET = 8
        End Enum

        Public Enum enInternalCommunicationStatus
            NONE
            OPEN_PORT
            START_SEND_COMMAND
            SEND_COMMAND
            EXCEPTION_IN_SEND_COMMAND
            EXCEPTION_IN_READ
            START_DATA_RECEIVED
            DATA_RECEIVED
            COMMUNICATION_ERROR
            WAIT
        End Enum

        Public Enum enCommunicationStatus
            NONE
            OPEN_COM
            SEND_COMMAND
            RESEND_COMMAND
            DATA_RECEIVED
            COMMUNICATION_ERROR
            VISIBLE_COMMUNICATION_ERROR
        End Enum

        ''' <summary>
        ''' Creates an unconfigured SerialPort so CommObject is not Nothing before InitializeComm
        ''' runs. TimeoutVar is set directly, bypassing the Timeout setter's range check. The value
        ''' 2 therefore reaches InitializeComm, which treats it as outside 100 to 10000 and uses a
        ''' 2000 ms read timeout.
        ''' </summary>
        Public Sub New()
            CommObject = New SerialPort()
            TimeoutVar = 2
        End Sub

        Private TypeVar As String
        Public Property Type() As String
            Get
                Return TypeVar
            End Get
            Set(ByVal Value As String)
                TypeVar = Value
            End Set
        End Property

        Private AddressVar As String
        Public Property Address() As String
            Get
                Return AddressVar
            End Get
            Set(ByVal Value As String)
                AddressVar = Value
            End Set
        End Property

        Private VersionVar As String
        Public Property Version() As String
            Get
                Return VersionVar
            End Get
            Set(ByVal Value As String)
                VersionVar = Value
            End Set
        End Property

        Private GenericCommandVar As String
        Public Property GenericCommand() As String
            Get
                Return GenericCommandVar
            End Get
            Set(ByVal Value As String)
                GenericCommandVar = Value
            End Set
        End Property

        Private IsMainDeviceVar As Boolean
        Public Property IsMainDevice() As Boolean
            Get
                Return IsMainDeviceVar
            End Get
            Set(ByVal Value As Boolean)
                IsMainDeviceVar = Value
            End Set
        End Property

        Private LastCommandSentVar As String
        Public Property LastCommandSent() As String
            Get
                Return LastCommandSentVar
            End Get
            Friend Set(ByVal Value As String)
                LastCommandSentVar = Value
            End Set
        End Property

        Private LastArgumentsSentVar As Specialized.StringCollection
        Public Property LastArgumentsSent() As Collections.Specialized.StringCollection
            Get
                Return LastArgumentsSentVar
            End Get
            Friend Set(ByVal Value As Collections.Specialized.StringCollection)
                LastArgumentsSentVar = Value
            End Set
        End Property

        Private LastCommandReceivedVar As String
        Public Property LastCommandReceived() As String
            Get
                Return LastCommandReceivedVar
            End Get
            Friend Set(ByVal Value As String)
                LastCommandReceivedVar = Value
            End Set
        End Property

        Private RC4KeyVar As String
        Public Property RC4Key() As String
            Get
                Return RC4KeyVar
            End Get
            Set(ByVal value As String)
                RC4KeyVar = value
            End Set
        End Property


        Private CommObjectVar As SerialPort
        Friend Property CommObject() As SerialPort
            Get
                Return (CommObjectVar)
            End Get
            Set(ByVal Value As SerialPort)
                CommObjectVar = Value
            End Set
        End Property

        Private PortNameVar As String
        Public Property PortName() As String
            Get
                Return (PortNameVar)
            End Get
            Set(ByVal Value As String)
                PortNameVar = Value
            End Set
        End Property

        Private BaudRateVar As Integer
        Public Property BaudRate() As Integer
            Get
                Return (BaudRateVar)
            End Get
            Set(ByVal Value As Integer)
                BaudRateVar = Value
            End Set
        End Property

        Private TimeoutVar As Integer
        Public Property Timeout() As Integer
            Get
                Return (TimeoutVar)
            End Get
            Set(ByVal value As Integer)
                ' Values outside 250 to 10000 fall back to 250 rather than to the nearer limit, so
                ' 20000 becomes 250, not 10000.
                If ((value < 250) Or value > 10000) Then
                    value = 250
                End If
                TimeoutVar = value
            End Set
        End Property

        Private CommunicationErrorVar As enCommunicationError
        Friend Property CommunicationError() As enCommunicationError
            Get
                Return (CommunicationErrorVar)
            End Get
            Set(ByVal Value As enCommunicationError)
                CommunicationErrorVar = Value
            End Set
        End Property

        Private AnswerArgumentsVar As Specialized.StringCollection
        Friend Property AnswerArguments() As Collections.Specialized.StringCollection
            Get
                Return (AnswerArgumentsVar)
            End Get
            Set(ByVal Value As Collections.Specialized.StringCollection)
                AnswerArgumentsVar = Value
            End Set
        End Property

        Private InternalCommunicationStatusVar As enInternalCommunicationStatus
        Friend Property InternalCommunicationStatus() As enInternalCommunicationStatus
            Get
                Return (InternalCommunicationStatusVar)
            End Get
            Set(ByVal Value As enInternalCommunicationStatus)
                InternalCommunicationStatusVar = Value
            End Set
        End Property

        Private CommunicationStatusVar As enCommunicationStatus

        Private TimeBetweenTwoCommandsVar As Integer = 50
        Public Property TimeBetweenTwoCommands() As Integer
            Get
                Return (TimeBetweenTwoCommandsVar)
            End Get
            Set(ByVal value As Integer)
                ' Clamped to the nearer limit: 20 becomes 50 and 5000 becomes 1000.
                If (value < 50) Then
                    value = 50
                End If
                If (value > 1000) Then
                    value = 1000
                End If
                TimeBetweenTwoCommandsVar = value
            End Set
        End Property

        Private ResetTimeoutAutomaticallyVar As Boolean = False
        Public Property ResetTimeoutAutomatically() As Boolean
            Get
                Return (ResetTimeoutAutomaticallyVar)
            End Get
            Set(ByVal value As Boolean)
                ResetTimeoutAutomaticallyVar = value
            End Set
        End Property

        Private WriteTimeoutVar As Integer = 2000
        Public Property WriteTimeout() As Integer
            Get
                Return (WriteTimeoutVar)
            End Get
            Set(ByVal value As Integer)
                WriteTimeoutVar = value
                ' Applies the value to the current port at once. InitializeComm copies it again
                ' onto each new port it creates.
                If Not CommObject Is Nothing Then
                    CommObject.WriteTimeout = WriteTimeoutVar
                End If
            End Set
        End Property

        ''' <summary>
        ''' Opens a fresh port and leaves the outcome in CommunicationError, with NONE and OPEN_PORT
        ''' status on success. If the current port is already open, it only records ERROR_OPEN_PORT
        ''' and returns, so the open port and its state stay untouched.
        ''' </summary>
        Friend Sub InitializeComm()
            CommunicationErrorVar = enCommunicationError.NONE
            If Not CommObject Is Nothing Then
                If CommObject.IsOpen = True Then
                    CommunicationErrorVar = enCommunicationError.ERROR_OPEN_PORT
                    Exit Sub
                End If
            End If
            Try
                ' Replaces CommObject with a new object, so a port shared through
                ' RsDeviceList.SetSameCommunicationPort stops being shared by this device. If the
                ' constructor throws, the previous object is kept.
                CommObject = New SerialPort(PortNameVar, BaudRate, Parity.None, 8, StopBits.One)
            Catch ex As ArgumentOutOfRangeException
                CommunicationErrorVar = enCommunicationError.ERROR_PARAMETERS_TO_OPEN_PORT
                CommunicationErrorHandler()
                Return
            Catch ex As ArgumentException
                CommunicationErrorVar = enCommunicationError.ERROR_INVALID_PORT_NAME
                CommunicationErrorHandler()
                Return
            Catch ex As System.IO.IOException
                CommunicationErrorVar = enCommunicationError.ERROR_OPEN_PORT
                CommunicationErrorHandler()
                Return
            End Try
            ' The property setter only accepts 250 to 10000, but this accepts 100 to 10000, so the
            ' constructor's default of 2 is the case that reaches the 2000 ms branch.
            If (Timeout >= 100) And (Timeout <= 10000) Then
                CommObject.ReadTimeout = Timeout
            Else
                CommObject.ReadTimeout = 2000
            End If
            CommObject.WriteTimeout = WriteTimeoutVar
            Try
                CommObject.Open()
            Catch Exc As InvalidOperationException
                CommunicationErrorVar = enCommunicationError.ERROR_OPEN_PORT
                CommunicationErrorHandler()
                Exit Sub
            Catch Exc As ArgumentOutOfRangeException
                CommunicationErrorVar = enCommunicationError.ERROR_PARAMETERS_TO_OPEN_PORT
                CommunicationErrorHandler()
                Exit Sub
            Catch Exc As ArgumentException
                CommunicationErrorVar = enCommunicationError.ERROR_INVALID_PORT_NAME
                CommunicationErrorHandler()
                Exit Sub
            Catch Exc As System.IO.IOException
                CommunicationErrorVar = enCommunicationError.ERROR_OPEN_PORT
                CommunicationErrorHandler()
                Exit Sub
            Catch Exc As UnauthorizedAccessException
                CommunicationErrorVar = enCommunicationError.ERROR_OPEN_PORT
                CommunicationErrorHandler()
                Exit Sub
            End Try

            ' Status is set only after Open succeeds; every failure path exits before this point
            ' with COMMUNICATION_ERROR set by CommunicationErrorHandler.
            InternalCommunicationStatusVar = enInternalCommunicationStatus.OPEN_PORT
            CommunicationStatusVar = enCommunicationStatus.OPEN_COM
        End Sub

        ''' <summary>
        ''' Statuses and the error are reset only when Close completes. If Close throws
        ''' InvalidOperationException, the status becomes COMMUNICATION_ERROR with
        ''' ERROR_CLOSING_PORT.
        ''' </summary>
        Public Sub CloseCommunication()
            Try
                If Not CommObject Is Nothing Then
                    CommObject.Close()
                End If
                InternalCommunicationStatusVar = enInternalCommunicationStatus.NONE
                CommunicationStatusVar = enCommunicationStatus.NONE
                CommunicationErrorVar = enCommunicationError.NONE
            Catch Exc As InvalidOperationException
                CommunicationErrorVar = enCommunicationError.ERROR_CLOSING_PORT
                CommunicationErrorHandler()
            End Try
        End Sub

        ''' <summary>
        ''' Marks the internal status as COMMUNICATION_ERROR. InitializeComm and CloseCommunication
        ''' call it; SendCommand sets its own EXCEPTION_IN_SEND_COMMAND status instead.
        ''' </summary>
        Private Sub CommunicationErrorHandler()
            If InternalCommunicationStatusVar <> enInternalCommunicationStatus.COMMUNICATION_ERROR Then
                InternalCommunicationStatusVar = enInternalCommunicationStatus.COMMUNICATION_ERROR
            End If
        End Sub

        ''' <summary>
        ''' Writes one command without waiting for a reply. The reply is read separately with
        ''' ReadToEnd, and any catchable failure is left in CommunicationError and the internal
        ''' status.
        ''' </summary>
        Friend Sub SendCommand(ByVal Command As String)
            ' Cleared even when the early return below skips the send, so stale answer arguments
            ' never survive a call.
            AnswerArgumentsVar = Nothing
            ' While the status is START_DATA_RECEIVED, the command is silently dropped and nothing
            ' is written or recorded.
            If InternalCommunicationStatusVar = enInternalCommunicationStatus.START_DATA_RECEIVED Then
                Return
            End If
            Try
                ' Pacing applies only when assembly code sets CheckTime. TimeSendLastCommand is -1
                ' until the first paced send, so the first command never waits.
                If (CheckTime) Then
                    If ((Not (TimeSendLastCommand = -1)) AndAlso (ElapsedSinceLastCommand() < TimeBetweenTwoCommandsVar)) Then
                        ' Busy-waits, yielding with Sleep(0), until the gap since the previous
                        ' paced send reaches TimeBetweenTwoCommands milliseconds.
                        Do While (ElapsedSinceLastCommand() < TimeBetweenTwoCommandsVar)
                            Threading.Thread.Sleep(0)
                        Loop
                    End If
                    Console.WriteLine("Time = " & ElapsedSinceLastCommand())
                    ' Stamped before the write, so the gap is measured between send starts,
                    ' including time spent writing.
                    TimeSendLastCommand = Environment.TickCount
                End If
                ' Drops unread bytes and pending output so leftovers from an earlier exchange are
                ' not taken as this command's reply.
                CommObject.DiscardInBuffer()
                CommObject.DiscardOutBuffer()
                ' Set before Write, so a failed write overwrites it in the Catch blocks below.
                InternalCommunicationStatusVar = enInternalCommunicationStatus.SEND_COMMAND
                CommunicationStatusVar = enCommunicationStatus.SEND_COMMAND
                CommObject.Write(Command)
            Catch Exc As InvalidOperationException
                CommunicationErrorVar = enCommunicationError.ERROR_PORT_NOT_OPEN
                InternalCommunicationStatusVar = enInternalCommunicationStatus.EXCEPTION_IN_SEND_COMMAND
            Catch Exc As ArgumentNullException
                CommunicationErrorVar = enCommunicationError.INTERNAL_ERROR_PORT
                InternalCommunicationStatusVar = enInternalCommunicationStatus.EXCEPTION_IN_SEND_COMMAND
            Catch Exc As System.TimeoutException
                CommunicationErrorVar = enCommunicationError.INTERNAL_ERROR_PORT
                InternalCommunicationStatusVar = enInternalCommunicationStatus.EXCEPTION_IN_SEND_COMMAND
            End Try
        End Sub

        Private TimeSendLastCommand As Integer = -1
        ''' <summary>
        ''' Milliseconds since the last paced send. Masking the difference to 32 bits keeps it
        ''' correct across the Environment.TickCount wrap. For example, a last stamp of 2147483600
        ''' and a current count of -2147483646 give -4294967246, which masks to 50.
        ''' </summary>
        Private Function ElapsedSinceLastCommand() As Long
            Return (CLng(Environment.TickCount) - CLng(TimeSendLastCommand)) And &HFFFFFFFFL
        End Function
        ''' <summary>
        ''' Set only by assembly code; it enables the spacing logic in SendCommand.
        ''' </summary>
        Friend CheckTime As Boolean
        ''' <summary>
        ''' Blocks until a character with code 3 arrives. SerialPort.ReadTo removes that character
        ''' from the buffer and leaves it out of the returned string. A TimeoutException after
        ''' ReadTimeout is not caught here.
        ''' </summary>
        Friend Function ReadToEnd() As String
            Return (CommObjectVar.ReadTo(Convert.ToChar(3)))
        End Function

    End Class

    ''' <summary>
    ''' A list of devices with lookups keyed by the Type property instead of by object or position.
    ''' </summary>
    <CLSCompliant(True)> Public Class RsDeviceList
        Inherits Generic.List(Of RsDevice)

        ''' <summary>
        ''' Returns the first device whose Type equals DeviceType under String.Equals ordinal,
        ''' case-sensitive comparison, or Nothing when none matches or the list is empty.
        ''' </summary>
        Public Shadows Function Item(ByVal DeviceType As String) As RsDevice
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If String.Equals(DeviceType, Me(i).Type) Then
                    Return (Me(i))
                End If
            Next i
            Return Nothing
        End Function

        ''' <summary>
        ''' Same matching as Item, returning the position of the first match or -1.
        ''' </summary>
        Public Shadows Function IndexOf(ByVal DeviceType As String) As Integer
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If String.Equals(DeviceType, Me(i).Type) Then
                    Return (i)
                End If
            Next i
            Return -1
        End Function

        ''' <summary>
        ''' Returns True for an empty list. Devices that share a SerialPort are checked through the
        ''' same object.
        ''' </summary>
        Friend Function IsAllPortClose() As Boolean
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If (Me(i).CommObject.IsOpen) Then
                    Return False
                End If
            Next i
            Return True
        End Function

        ''' <summary>
        ''' Both entries then hold one SerialPort, so opening or closing through either affects the
        ''' other, until InitializeComm on one of them creates a new port.
        ''' </summary>
        Friend Sub SetSameCommunicationPort(ByVal SourceIndex As Integer, ByVal DestIndex As Integer)
            Me(DestIndex).CommObject = Me(SourceIndex).CommObject
        End Sub

    End Class


    ''' <summary>
    ''' Describes one error, by type plus a name and value. Setters are Friend, so only code in this
    ''' assembly fills it in.
    ''' </summary>
    <CLSCompliant(True)> Public Class RsErrorObject

        Public Enum enErrorType

            NONE

            TOO_MANY_ARGUMENTS 'too many arguments at position 1 2 3 ...
            FEW_ARGUMENTS 'too few arguments at position 1 2 3 ...
            FORMAT_ERROR 'format error ...(max number of characters, wrong syntax with numeric char ...
            MISSING_MANDATORY_VALUE 'missing mandatory value
            NO_MANUAL_VALUE 'the value can not be insert manually

            CRC32_CHECKSUM_ERROR 'CRC32 error
            CHECKSUM_ERROR
            ENTRY_NOT_FOUND
            ENTRY_NOT_REQUIRED
            PERIODIC_CHECK_DATE_EXPIRED 'periodic check date expired
            PERIODIC_CHECK_DATE_NOT_PERMITTED 'not permitted periodic check date (must be more far)
            UNABLE_TO_SEND_COMMAND
        End Enum

        Private ErrorTypeVar As enErrorType
        Public Property ErrorType() As enErrorType
            Get
                Return (ErrorTypeVar)
            End Get
            Friend Set(ByVal Value As enErrorType)
                ErrorTypeVar = Value
            End Set
        End Property

        Private NameVar As String
        Public Property Name() As String
            Get
                Return (NameVar)
            End Get
            Friend Set(ByVal Value As String)
                NameVar = Value
            End Set
        End Property

        Private ValueVar As String
        Public Property Value() As String
            Get
                Return (ValueVar)
            End Get
            Friend Set(ByVal value As String)
                ValueVar = value
            End Set
        End Property

    End Class

End Namespace
