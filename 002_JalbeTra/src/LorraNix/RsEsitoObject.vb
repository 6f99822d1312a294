' Serves as the base for talking to one or more devices over serial ports. Derived classes send
' command frames through Send, while a BackgroundWorker started by InitializeComm polls the
' current device's internal status and reads each reply. It checks the reply's start character and
' two-character checksum, splits it on ETB, and validates the type, address and command echoed in
' its first three fields before handing the rest to the derived VerifyAnswer. Failures go through
' CommunicationErrorHandler, which reopens the port or resends the stored StringToSend until
' MaxNumberOfRetry consecutive failures are reached, then raises ErrorCommunication; a good reply
' resets the count and raises ReceivedAnswer. DeviceInUse selects the device that sending, reading
' and error handling act on, so InitializeComm or CloseComm must have set it. VerifyFormatValue
' separately checks single values against one-letter type codes and records detailed failures in
' ListOfRsErrors.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace LorraNix


    ''' <summary>
    ''' Derived classes supply the check-file loader, the cleanup done before a port closes and the
    ''' device-specific answer check. Construction validates addresses and loads the check file; on
    ''' failure it leaves the cause in ErrorValue and Error_WrongDataToString rather than throwing.
    ''' </summary>
    <CLSCompliant(True)>
    Public MustInherit Class RsEsitoObject
#Region "Costanti"
        ''' <summary>
        ''' File name joined to the CheckPath given at construction; the combined path goes to the
        ''' derived loader and is also reported as Error_WrongDataToString when loading fails.
        ''' </summary>
        Private Const CHECK_FILE As String = "checkRs2.ini"

        ''' <summary>
        ''' ASCII NAK (21) and ETB (23); ETB separates the fields of a received frame in
        ''' VerifyAnswerReceived.
        ''' </summary>
        Protected NAK As Char = Convert.ToChar(21)
        Protected ETB As Char = Convert.ToChar(23)
        ''' <summary>
        ''' When True, Send shows a modal message box with the frame before handing it to the
        ''' device, so the send waits until the box is dismissed.
        ''' </summary>
        Private MsgBoxOnSendCommandVar As Boolean = False

        Protected Const PROTECTED_CMD = "Protected"
        Protected Const VERSION = "Version"
        Protected Const INFO = "Info"
        Protected Const PREDEFINED = "_Predefined"
        ''' <summary>
        ''' Command name that WaitAnswer gives a longer read timeout, based on PW_TIMEOUT, instead
        ''' of the device's own Timeout.
        ''' </summary>
        Protected Const PW = "PW"

        ''' <summary>
        ''' Multiplied by 1000 in WaitAnswer, giving 45000 as the read timeout for the PW command.
        ''' </summary>
        Protected Const PW_TIMEOUT As Integer = 45

#Region "Costanti proprieta Type"
        ''' <summary>
        ''' Matches one type letter followed by a comma, e.g. "N,"; the letters are the same codes
        ''' VerifyFormatValue switches on.
        ''' </summary>
        Protected Const RegexTypeValueString As String = "[CDEFGHIJMNPSZ]{1}(,)"
        Protected Const RegexCheckValueString As String = "^[01]{1}(,)(?:(@)[CDEFGHIJMNPSZ]{1}(,)|[CDEFGHIJMNPSZ]{1}(,))[01]{1}(,)[0-9]{1,}(,)[0-9]{1,}$"
#End Region

        ''' <summary>
        ''' Date as day, month and year with no separators; VerifyFormatValue compares the matched
        ''' length with NumCharacterValue, so "31122020" passes only when that is 8.
        ''' </summary>
        Private Const RegexDateValueString As String = "^(?:(?:31()(?:0[13578]|1[02]))\1|(?:(?:29|30)()(?:0[1,3-9]|1[0-2])\2))(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:0[1-9]|1\d|2[0-8])()(?:(?:0[1-9])|(?:1[0-2]))\3(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:29()02\4((?:1[9]|2[0,1]))(?:([02468][480]|[13579][2,6]|)))$"

        ''' <summary>
        ''' Time as HHMMSS on a 24-hour clock: "235959" matches with length 6, while "240000" does
        ''' not match.
        ''' </summary>
        Private Const RegexHourValueString As String = "^([0-1][0-9]|[2][0-3])([0-5][0-9])([0-5][0-9])$"

        Private Const RegexCharValueStringWithoutDimension As String = "^[a-zA-Z]"
        ''' <summary>
        ''' Opening fragment of the "N" pattern; the digit count and either "}$" or the decimal
        ''' fragment below are appended at run time.
        ''' </summary>
        Private Const RegexNumberValueStringWithoutDimension As String = "^\d{1,"
        ''' <summary>
        ''' Joins the integer and decimal parts of the "N" pattern: with NumCharacterValue 6 and
        ''' NumDecimalCharacterValue 2 the result is ^\d{1,3}\.\d{2}$, because the dot takes one of
        ''' the six characters.
        ''' </summary>
        Private Const RegexDecimalValueStringWithoutDimension As String = "}\.\d{"

        ''' <summary>
        ''' Opening of the "S" pattern; VerifyFormatValue appends the maximum count and "}$", giving
        ''' one to NumCharacterValue characters from this class.
        ''' </summary>
        Private Const RegexStringValueStringWithoutDimension As String = "^[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{1,"

        ''' <summary>
        ''' Exactly one of R, I, A or E; the matched length is then 1, so an "E" value passes only
        ''' when NumCharacterValue is 1.
        ''' </summary>
        Private Const RegexETypeValueString As String = "^[RIAE]$"

        Private Const RegexMTypeValueStringWithoutDimension As String = "^[0-9]"
        ''' <summary>
        ''' Single uppercase hexadecimal digit at the start; the "I" case builds its own pattern
        ''' with the same class and an exact count.
        ''' </summary>
        Protected Const RegexITypeValueStringWithoutDimension As String = "^[0-9A-F]"

        ''' <summary>
        ''' Exactly eight 0/1 characters, e.g. "01010101".
        ''' </summary>
        Private Const RegexLogicBinaryValueString As String = "^[01]{8}$"

        Private Const RegexFTypeValueStringWithoutDimension As String = "^[a-zA-Z0-9\x20\,'/.()&\-àéèìòù]"

        Private Const RegexZValueStringWithoutDimension As String = "^[a-zA-Z0-9[=]]"

#End Region

#Region "Enumeratori"
        ''' <summary>
        ''' Public progress of the current exchange. InitializeComm and CloseComm set OPEN_PORT and
        ''' CLOSE_PORT, Send and resends set SEND_COMMAND, a validated answer sets RECEIVED_DATA,
        ''' and failures set COMMUNICATION_ERROR. NONE means nothing has started, which makes
        ''' CommunicationErrorHandler raise ErrorCommunication at once without retrying.
        ''' </summary>
        Public Enum enCommunicationStatus
            NONE
            OPEN_PORT
            CLOSE_PORT
            SEND_COMMAND
            RECEIVED_DATA
            COMMUNICATION_ERROR
        End Enum

        ''' <summary>
        ''' Last error cause, exposed through ErrorValue; it is reset to NONE only at construction
        ''' and after a validated answer.
        ''' </summary>
        Public Enum enError
            NONE
            ERROR_OPEN_PORT
            ERROR_CLOSING_PORT
            ERROR_COMMAND_SEND
            ERROR_COMMAND_NOT_SUPPORTED
            TIMEOUT_ERROR
            ERROR_ADDRESS
            ERROR_TYPE
            ERROR_COMMAND
            ERROR_FILE_CHECK
            ERROR_ANSWER_RECEIVED
            NAK
            DEVICE_CODE_ERROR
            ERROR_COMM_PORT_NOT_OPEN
        End Enum
#End Region


#Region "Proprieta protected"

        Protected ErrorVar As enError
        ''' <summary>
        ''' Offending text for the current ErrorVar: the bad address, the check file path, or the
        ''' answer field that did not match.
        ''' </summary>
        Protected Error_WrongDataToStringVar As String
        Protected ArgumentToSendVar As System.Collections.Specialized.StringCollection
        Protected CommunicationStatusVar As enCommunicationStatus

        ''' <summary>
        ''' Devices handled by this object; the code looks them up both by position and by type
        ''' string, as in Item(DeviceInUse).
        ''' </summary>
        Protected ListOfRsDeviceVar As RsDeviceList
        ''' <summary>
        ''' Number of consecutive failures that ends retrying; CreateRsObject sets it to 3, but it
        ''' stays 0 if CreateRsObject returns early on a bad address.
        ''' </summary>
        Private MaxNumberOfRetryVar As Integer
        ''' <summary>
        ''' Consecutive failed attempts of the current command; reset to 0 on a validated answer and
        ''' whenever ErrorCommunication is raised.
        ''' </summary>
        Private NumOfRetry As Integer

        ''' <summary>
        ''' ResendLastcommand resends this field. Send's parameter of the same name hides it, so
        ''' Send does not update it.
        ''' </summary>
        Protected StringToSend As String
        ''' <summary>
        ''' Type string of the device currently addressed; it keys the device list in every send,
        ''' read and error step, and the first field of each answer must equal it.
        ''' </summary>
        Protected DeviceInUse As String
        Protected IndexCheckList As Integer
        Protected IndexCheckListArr As List(Of Integer)
        Protected Friend CheckList As RsCheckList
        ''' <summary>
        ''' Data fields of the last accepted answer, from the fourth field on; cleared at the start
        ''' of each answer check.
        ''' </summary>
        Protected ReceivedDataVar As System.Collections.Specialized.StringCollection
        ''' <summary>
        ''' Created at the end of CreateRsObject, so it is not set when an address is rejected.
        ''' </summary>
        Friend Crc32Object As Crc32
        Protected TypeOfLastCommandSent As String
        Protected TypeOfLastCommandReceived As String
        ''' <summary>
        ''' Per-value errors from VerifyFormatValue and checksum failures; cleared at each answer
        ''' check and before each retry.
        ''' </summary>
        Protected ListOfRsErrorsVar As List(Of RsErrorObject)

#End Region

        ''' <summary>
        ''' Folder holding CHECK_FILE; every constructor sets it before CreateRsObject because
        ''' CreateCheckCommand() reads it.
        ''' </summary>
        Private CheckPathVar As String
        ''' <summary>
        ''' Single worker shared by all devices; its DoWork runs WaitAnswer, which watches only the
        ''' device named by DeviceInUse.
        ''' </summary>
        Private WithEvents ThreadReceived As BackgroundWorker

        ''' <summary>
        ''' Builds a one-device list from the arguments, with the device marked as main and
        ''' CheckTime off.
        ''' </summary>
        Sub New(TypeValue As String, AddressValue As String, CheckPath As String, VersionValue As String, ComPort As String, BaudRate As Integer, Timeout As Integer)
            Dim tempDevice As RsDevice
            Dim deviceList As New RsDeviceList
            tempDevice = New RsDevice
            tempDevice.Type = TypeValue
            tempDevice.Address = AddressValue
            tempDevice.Version = VersionValue
            tempDevice.IsMainDevice = True
            tempDevice.PortName = ComPort
            tempDevice.BaudRate = BaudRate
            tempDevice.Timeout = Timeout
            tempDevice.CheckTime = False
            deviceList.Add(tempDevice)
            CheckPathVar = CheckPath
            CreateRsObject(deviceList)
        End Sub

        ''' <summary>
        ''' Same as the previous constructor, but it also stores TimeBetweenTwoCommands and sets
        ''' CheckTime to True.
        ''' </summary>
        Sub New(TypeValue As String, AddressValue As String, CheckPath As String, VersionValue As String, ComPort As String, BaudRate As Integer, Timeout As Integer, TimeBetweenTwoCommands As Integer)
            Dim tempDevice As RsDevice
            Dim deviceList As New RsDeviceList
            tempDevice = New RsDevice
            tempDevice.Type = TypeValue
            tempDevice.Address = AddressValue
            tempDevice.Version = VersionValue
            tempDevice.IsMainDevice = True
            tempDevice.PortName = ComPort
            tempDevice.BaudRate = BaudRate
            tempDevice.Timeout = Timeout
            tempDevice.TimeBetweenTwoCommands = TimeBetweenTwoCommands
            tempDevice.CheckTime = True
            deviceList.Add(tempDevice)
            CheckPathVar = CheckPath
            CreateRsObject(deviceList)
        End Sub

        Sub New(Device As RsDevice, CheckPath As String)
            Dim deviceList As New RsDeviceList
            deviceList.Add(Device)
            CheckPathVar = CheckPath
            CreateRsObject(deviceList)
        End Sub

        Sub New(DeviceList As RsDeviceList, CheckPath As String)
            CheckPathVar = CheckPath
            CreateRsObject(DeviceList)
        End Sub

        ''' <summary>
        ''' Resets state, validates every address and loads the check file. An address must be 1 to
        ''' 3 digits: "7" and "123" pass, "1234" fails on length and "1a" fails the digit test. A
        ''' bad address records ERROR_ADDRESS and returns at once, so the check file, retry limit
        ''' and Crc32Object are not set up. A check-file failure is recorded but construction
        ''' continues.
        ''' </summary>
        Private Sub CreateRsObject(ListOfDevice As RsDeviceList)
            ErrorVar = enError.NONE
            CommunicationStatusVar = enCommunicationStatus.NONE
            ListOfRsErrorsVar = New List(Of RsErrorObject)

            ListOfRsDeviceVar = ListOfDevice

            Dim i, j As Integer
            Dim checkPathFile As String
            For i = 0 To ListOfRsDeviceVar.Count - 1
                If (ListOfRsDeviceVar(i).Address.Length > 3 Or ListOfRsDeviceVar(i).Address.Length < 1) Then
                    Error_WrongDataToStringVar = ListOfRsDeviceVar(i).Address
                    ErrorVar = enError.ERROR_ADDRESS
                    ' Status is still NONE here, so the handler only raises ErrorCommunication
                    ' without retrying; the cause stays readable in ErrorValue and
                    ' Error_WrongDataToString.
                    CommunicationErrorHandler(True)
                    Return
                End If
                For j = 0 To ListOfRsDeviceVar(i).Address.Length - 1
                    If Not Char.IsDigit(ListOfRsDeviceVar(i).Address.Chars(j)) Then
                        Error_WrongDataToStringVar = ListOfRsDeviceVar(i).Address
                        ErrorVar = enError.ERROR_ADDRESS
                        CommunicationErrorHandler(True)
                        Return
                    End If
                Next
            Next

            ' The derived loader returns False when the file cannot be used; the combined path
            ' then becomes the reported wrong data.
            If Not CreateCheckCommand() Then
                checkPathFile = IO.Path.Combine(CheckPathVar, CHECK_FILE)
                Error_WrongDataToStringVar = checkPathFile
                ErrorVar = enError.ERROR_FILE_CHECK
                CommunicationErrorHandler(True)
            End If

            MaxNumberOfRetryVar = 3
            NumOfRetry = 0

            Crc32Object = New Crc32
        End Sub

        ''' <summary>
        ''' Loads the check definitions from CHECK_FILE inside CheckPathVar through the derived
        ''' overload.
        ''' </summary>
        Protected Function CreateCheckCommand() As Boolean
            Dim checkPathFile As String = IO.Path.Combine(CheckPathVar, CHECK_FILE)
            Return CreateCheckCommand(checkPathFile)
        End Function

        ''' <summary>
        ''' Central failure path. With status NONE nothing has been sent, so it raises
        ''' ErrorCommunication at once. Otherwise it counts the failure, and while the count stays
        ''' below MaxNumberOfRetry and Retry is True, it reopens the port after an open error or
        ''' resends StringToSend. Once the limit is reached, or when Retry is False, it resets the
        ''' count and raises the event. With the default limit of 3, the first two failures retry
        ''' and the third raises.
        ''' </summary>
        Protected Sub CommunicationErrorHandler(Optional Retry As Boolean = True)
            If CommunicationStatusVar = enCommunicationStatus.NONE Then
                NumOfRetry = 0
                RaiseEvent ErrorCommunication()
            Else
                NumOfRetry += 1
                If (NumOfRetry < MaxNumberOfRetryVar) And (Retry) Then
                    ' Errors of the failed attempt are dropped before retrying, so ListOfRsErrors
                    ' keeps them only when the event is finally raised.
                    ListOfRsErrorsVar.Clear()
                    If (ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.ERROR_OPEN_PORT) Then
                        ListOfRsDeviceVar.Item(DeviceInUse).InitializeComm()
                    ElseIf (Not (ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.ERROR_CLOSING_PORT) And (Not (StringToSend Is Nothing) AndAlso StringToSend.Length > 0)) Then
                        ResendLastcommand()
                    End If
                Else
                    NumOfRetry = 0
                    RaiseEvent ErrorCommunication()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Marks both the public status and the device status as SEND_COMMAND before sending; the
        ''' worker loop reacts to the device's SEND_COMMAND state by reading the answer.
        ''' </summary>
        Private Sub ResendLastcommand()
            CommunicationStatusVar = enCommunicationStatus.SEND_COMMAND
            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.SEND_COMMAND
            ListOfRsDeviceVar.Item(DeviceInUse).SendCommand(StringToSend)
        End Sub

        ''' <summary>
        ''' Sends a non-empty frame to DeviceInUse. An empty frame sets ERROR_COMMAND_SEND and calls
        ''' the handler with Retry False; because the status is now COMMUNICATION_ERROR, the handler
        ''' counts the failure and raises ErrorCommunication straight away. Unlike
        ''' ResendLastcommand, this method does not set the device's internal status.
        ''' </summary>
        Protected Function Send(StringToSend As String) As Boolean
            If StringToSend.Length > 0 Then
                CommunicationStatusVar = enCommunicationStatus.SEND_COMMAND
                If MsgBoxOnSendCommandVar Then MsgBox("Sending " + StringToSend)
                ListOfRsDeviceVar.Item(DeviceInUse).SendCommand(StringToSend)
                Return True
            Else
                ErrorVar = enError.ERROR_COMMAND_SEND
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                CommunicationErrorHandler(False)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Checks one value against the type code, length and flags of an RsValues descriptor. On
        ''' failure it adds one RsErrorObject with the name, error type and value, then returns
        ''' False. An empty value passes unless it is mandatory. A leading '#' marks a manual value,
        ''' which is rejected unless allowed and otherwise stripped before the type check. Any
        ''' exception is recorded as FORMAT_ERROR.
        ''' </summary>
        Protected Function VerifyFormatValue(Value As String, CheckValue As RsValues) As Boolean
            Try

                Dim rsError As RsErrorObject
                rsError = New RsErrorObject
                Dim manualValue As Boolean = False

                If Value.Length = 0 Then
                    If CheckValue.IsMandatoryValue Then
                        rsError.Name = CheckValue.NameValue
                        rsError.ErrorType = RsErrorObject.enErrorType.MISSING_MANDATORY_VALUE
                        rsError.Value = Value
                        ListOfRsErrorsVar.Add(rsError)
                        Return False
                    Else
                        Return True
                    End If
                ElseIf Value(0) = "#"c Then
                    If Not CheckValue.IsManualValue Then
                        rsError.Name = CheckValue.NameValue
                        rsError.ErrorType = RsErrorObject.enErrorType.NO_MANUAL_VALUE
                        rsError.Value = Value
                        ListOfRsErrorsVar.Add(rsError)
                        Return False
                    Else
                        Value = Value.Substring(1)
                    End If
                End If

                Select Case CheckValue.TypeValue
                    Case "C"c
                        ' A failed Match has length 0, and a successful anchored match has exactly
                        ' NumCharacterValue characters, so the test passes only for exactly that
                        ' many letters.
                        If Regex.Match(Value, "^[a-zA-Z]{" + CheckValue.NumCharacterValue.ToString() + "}$").Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "D"c
                        If Regex.Match(Value, RegexDateValueString).Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "E"c
                        If Regex.Match(Value, RegexETypeValueString).Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "F"c
                        ' Accepts letters, digits, space, some punctuation and accented lowercase
                        ' vowels, exactly NumCharacterValue of them.
                        If Regex.Match(Value, "^[a-zA-Z0-9\x20\,'/.()&\-àéèìòù]{" & CheckValue.NumCharacterValue & "}$").Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "G"c
                        ' Each character becomes one byte; Convert.ToByte throws for characters
                        ' above 255, which ends in the catch below as FORMAT_ERROR.
                        Dim byteSequence(Value.Length - 1) As Byte
                        Dim i As Integer
                        For i = 0 To Value.Length - 1
                            byteSequence(i) = Convert.ToByte(Value(i))
                        Next
                        Dim LogicBinary As New BitArray(byteSequence)
                        ' A BitArray built from bytes has 8 bits per byte, so NumCharacterValue
                        ' counts bits here: a 2-character value passes only when it is 16.
                        If LogicBinary.Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "J"c
                        Dim byteSequence(Value.Length - 1) As Byte
                        Dim i, j, k As Integer
                        For i = 0 To Value.Length - 1
                            byteSequence(i) = Convert.ToByte(Value(i))
                        Next
                        ' Each character must be 128 + 2^k for k from 0 to 6, i.e. 129, 130, 132 …
                        ' 192. For 132 the inner loop exits at k = 2; a byte that matches no k
                        ' leaves k at 7 after the loop and fails.
                        Dim Temp As Double = 2 ^ 7
                        For j = 0 To byteSequence.Length - 1
                            For k = 0 To 6
                                If byteSequence(j) = Temp + 2 ^ k Then
                                    Exit For
                                End If
                            Next
                            If k = 7 Then
                                rsError.Name = CheckValue.NameValue
                                rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                                rsError.Value = Value
                                ListOfRsErrorsVar.Add(rsError)
                                Return False
                            End If
                        Next
                        Dim LogicBinary As New BitArray(byteSequence)
                        ' Same bit-count rule as "G": 8 bits per character.
                        If LogicBinary.Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "H"c
                        If Regex.Match(Value, RegexHourValueString).Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "I"c
                        ' Uppercase hexadecimal only, so lowercase a-f fail.
                        If Regex.Match(Value, "^[0-9A-F]{" + CheckValue.NumCharacterValue.ToString() + "}$").Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "M"c
                        If Regex.Match(Value, "^[0-9]{" + CheckValue.NumCharacterValue.ToString() + "}$").Length <> CheckValue.NumCharacterValue Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "N"c
                        ' Whole numbers allow 1 to NumCharacterValue digits; with 4, "7" and
                        ' "1234" pass and "12345" fails.
                        If CheckValue.NumDecimalCharacterValue = 0 Then
                            If Regex.Match(Value, RegexNumberValueStringWithoutDimension + CheckValue.NumCharacterValue.ToString() + "}$").Length = 0 Then
                                rsError.Name = CheckValue.NameValue
                                rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                                rsError.Value = Value
                                ListOfRsErrorsVar.Add(rsError)
                                Return False
                            End If
                        Else
                            ' The dot counts toward NumCharacterValue: with 6 in total and 2
                            ' decimals the pattern is ^\d{1,3}\.\d{2}$, so "123.45" passes and
                            ' "1234.5" fails.
                            If Regex.Match(Value, RegexNumberValueStringWithoutDimension + (CheckValue.NumCharacterValue - CheckValue.NumDecimalCharacterValue - 1).ToString() + RegexDecimalValueStringWithoutDimension + CheckValue.NumDecimalCharacterValue.ToString() + "}$").Length = 0 Then
                                rsError.Name = CheckValue.NameValue
                                rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                                rsError.Value = Value
                                ListOfRsErrorsVar.Add(rsError)
                                Return False
                            End If
                        End If
                        If Not Value.Equals(String.Empty) Then
                            ' Leading zeros are rejected: "012" and "00.5" fail, while "0" and
                            ' "0.50" pass.
                            If ((Value(0) = "0"c) And (Value.Length > 1) AndAlso Char.IsDigit(Value(1))) Then
                                rsError.Name = CheckValue.NameValue
                                rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                                rsError.Value = Value
                                ListOfRsErrorsVar.Add(rsError)
                                Return False
                            End If
                        End If
                    Case "S"c
                        ' Accepts one to NumCharacterValue characters from the allowed set; only a
                        ' failed match (length 0) is an error.
                        If Regex.Match(Value, RegexStringValueStringWithoutDimension + CheckValue.NumCharacterValue.ToString() + "}$").Length = 0 Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "P"c
                        If Not CheckValue.PredefinedListValues.Contains(Value) Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                    Case "Z"c
                        ' Without an end anchor the match covers at most NumCharacterValue
                        ' characters, and comparing it with Value.Length rejects both shorter and
                        ' longer values. With 4, "ab=1" passes, while "ab=12" matches only 4 of
                        ' its 5 characters and fails.
                        If Regex.Match(Value, "^[a-zA-Z0-9=]{" & CheckValue.NumCharacterValue & "}").Length <> Value.Length Then
                            rsError.Name = CheckValue.NameValue
                            rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            rsError.Value = Value
                            ListOfRsErrorsVar.Add(rsError)
                            Return False
                        End If
                End Select
                ' Type codes not handled above are accepted without a format check.
                Return True
            Catch ex As Exception
                Dim rsError As New RsErrorObject
                rsError.Name = CheckValue.NameValue
                rsError.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                rsError.Value = Value
                ListOfRsErrorsVar.Add(rsError)
                Return False
            End Try
        End Function

#Region "Proprieta"
        ''' <summary>
        ''' Returns the list object itself, so its contents change as later checks clear and refill
        ''' it.
        ''' </summary>
        Public ReadOnly Property ListOfRsErrors As List(Of RsErrorObject)
            Get
                Return ListOfRsErrorsVar
            End Get
        End Property

        ''' <summary>
        ''' Values of 1 or less make the first failure raise ErrorCommunication without any retry.
        ''' </summary>
        Public Property MaxNumberOfRetry As Integer
            Get
                Return MaxNumberOfRetryVar
            End Get
            Set(value As Integer)
                MaxNumberOfRetryVar = value
            End Set
        End Property

        Public ReadOnly Property ListOfRsDevice As RsDeviceList
            Get
                Return ListOfRsDeviceVar
            End Get
        End Property

        ''' <summary>
        ''' Se finita la comunicazione ritorna i seguenti errori
        ''' ERROR_OPEN_PORT
        ''' ERROR_COMMAND_NOT_SUPPORTED
        ''' TIMEOUT_ERROR
        ''' ERROR_TYPE
        ''' ERROR_ADDRESS
        ''' ERROR_COMMAND
        ''' </summary>
        Public ReadOnly Property ErrorValue As enError
            Get
                Return ErrorVar
            End Get
        End Property

        Public ReadOnly Property Error_WrongDataToString As String
            Get
                Return Error_WrongDataToStringVar
            End Get
        End Property

        Public ReadOnly Property ArgumentToSend As System.Collections.Specialized.StringCollection
            Get
                Return ArgumentToSendVar
            End Get
        End Property

        Public ReadOnly Property CommunicationStatus As enCommunicationStatus
            Get
                Return CommunicationStatusVar
            End Get
        End Property

        Public ReadOnly Property ReceivedData As System.Collections.Specialized.StringCollection
            Get
                Return ReceivedDataVar
            End Get
        End Property

        ''' <summary>
        ''' Pairs the device type of the last accepted answer with the command it answered, read
        ''' from that device.
        ''' </summary>
        Public ReadOnly Property LastCommandReceived As KeyValuePair(Of String, String)
            Get
                Dim temp As New KeyValuePair(Of String, String)(TypeOfLastCommandReceived, ListOfRsDeviceVar.Item(TypeOfLastCommandReceived).LastCommandReceived)
                Return temp
            End Get
        End Property

        Public ReadOnly Property LastCommandSent As KeyValuePair(Of String, String)
            Get
                Dim temp As New KeyValuePair(Of String, String)(TypeOfLastCommandSent, ListOfRsDeviceVar.Item(TypeOfLastCommandSent).LastCommandSent)
                Return temp
            End Get
        End Property

        Public ReadOnly Property LastArgumentsSent As System.Collections.Specialized.StringCollection
            Get
                Return ListOfRsDeviceVar.Item(TypeOfLastCommandSent).LastArgumentsSent
            End Get
        End Property

        Public Property MsgBoxOnSendCommand As Boolean
            Get
                Return MsgBoxOnSendCommandVar
            End Get
            Set(value As Boolean)
                MsgBoxOnSendCommandVar = value
            End Set
        End Property
#End Region

#Region "Eventi"

        ''' <summary>
        ''' Raised from CommunicationErrorHandler when a failure is not retried; when it comes from
        ''' the worker loop, it runs on the BackgroundWorker's thread.
        ''' </summary>
        Public Event ErrorCommunication()

        ''' <summary>
        ''' Raised from the worker loop after an answer passes all checks, on the BackgroundWorker's
        ''' thread; ReceivedData and LastCommandReceived are already updated when it fires.
        ''' </summary>
        Public Event ReceivedAnswer()

#End Region

#Region "Funzioni Pubbliche"

        ''' <summary>
        ''' Opens the port of one device and starts the shared worker. If an earlier device of
        ''' another type uses the same port name, the port is shared through
        ''' SetSameCommunicationPort, and the method returns without opening it or starting the
        ''' worker. The worker is started even after an open error, but only if it is not already
        ''' busy.
        ''' </summary>
        Public Sub InitializeComm(DeviceType As String)
            DeviceInUse = DeviceType
            Dim i As Integer
            If ListOfRsDeviceVar.Count > 1 Then
                i = ListOfRsDeviceVar.IndexOf(DeviceType)
                For index = 0 To i - 1
                    If Not String.Equals(DeviceInUse, ListOfRsDeviceVar(index).Type) Then
                        If String.Equals(ListOfRsDeviceVar.Item(DeviceType).PortName, ListOfRsDeviceVar(index).PortName) Then
                            CommunicationStatusVar = enCommunicationStatus.OPEN_PORT
                            ListOfRsDeviceVar.SetSameCommunicationPort(index, i)
                            Exit Sub
                        End If
                    End If
                Next
            End If
            ' Open errors are only recorded here; the worker loop does not end on ERROR_OPEN_PORT.
            ListOfRsDeviceVar.Item(DeviceType).InitializeComm()
            If ListOfRsDeviceVar.Item(DeviceType).CommunicationError <> RsDevice.enCommunicationError.NONE Then
                ErrorVar = enError.ERROR_OPEN_PORT
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
            Else
                CommunicationStatusVar = enCommunicationStatus.OPEN_PORT
            End If

            If ThreadReceived Is Nothing Then
                ThreadReceived = New BackgroundWorker
            End If
            If Not (ThreadReceived.IsBusy) Then
                ThreadReceived.RunWorkerAsync()
            End If
        End Sub

        ''' <summary>
        ''' Opens every device in list order, so port sharing is decided against earlier devices,
        ''' and DeviceInUse ends on the last one.
        ''' </summary>
        Public Sub InitializeComm()
            Dim i As Integer
            For i = 0 To ListOfRsDeviceVar.Count - 1
                InitializeComm(ListOfRsDeviceVar(i).Type)
            Next
        End Sub

        ''' <summary>
        ''' Lets the derived class clean up first. It then closes the port, unless an earlier device
        ''' of another type uses the same port, in which case only the status is set. A close error
        ''' raises ErrorCommunication at once because Retry is False. CLOSE_PORT lets the worker
        ''' loop end once IsAllPortClose reports every port closed.
        ''' </summary>
        Public Sub CloseComm(DeviceType As String)
            DeviceInUse = DeviceType
            CloseObject()
            Dim i As Integer
            If ListOfRsDeviceVar.Count > 1 Then
                i = ListOfRsDeviceVar.IndexOf(DeviceType)
                For index = 0 To i - 1
                    If Not String.Equals(DeviceInUse, ListOfRsDeviceVar(index).Type) Then
                        If String.Equals(ListOfRsDeviceVar.Item(DeviceType).PortName, ListOfRsDeviceVar(index).PortName) Then
                            CommunicationStatusVar = enCommunicationStatus.CLOSE_PORT
                            Exit Sub
                        End If
                    End If
                Next
            End If
            ListOfRsDeviceVar.Item(DeviceType).CloseCommunication()
            If ListOfRsDeviceVar.Item(DeviceType).CommunicationError <> RsDevice.enCommunicationError.NONE Then
                ErrorVar = enError.ERROR_CLOSING_PORT
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                CommunicationErrorHandler(False)
            Else
                CommunicationStatusVar = enCommunicationStatus.CLOSE_PORT
            End If
        End Sub

        ''' <summary>
        ''' Closes all devices in order. Before each one it spins, pumping Windows messages through
        ''' DoEvents, while the device named by DeviceInUse is still sending or receiving. After the
        ''' first pass DeviceInUse is the device just closed, because CloseComm(type) reassigns it.
        ''' </summary>
        Public Sub CloseComm()
            Dim i As Integer
            For i = 0 To ListOfRsDeviceVar.Count - 1
                While (True)
                    Application.DoEvents()
                    Console.WriteLine("InClose = " + ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus.ToString)
                    If (ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.SEND_COMMAND) Or (ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.START_DATA_RECEIVED) Then
                        Continue While
                    Else
                        Exit While
                    End If
                End While

                CloseComm(ListOfRsDeviceVar(i).Type)
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Turns the device's low-level error into ErrorVar, puts the device back to WAIT and runs
        ''' the retry logic with Retry True. Device errors not listed leave ErrorVar unchanged. The
        ''' CHECKSUM_ERROR entry added here is cleared again if the handler retries.
        ''' </summary>
        Private Sub MyCommunicationError()
            Select Case ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError
                Case RsDevice.enCommunicationError.ERROR_CLOSING_PORT
                    ErrorVar = enError.ERROR_CLOSING_PORT
                Case RsDevice.enCommunicationError.ERROR_OPEN_PORT, RsDevice.enCommunicationError.ERROR_PARAMETERS_TO_OPEN_PORT, RsDevice.enCommunicationError.ERROR_INVALID_PORT_NAME, RsDevice.enCommunicationError.INTERNAL_ERROR_PORT
                    ErrorVar = enError.ERROR_OPEN_PORT
                Case RsDevice.enCommunicationError.ERROR_PORT_NOT_OPEN
                    ErrorVar = enError.ERROR_COMM_PORT_NOT_OPEN
                Case RsDevice.enCommunicationError.ERROR_CHECKSUM_RECEIVED_PACKET
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    Dim rsError As New RsErrorObject
                    rsError.ErrorType = RsErrorObject.enErrorType.CHECKSUM_ERROR
                    ListOfRsErrorsVar.Add(rsError)
                Case RsDevice.enCommunicationError.TIMEOUT_ERROR
                    ErrorVar = enError.TIMEOUT_ERROR
            End Select
            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.WAIT
            CommunicationErrorHandler()
        End Sub

        ''' <summary>
        ''' Accepts a verified frame. If the header or VerifyAnswer check fails, it returns the
        ''' device to WAIT and retries. On success it resets the retry count and error, copies the
        ''' sent command to LastCommandReceived and raises ReceivedAnswer.
        ''' </summary>
        Private Sub MyAnswerReceived()
            If (ReceivedDataVar Is Nothing) Then
                ReceivedDataVar = New Specialized.StringCollection
            Else
                ReceivedDataVar.Clear()
            End If

            If Not VerifyAllAnswer() Then
                ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.WAIT
                CommunicationErrorHandler()
                Exit Sub
            End If

            CommunicationStatusVar = enCommunicationStatus.RECEIVED_DATA
            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.DATA_RECEIVED
            NumOfRetry = 0
            ErrorVar = enError.NONE
            ListOfRsDeviceVar.Item(DeviceInUse).LastCommandReceived = ListOfRsDeviceVar.Item(DeviceInUse).LastCommandSent
            TypeOfLastCommandReceived = TypeOfLastCommandSent
            RaiseEvent ReceivedAnswer()
        End Sub

        ''' <summary>
        ''' Answer fields are: 0 device type, 1 address, 2 echoed command, then data. For
        ''' DeviceInUse "AB", address "12" and last command "Version", the fields "AB", "12",
        ''' "Version", "1.0" give ReceivedData {"1.0"}, and then the derived VerifyAnswer decides.
        ''' Comparisons are exact, so an answer address "012" does not match "12". Fewer than three
        ''' fields make the collection throw ArgumentOutOfRangeException, which WaitAnswer catches
        ''' as an ArgumentException.
        ''' </summary>
        Private Function VerifyAllAnswer() As Boolean
            ListOfRsErrorsVar.Clear()
            Dim Index As Integer = 0
            If Not String.Equals(DeviceInUse, ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(Index)) Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.ERROR_TYPE
                Error_WrongDataToStringVar = ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(Index)
                Return False
            End If
            Index += 1
            If Not String.Equals(ListOfRsDeviceVar.Item(DeviceInUse).Address, ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(Index)) Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.ERROR_ADDRESS
                Error_WrongDataToStringVar = ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(Index)
                Return False
            End If

            Index += 1
            If Not String.Equals(ListOfRsDeviceVar.Item(DeviceInUse).LastCommandSent, ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(Index)) Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.ERROR_COMMAND
                Error_WrongDataToStringVar = ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(Index)
                Return False
            End If

            For i = 3 To ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments.Count - 1
                ReceivedDataVar.Add(ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments(i))
            Next

            Return VerifyAnswer()

        End Function

        ''' <summary>
        ''' Worker loop, polling about every 100 ms and driven by the device's internal status.
        ''' SEND_COMMAND triggers one read of the whole answer. A read exception becomes
        ''' EXCEPTION_IN_READ; the next pass turns that into COMMUNICATION_ERROR, and the pass after
        ''' hands it to MyCommunicationError for retry. WAIT does nothing, and unknown states sleep
        ''' an extra 100 ms.
        ''' </summary>
        Private Sub WaitAnswer()
            Dim result As Boolean = False
            Do
                Console.WriteLine(ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus.ToString)
                Select Case ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus
                    Case RsDevice.enInternalCommunicationStatus.SEND_COMMAND
                        Try
                            ' Marked before reading, so CloseComm() keeps waiting while the answer
                            ' is being read.
                            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.START_DATA_RECEIVED
                            If ListOfRsDeviceVar.Item(DeviceInUse).LastCommandSent = PW Then
                                ' The PW command gets PW_TIMEOUT * 1000 = 45000; every other
                                ' command uses the device's Timeout.
                                ListOfRsDeviceVar.Item(DeviceInUse).CommObject.ReadTimeout = PW_TIMEOUT * 1000
                            Else
                                ListOfRsDeviceVar.Item(DeviceInUse).CommObject.ReadTimeout = ListOfRsDeviceVar.Item(DeviceInUse).Timeout
                            End If
                            Dim AnswerReceived As String
                            AnswerReceived = ListOfRsDeviceVar.Item(DeviceInUse).ReadToEnd()
                            If VerifyAnswerReceived(AnswerReceived) Then
                                MyAnswerReceived()
                            End If
                        Catch ex As ArgumentException
                            ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.TIMEOUT_ERROR
                            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.EXCEPTION_IN_READ
                        Catch ex As InvalidOperationException
                            ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.TIMEOUT_ERROR
                            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.EXCEPTION_IN_READ
                        Catch ex As TimeoutException
                            If ListOfRsDeviceVar.Item(DeviceInUse).ResetTimeoutAutomatically Then
                                ListOfRsDeviceVar.Item(DeviceInUse).CommObject.ReadTimeout = 10000
                            End If
                            Try
                                ListOfRsDeviceVar.Item(DeviceInUse).ReadToEnd()
                            Catch ex_1 As Exception

                            End Try
                            ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.TIMEOUT_ERROR
                            ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.EXCEPTION_IN_READ
                        End Try
                    Case RsDevice.enInternalCommunicationStatus.EXCEPTION_IN_READ
                        ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.COMMUNICATION_ERROR
                    Case RsDevice.enInternalCommunicationStatus.EXCEPTION_IN_SEND_COMMAND
                        ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.COMMUNICATION_ERROR
                    Case RsDevice.enInternalCommunicationStatus.COMMUNICATION_ERROR
                        ' Public status becomes COMMUNICATION_ERROR except for port-level open
                        ' errors; the device is reset to WAIT before the retry logic may set
                        ' SEND_COMMAND again.
                        If Not (ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.INTERNAL_ERROR_PORT) And Not (ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.ERROR_OPEN_PORT) Then
                            CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                        End If
                        ListOfRsDeviceVar.Item(DeviceInUse).InternalCommunicationStatus = RsDevice.enInternalCommunicationStatus.WAIT
                        MyCommunicationError()
                    Case RsDevice.enInternalCommunicationStatus.WAIT

                    Case Else
                        Threading.Thread.Sleep(100)
                End Select
                Threading.Thread.Sleep(100)
                ' Only a communication error other than an open error, or a close, lets the loop
                ' ask whether every port is closed; the loop ends only when that check returns
                ' True.
                If (((CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR) And Not ErrorVar = enError.ERROR_OPEN_PORT) Or (CommunicationStatusVar = enCommunicationStatus.CLOSE_PORT)) Then
                    result = ListOfRsDeviceVar.IsAllPortClose()
                End If

            Loop Until result
            Console.WriteLine("Esco dal loop di attesa della risposta")
        End Sub

        ''' <summary>
        ''' Validates and splits a raw frame: a first character with code 2, fields separated by
        ''' ETB, then a two-character checksum that RsUtility.ComputeCheckSum must reproduce from
        ''' everything before it, start character included. A wrong start character is reported as
        ''' TIMEOUT_ERROR and a checksum mismatch as ERROR_CHECKSUM_RECEIVED_PACKET; both go through
        ''' MyCommunicationError, which may already resend.
        ''' </summary>
        Private Function VerifyAnswerReceived(AnswerReceived As String) As Boolean
            If AnswerReceived(0) <> Convert.ToChar(2) Then
                ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.TIMEOUT_ERROR
                MyCommunicationError()
                Return False
            End If

            Dim Check As String
            Dim CheckSum As String
            Check = AnswerReceived.Substring(AnswerReceived.Length - 2)
            CheckSum = RsUtility.ComputeCheckSum(AnswerReceived.Substring(0, AnswerReceived.Length - 2))
            If Check <> CheckSum Then
                ListOfRsDeviceVar.Item(DeviceInUse).CommunicationError = RsDevice.enCommunicationError.ERROR_CHECKSUM_RECEIVED_PACKET
                MyCommunicationError()
                Return False
            End If

            ' Removes the checksum and then the start character, leaving only the ETB-separated
            ' fields.
            AnswerReceived = AnswerReceived.Remove(AnswerReceived.Length - 2)
            Dim CR As Char() = {ETB}
            AnswerReceived = AnswerReceived.Remove(0, 1)

            ' For example, "AB", ETB, "12", ETB, "Version" splits into three fields; a trailing
            ' ETB would add an empty last field.
            Dim AnswerReceivedArgument As String() = AnswerReceived.Split(CR)
            ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments = New Specialized.StringCollection
            For Index = 0 To AnswerReceivedArgument.Length - 1
                ListOfRsDeviceVar.Item(DeviceInUse).AnswerArguments.Add(AnswerReceivedArgument(Index))
            Next

            Return True
        End Function

        ''' <summary>
        ''' Runs on the BackgroundWorker's thread, so events raised by WaitAnswer reach their
        ''' handlers there.
        ''' </summary>
        Private Sub ThreadReceived_DoWork(sender As Object, e As DoWorkEventArgs) Handles ThreadReceived.DoWork
            WaitAnswer()
        End Sub

        ''' <summary>
        ''' Loads the check definitions from the given file; returning False makes construction
        ''' record ERROR_FILE_CHECK with that path.
        ''' </summary>
        Protected MustOverride Function CreateCheckCommand(FileNameForCheck As String) As Boolean

        ''' <summary>
        ''' Called by CloseComm(type) before the port is checked for sharing and closed.
        ''' </summary>
        Protected MustOverride Sub CloseObject()

        ''' <summary>
        ''' Device-specific check, run after the type, address and command fields match and
        ''' ReceivedData is filled; returning False sends the exchange to the retry logic.
        ''' </summary>
        Protected MustOverride Function VerifyAnswer() As Boolean

    End Class
End Namespace
