Namespace LorraNix
    ''' <summary>
    ''' Drives RSE devices through the base communication class. CreateCheckCommand builds the table
    ''' of allowed commands from a configuration file. SendCommand matches a command against that
    ''' table, then frames and sends it. VerifyAnswer checks each reply against the matched
    ''' command's value definitions, section references or a partial file check.
    ''' </summary>
    <CLSCompliant(True)> Public Class RsConEsito
        Inherits RsEsitoObject

        ''' <summary>
        ''' Key in the "RSE" section whose value is the comma-separated list of command names, for
        ''' example "AB,CD". Each name is then looked up as sections starting with "RSE_" plus that
        ''' name.
        ''' </summary>
        Private Const COMMANDRSE As String = "CommandRse"
        Private Const AC2 As String = ".ac2"
        ''' <summary>
        ''' Third dash-separated part of a section reference that selects the equality check: the
        ''' reply must match the section that was sent. Any other third part selects the file check.
        ''' </summary>
        Private Const UGUALE As String = "UGUALE"
        ''' <summary>
        ''' A reply whose first field is this marker, to an "SS" command, is handled by its own
        ''' branch in VerifyAnswer before any value definition is looked at.
        ''' </summary>
        Private Const ND As String = "ND"
        ''' <summary>
        ''' Serves several roles: the prefix a configuration section must have to be kept, the name
        ''' of the main section holding the command list, the key used to read CheckList, and the
        ''' DeviceType given to every device entry.
        ''' </summary>
        Private Const RSE As String = "RSE"
        ''' <summary>
        ''' A section reference is a name of two or more letters, digits or underscores, a dash,
        ''' three letters or digits, a dash and four to six capital letters. For example
        ''' "Sez_1-ac2-UGUALE" gives section "Sez_1", extension "ac2" and the equality check, while
        ''' "Sez_1-ac2-FILE" gives the file check.
        ''' </summary>
        Private Const RegexCheckSectionString As String = "^[A-Za-z0-9_]{2,}[-][A-Za-z0-9]{3}[-][A-Z]{4,6}$"
        ''' <summary>
        ''' Second-field values of an "ND" reply to "SS" that are valid only when the reply has
        ''' exactly two fields, with no counters after them.
        ''' </summary>
        Private DatiNonDisponibili() As String = New String() {"NonGestiti", _
                                                                "ControlloAccettazione", _
                                                                "MisuraInCorso", _
                                                                "ProvaTerminata", _
                                                                "ValoreAzzerati"}
        ''' <summary>
        ''' Second-field value of an "ND" reply to "SS" that requires exactly four fields. The third
        ''' field must be a numeric counter and the fourth is either empty or another counter.
        ''' </summary>
        Private Const ScattoFoto As String = "ScattoFoto"

        ''' <summary>
        ''' Base name of the check file. The three-character extension from the matched section
        ''' reference is appended, for example "Checks" &amp; "." &amp; "ac2" gives "Checks.ac2".
        ''' </summary>
        Private CheckSectionsFileNameVar As String
        ''' <summary>
        ''' Text between the first "[" and the first "]" of the last argument built by
        ''' CreateCommand. It is empty when there are no brackets. VerifyAnswer uses it to pick
        ''' which section reference applies.
        ''' </summary>
        Private NameSectionInTest As String
        ''' <summary>
        ''' Argument string of the last command whose Send succeeded. The equality check compares
        ''' the reply against it.
        ''' </summary>
        Private SectionSent As String

        ''' <summary>
        ''' Passed unchanged, together with OtherCheckFilePathVar, to every partial file check built
        ''' in VerifyAnswer.
        ''' </summary>
        Private MctcFileNameVar As String
        Private OtherCheckFilePathVar As String

        ''' <summary>
        ''' Errors from the most recent failed file check. It is replaced by a fresh list each time
        ''' a file check runs, so it never accumulates across replies, and it is Nothing until the
        ''' first one.
        ''' </summary>
        Private FileErrorCodeVar As List(Of JalbeTra.CyreZo.TTErrorClass)

        ''' <summary>
        ''' Assigned to the file check's FileName before ReadAndCheck in both the plain and the
        ''' protected reply paths.
        ''' </summary>
        Private FileResultNameVar As String

#Region " COSTRUTTORI "


        ''' <summary>
        ''' Builds the base object from a device type, an address and serial port settings. It then
        ''' stores the three file locations that are only read when a file check is built.
        ''' </summary>
        Public Sub New(ByVal TypeValue As String, _
                        ByVal AddressValue As String, _
                        ByVal CheckRsPath As String, _
                        ByVal VersionValue As String, _
                        ByVal CheckSectionsFileName As String, _
                        ByVal MctcFileName As String, _
                        ByVal OtherCheckFilePath As String, _
                        ByVal ComPort As String, _
                        ByVal BaudRate As Integer, _
                        ByVal Timeout As Integer)

            MyBase.New(TypeValue, _
                          AddressValue, _
                          CheckRsPath, _
                          VersionValue, _
                          ComPort, _
                          BaudRate, _
                          Timeout)

            CheckSectionsFileNameVar = CheckSectionsFileName
            MctcFileNameVar = MctcFileName
            OtherCheckFilePathVar = OtherCheckFilePath

        End Sub


        ''' <summary>
        ''' Costruttore della classe
        ''' </summary>
        Public Sub New(ByVal Device As RsDevice, _
                        ByVal CheckRsPath As String, _
                        ByVal VersionValue As String, _
                        ByVal CheckSectionsFileName As String, _
                        ByVal MctcFileName As String, _
                        ByVal OtherCheckFilePath As String)

            ' Same as the other constructors for this class's own state. Only the device and the
            ' path of the check file reach the base class here.
            MyBase.New(Device, _
                            CheckRsPath)

            CheckSectionsFileNameVar = CheckSectionsFileName
            MctcFileNameVar = MctcFileName
            OtherCheckFilePathVar = OtherCheckFilePath

        End Sub


        ''' <summary>
        ''' Costruttore della classe
        ''' </summary>
        Public Sub New(ByVal DeviceList As RsDeviceList, _
                               ByVal CheckRsPath As String, _
                               ByVal VersionValue As String, _
                               ByVal CheckSectionsFileName As String, _
                               ByVal MctcFileName As String, _
                               ByVal OtherCheckFilePath As String)

            ' Takes a whole list of devices. CreateCheckCommand later walks ListOfRsDeviceVar to
            ' build a frame prefix for each one.
            MyBase.New(DeviceList, _
                            CheckRsPath)

            CheckSectionsFileNameVar = CheckSectionsFileName
            MctcFileNameVar = MctcFileName
            OtherCheckFilePathVar = OtherCheckFilePath

        End Sub
#End Region


#Region " PROPERTY "

        ''' <summary>
        ''' Read after a failed reply to see the raw file-check errors behind the RsErrorObject
        ''' entries added to ListOfRsErrorsVar.
        ''' </summary>
        Public Property FileErrorCode() As List(Of JalbeTra.CyreZo.TTErrorClass)
            Get
                Return FileErrorCodeVar
            End Get
            Set(ByVal Value As List(Of JalbeTra.CyreZo.TTErrorClass))
                FileErrorCodeVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Must be set before a reply that triggers a file check arrives, since VerifyAnswer copies
        ''' it into the check at that moment.
        ''' </summary>
        Public Property FileResultName() As String
            Get
                Return FileResultNameVar
            End Get
            Set(ByVal Value As String)
                FileResultNameVar = Value
            End Set
        End Property


#End Region

#Region " METODI "

        ''' <summary>
        ''' Parses the configuration into CheckList: for each device it keeps the RSE sections,
        ''' loads the predefined value lists, and reads the command names from the "RSE" section.
        ''' Each command becomes one Command per matching "RSE_&lt;command&gt;&lt;argument&gt;"
        ''' section. Afterwards every device reached gets its frame prefix. Any configuration error
        ''' returns False.
        ''' </summary>
        Protected Overrides Function CreateCheckCommand(ByVal FileNameForCheck As String) As Boolean
            Dim RetValue As Boolean
            ' If the file cannot be read cleanly, the method returns before CheckList is replaced,
            ' so the previous table stays in use.
            Dim FileContent As New CyreZo.TTConfigurationFile(FileNameForCheck)
            FileContent.ReadFromFile()
            If FileContent.ContainsErrorsOrWarnings Then
                Return False
            End If
            RetValue = True
            ' The table is rebuilt from scratch on every call, so entries from an earlier
            ' configuration are dropped.
            CheckList = New RsCheckList
            Dim NumDevice As Integer = 0

            'Lista delle sezioni che comincino con RSE
            For NumDevice = 0 To ListOfRsDeviceVar.Count - 1
                ' The section list is read again for each device because the loop below removes
                ' entries from it in place.
                Dim ListOfSections As Specialized.StringCollection = FileContent.GetSections
                Dim NumSection As Integer
                ' Walks backwards so that RemoveAt does not shift unvisited items and skip one.
                For NumSection = ListOfSections.Count - 1 To 0 Step -1
                    If Not ListOfSections(NumSection).StartsWith(RSE) Then
                        ListOfSections.RemoveAt(NumSection)
                    End If
                Next

                ' A device with no RSE section adds nothing to CheckList. It still gets its frame
                ' prefix below.
                If ListOfSections.Count > 0 Then
                    Dim PredefinedListOfValuesDictionary As New Dictionary(Of String, Specialized.StringCollection)
                    Dim Separators(0) As Char
                    Dim PredefinedValues As Specialized.StringCollection
                    ' Each key of "RSE_Predefined" names a value as command, argument, underscore
                    ' and value name. Its value is a dash-separated list, so "1-2-3" becomes the
                    ' three entries "1", "2" and "3".
                    If ListOfSections.Contains("RSE_Predefined") Then
                        PredefinedValues = FileContent("RSE_Predefined")
                        Separators(0) = "-"
                        For Cont As Integer = 0 To PredefinedValues.Count - 1
                            Dim RawValueString As String = FileContent("RSE_Predefined", PredefinedValues(Cont))
                            Dim SplittedValue() As String = RawValueString.Split(Separators)
                            Dim ListOfPredefinedValues As New Specialized.StringCollection
                            For IndexList As Integer = 0 To SplittedValue.Length - 1
                                ListOfPredefinedValues.Add(SplittedValue(IndexList))
                            Next
                            PredefinedListOfValuesDictionary.Add(PredefinedValues(Cont), ListOfPredefinedValues)
                        Next
                    End If

                    ' Entry that keys this device's commands in CheckList. Its type is always RSE
                    ' and its address comes from the device.
                    Dim LocalDevice As New Device
                    LocalDevice.DeviceType = RSE
                    LocalDevice.DeviceAddress = ListOfRsDeviceVar(NumDevice).Address
                    ' The exact section "RSE" is mandatory. Without it the build fails, and the
                    ' device loop ends before this device or any later one gets a frame prefix.
                    Dim IndexOfMainDevice As Integer = ListOfSections.IndexOf(RSE)
                    If IndexOfMainDevice = -1 Then
                        RetValue = False
                        Exit For
                    Else
                        Dim ActualCommand As String = FileContent(RSE, COMMANDRSE)
                        If FileContent.ContainsErrorsOrWarnings Then
                            RetValue = False
                            Exit For
                        End If
                        Dim ActualRSE As New RsCommands
                        Dim SplittedCommand() As String
                        Separators(0) = ","
                        ' The single-character Separators array is shared by every Split in this
                        ' method, so its character is reset before each use.
                        SplittedCommand = ActualCommand.Split(Separators)
                        For NumCommand As Integer = 0 To SplittedCommand.Length - 1
                            ' A section belongs to the command when its name starts with "RSE_"
                            ' plus the command, and whatever follows is the argument. For command
                            ' "AB", section "RSE_AB1" gives argument "1", and "RSE_AB" gives an
                            ' empty one.
                            For Cont As Integer = 0 To ListOfSections.Count - 1
                                'Leggi quali versioni comprende il comando considerato del check
                                'e quali valori vengono utilizzati
                                If ListOfSections(Cont).StartsWith("RSE_" & SplittedCommand(NumCommand)) Then
                                    Dim Argument As String = String.Empty
                                    Argument = ListOfSections(Cont).Replace("RSE_" & SplittedCommand(NumCommand), String.Empty)

                                    Dim RSECommand As New Command
                                    RSECommand.CommandName = SplittedCommand(NumCommand)
                                    ' The protected flag is true only for the exact value "Y". Any
                                    ' other text, including an empty value, leaves the command
                                    ' unprotected.
                                    Dim InfoValue As String = FileContent(ListOfSections(Cont), PROTECTED_CMD)
                                    If FileContent.ContainsErrorsOrWarnings Then
                                        RetValue = False
                                        ' This leaves only the section loop. The False result then
                                        ' ends the command loop and the device loop through the
                                        ' checks further down.
                                        Exit For
                                    End If
                                    If String.Equals(InfoValue, "Y") Then
                                        RSECommand.isProtectedCommand = True
                                    Else
                                        RSECommand.isProtectedCommand = False
                                    End If
                                    InfoValue = FileContent(ListOfSections(Cont), VERSION)
                                    If FileContent.ContainsErrorsOrWarnings Then
                                        Return False
                                    End If
                                    Separators(0) = ","
                                    ' The version key is a comma list, and every item is added.
                                    ' VerifyCommandToSend later accepts the command only for a
                                    ' device whose Version is in this list.
                                    Dim SplittedVersion() As String = InfoValue.Split(Separators)
                                    If RSECommand.VersionList Is Nothing Then
                                        RSECommand.VersionList = New Specialized.StringCollection
                                    End If
                                    For Cont1 As Integer = 0 To SplittedVersion.Length - 1
                                        RSECommand.VersionList.Add(SplittedVersion(Cont1))
                                    Next
                                    ' INFO lists, comma-separated, the names of the values this
                                    ' command's reply carries. Each name is also a key in the same
                                    ' section holding that value's description.
                                    InfoValue = FileContent(ListOfSections(Cont), INFO)
                                    If FileContent.ContainsErrorsOrWarnings Then
                                        RetValue = False
                                        Exit For
                                    End If
                                    ' An empty INFO leaves CheckValues empty. VerifyAnswer then
                                    ' expects an empty reply to this command.
                                    If InfoValue.Length > 0 Then
                                        SplittedVersion = InfoValue.Split(Separators)
                                        For Cont1 As Integer = 0 To SplittedVersion.Length - 1
                                            Dim ValueRepresentation As String = FileContent(ListOfSections(Cont), _
                                                                                    SplittedVersion(Cont1))
                                            If FileContent.ContainsErrorsOrWarnings Then
                                                RetValue = False
                                                Exit For
                                            End If
                                            Dim ActualCheckValue As New RsValues
                                            ' A description that the value regular expression
                                            ' matches in full is a plain value. It is read as
                                            ' mandatory flag, type, manual flag, length and
                                            ' decimals, so "1,@N,0,8,2" gives mandatory, protected
                                            ' type N, not manual, 8 characters and 2 decimals.
                                            If System.Text.RegularExpressions.Regex.Match(ValueRepresentation, RegexCheckValueString).Length = ValueRepresentation.Length Then
                                                ActualCheckValue.CheckType = RsValues.enCheckType.VALUE
                                                Dim ArrayOfValueInfo() As String

                                                Separators(0) = ","
                                                ArrayOfValueInfo = ValueRepresentation.Split(Separators)
                                                If ArrayOfValueInfo(0).Chars(0) = CChar("1") Then
                                                    ActualCheckValue.IsMandatoryValue = True
                                                Else
                                                    ActualCheckValue.IsMandatoryValue = False
                                                End If
                                                ' A type starting with "@" marks a protected value.
                                                ' Such a value is only accepted inside a protected
                                                ' command, and otherwise the whole build returns
                                                ' False at once.
                                                If ArrayOfValueInfo(1).StartsWith("@") Then
                                                    If Not RSECommand.isProtectedCommand Then
                                                        Return False
                                                    End If
                                                    ActualCheckValue.IsProtectedValue = True
                                                    ActualCheckValue.TypeValue = ArrayOfValueInfo(1).Chars(1)
                                                Else
                                                    ActualCheckValue.IsProtectedValue = False
                                                    ActualCheckValue.TypeValue = ArrayOfValueInfo(1).Chars(0)
                                                End If

                                                If ArrayOfValueInfo(2).Chars(0) = CChar("1") Then
                                                    ActualCheckValue.IsManualValue = True
                                                Else
                                                    ActualCheckValue.IsManualValue = False
                                                End If
                                                ActualCheckValue.NumCharacterValue = Convert.ToInt32(ArrayOfValueInfo(3))
                                                ActualCheckValue.NumDecimalCharacterValue = Convert.ToInt32(ArrayOfValueInfo(4))
                                                ActualCheckValue.NameValue = SplittedVersion(Cont1)

                                                ' Lookup key built as command, argument, underscore
                                                ' and value name. Command "AB", argument "1" and
                                                ' value "V" give "AB1_V", matching a key written
                                                ' that way in "RSE_Predefined".
                                                Dim ItemToSearchProtected As String = RSECommand.CommandName & Argument & "_" & ActualCheckValue.NameValue
                                                If PredefinedListOfValuesDictionary.ContainsKey(ItemToSearchProtected) Then
                                                    For IndexProtected As Integer = 0 To PredefinedListOfValuesDictionary(ItemToSearchProtected).Count - 1
                                                        ActualCheckValue.PredefinedListValues.Add(PredefinedListOfValuesDictionary(ItemToSearchProtected)(IndexProtected))
                                                    Next
                                                End If
                                                RSECommand.CheckValues.Add(ActualCheckValue)
                                            Else
                                                ' Any other description is treated as a list of
                                                ' section references. Every reference must parse, or
                                                ' the value is dropped and the build fails.
                                                ActualCheckValue.CheckType = RsValues.enCheckType.SECTION
                                                Dim ArrayOfSectionInfo() As String
                                                ArrayOfSectionInfo = ValueRepresentation.Split(Separators)
                                                For IndexArray As Integer = 0 To ArrayOfSectionInfo.Length - 1
                                                    Dim SectionName As String = ArrayOfSectionInfo(IndexArray)
                                                    ' The reference must match the section pattern over
                                                    ' its whole length. Its dash-separated parts then
                                                    ' give the section name, the file extension and the
                                                    ' kind of check.
                                                    If System.Text.RegularExpressions.Regex.Match(SectionName, RegexCheckSectionString).Length = SectionName.Length Then
                                                        Dim SectionStruct As New SectionStruct
                                                        Separators(0) = "-"
                                                        Dim TestSplitName() As String = SectionName.Split(Separators)
                                                        If TestSplitName.Length <> 3 Then
                                                            RetValue = False
                                                            Exit For
                                                        End If
                                                        SectionStruct.Section = TestSplitName(0)
                                                        SectionStruct.FileExtension = TestSplitName(1)
                                                        If String.Equals(TestSplitName(2), UGUALE) Then
                                                            SectionStruct.CheckType = SectionStruct.enCheckType.UGUALE
                                                        Else
                                                            SectionStruct.CheckType = SectionStruct.enCheckType.FILE
                                                        End If
                                                        ActualCheckValue.ListOfPossibleSections.Add(SectionStruct)
                                                    Else
                                                        RetValue = False
                                                        Exit For
                                                    End If
                                                Next

                                                ' The value is added only if every reference in its
                                                ' list parsed, so a command never holds a half-built
                                                ' section value.
                                                If RetValue Then
                                                    RSECommand.CheckValues.Add(ActualCheckValue)
                                                End If
                                            End If
                                        Next
                                        ' A failure inside the value loop ends the section loop as
                                        ' well.
                                        If Not RetValue Then
                                            Exit For
                                        End If
                                    End If

                                    ' The command is added even with no values, provided nothing
                                    ' failed.
                                    If RetValue Then
                                        ActualRSE.Add(RSECommand)
                                    End If
                                    'Necessario in quanto nella stessa sezione ci potrebbe essere più 
                                    'di un comando (se i campi "comment" e "signature" sono uguali)
                                    If String.Equals(ListOfSections(Cont), "RSE_" & RSECommand.CommandName) Then
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not RetValue Then
                                Exit For
                            End If
                        Next
                        If Not RetValue Then
                            Exit For
                        End If
                        ' Only a device whose whole command list parsed gets its table added.
                        CheckList.Add(LocalDevice, ActualRSE)
                    End If
                End If

                ' The prefix holds STX, type, ETB, address and ETB. CreateCommand later appends
                ' the command, its arguments, the checksum and ETX to it.
                Dim GenericCommand As New Text.StringBuilder
                'STX Type[ETB]Address[ETB][CommandString][CommandCRC][ETX] 
                GenericCommand.Append(Convert.ToChar(2))
                GenericCommand.Append(ListOfRsDeviceVar(NumDevice).Type)
                GenericCommand.Append(ETB)
                GenericCommand.Append(ListOfRsDeviceVar(NumDevice).Address)
                GenericCommand.Append(ETB)
                ListOfRsDeviceVar(NumDevice).GenericCommand = GenericCommand.ToString
            Next

            ' The configuration file is closed only on paths that reach the end of the method.
            FileContent.CloseFile()

            Return RetValue

        End Function

        ''' <summary>
        ''' Checks ReceivedDataVar against the entry at IndexCheckList, which VerifyCommandToSend
        ''' must already have set. In order it tests for a NAK, an "ND" reply to "SS", a command
        ''' without values, then the plain or protected checks, adding RsErrorObject entries for the
        ''' problems found.
        ''' </summary>
        Protected Overrides Function VerifyAnswer() As Boolean


            ' A reply made of the single NAK character fails at once and clears the received data.
            If ReceivedDataVar.Count = 1 AndAlso ReceivedDataVar.Item(0) = CStr(NAK) Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.NAK
                ReceivedDataVar.Clear()
                Return False
            End If

            ' The right operand of And is always evaluated, so IndexCheckList must point at a
            ' valid entry here even when the reply has fewer than two fields.
            If ReceivedDataVar.Count > 1 AndAlso String.Equals(ReceivedDataVar.Item(0), ND) And _
                        CheckList(RSE)(IndexCheckList).CommandName.Equals("SS") Then

                ' With four fields, "ND", ScattoFoto, "123" and "" pass. "00123" fails because 123
                ' does not print back as the same text, "abc" fails through the conversion
                ' exception, and 100000 fails the range check.
                If ReceivedDataVar.Item(1) = ScattoFoto Then
                    If ReceivedDataVar.Count > 4 Then
                        Dim ErrorClass As New RsErrorObject
                        ErrorClass.ErrorType = RsErrorObject.enErrorType.TOO_MANY_ARGUMENTS
                        ListOfRsErrorsVar.Add(ErrorClass)
                        Return False
                    ElseIf ReceivedDataVar.Count < 4 Then
                        Dim ErrorClass As New RsErrorObject
                        ErrorClass.ErrorType = RsErrorObject.enErrorType.FEW_ARGUMENTS
                        ListOfRsErrorsVar.Add(ErrorClass)
                        Return False
                    Else
                        Dim Value As Integer
                        Try
                            Value = ReceivedDataVar.Item(2)
                            If Value < 0 Or Value > 99999 Or Not String.Equals(Value.ToString, ReceivedDataVar.Item(2)) Then
                                Dim ErrorClass As New RsErrorObject
                                ErrorClass.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                                ListOfRsErrorsVar.Add(ErrorClass)
                                Return False
                            Else
                                ' The fourth field may be empty. When it is present it must meet
                                ' the same 0 to 99999 round-trip rule as the third.
                                If ReceivedDataVar.Item(3).Length > 0 Then
                                    Value = ReceivedDataVar.Item(3)
                                    If Value < 0 Or Value > 99999 Or Not String.Equals(Value.ToString, ReceivedDataVar.Item(3)) Then
                                        Dim ErrorClass As New RsErrorObject
                                        ErrorClass.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                                        ListOfRsErrorsVar.Add(ErrorClass)
                                        Return False
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Dim ErrorClass As New RsErrorObject
                            ErrorClass.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                            ListOfRsErrorsVar.Add(ErrorClass)
                            Return False
                        End Try
                    End If
                    Return True
                ElseIf Linq.Enumerable.Contains(DatiNonDisponibili, ReceivedDataVar.Item(1)) Then
                    If ReceivedDataVar.Count = 2 Then
                        Return True
                    Else
                        Dim ErrorClass As New RsErrorObject
                        ErrorClass.ErrorType = RsErrorObject.enErrorType.TOO_MANY_ARGUMENTS
                        ListOfRsErrorsVar.Add(ErrorClass)
                        Return False
                    End If
                Else
                    ' Any other second field after "ND" is a format error.
                    Dim ErrorClass As New RsErrorObject
                    ErrorClass.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                    ListOfRsErrorsVar.Add(ErrorClass)
                    Return False
                End If

            End If

            ' A command defined without values is valid only when the reply is empty.
            If CheckList(RSE)(IndexCheckList).CheckValues.Count = 0 Then
                If ReceivedDataVar.Count = 0 Then
                    Return True
                End If
                Dim ErrorClass As New RsErrorObject
                ErrorClass.ErrorType = RsErrorObject.enErrorType.TOO_MANY_ARGUMENTS
                ListOfRsErrorsVar.Add(ErrorClass)
                Return False
            End If

            ' In the plain path, field Cont of the reply is checked against value definition Cont,
            ' in order.
            If Not CheckList(RSE)(IndexCheckList).isProtectedCommand Then
                For Cont As Integer = 0 To CheckList(RSE)(IndexCheckList).CheckValues.Count - 1
                    If CheckList(RSE)(IndexCheckList).CheckValues(Cont).CheckType = RsValues.enCheckType.VALUE Then
                        ' A missing field is recorded and ends the loop. The collected errors are
                        ' turned into the failure result after the loop.
                        If Cont >= ReceivedDataVar.Count Then
                            Dim ErrorClass As New RsErrorObject
                            ErrorClass.ErrorType = RsErrorObject.enErrorType.FEW_ARGUMENTS
                            ListOfRsErrorsVar.Add(ErrorClass)
                            Exit For
                        End If
                        VerifyFormatValue(ReceivedDataVar.Item(Cont), _
                                      CheckList(RSE)(IndexCheckList).CheckValues(Cont))
                    ElseIf CheckList(RSE)(IndexCheckList).CheckValues(Cont).CheckType = RsValues.enCheckType.SECTION Then
                        ' Picks the section reference whose section matches the name sent in
                        ' brackets. An empty Section means none matched, and the reply is rejected
                        ' without recording an error.
                        Dim SectionStruct As SectionStruct = CheckList(RSE)(IndexCheckList).CheckValues(Cont).SectionCheck(NameSectionInTest)

                        If SectionStruct.Section.Length = 0 Then
                            Return False
                        End If
                        Select Case SectionStruct.CheckType
                            Case SectionStruct.enCheckType.UGUALE
                                ' The equality check needs a single field. An exact match with the
                                ' sent argument returns True at once and skips any later values. A
                                ' field that differs but is the same section by SameAs lets the
                                ' loop continue.
                                If ReceivedDataVar.Count = 1 Then
                                    If String.Equals(ReceivedDataVar.Item(0), SectionSent) Then
                                        Return True
                                    Else
                                        If Not New CyreZo.TTSection(ReceivedDataVar.Item(0)).SameAs(SectionSent) Then
                                            CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                                            ErrorVar = enError.ERROR_ANSWER_RECEIVED
                                            Return False
                                        End If

                                    End If

                                Else
                                    Return False
                                End If

                            Case SectionStruct.enCheckType.FILE

                                ' The first reply field is checked against the check file named
                                ' from the base name and the reference's extension, for example
                                ' "Checks.ac2".
                                Dim FileCheck As New CyreZo.TTPartialMCTCFile(ReceivedDataVar.Item(0),
                                                                                 CheckSectionsFileNameVar & "." &
                                                                                 SectionStruct.FileExtension,
                                                                                 MctcFileNameVar, OtherCheckFilePathVar)
                                FileCheck.FileName = FileResultNameVar
                                FileCheck.ReadAndCheck()
                                ' Reset before the result is known, so after a passing check it is
                                ' an empty list.
                                FileErrorCodeVar = New List(Of CyreZo.TTErrorClass)
                                If FileCheck.ContainsErrorsOrWarnings Then
                                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                                    For IndexError As Integer = 0 To FileCheck.ErrorsList.Count - 1
                                        Dim ErrorChecksum As New RsErrorObject
                                        ErrorChecksum.Name = FileCheck.ErrorsList(IndexError).SectionName & " - " & FileCheck.ErrorsList(IndexError).EntryName
                                        ' Each file-check error code maps to one error type, and
                                        ' any code not listed here becomes FORMAT_ERROR.
                                        Select Case FileCheck.ErrorsList(IndexError).ErrorCode
                                            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND
                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.ENTRY_NOT_FOUND
                                            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_REQUIRED
                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.ENTRY_NOT_REQUIRED
                                            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_MANDATORY_VALUE
                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.MISSING_MANDATORY_VALUE
                                            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_NOT_MANUAL_VALUE
                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.NO_MANUAL_VALUE
                                            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED
                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.PERIODIC_CHECK_DATE_EXPIRED
                                            Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED
                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.PERIODIC_CHECK_DATE_NOT_PERMITTED

                                            Case Else

                                                ErrorChecksum.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR

                                        End Select
                                        ' The raw error is kept in FileErrorCodeVar alongside the
                                        ' translated entry, so both lists stay in the same order.
                                        ErrorChecksum.Value = FileCheck.ErrorsList(IndexError).Value
                                        FileErrorCodeVar.Add(FileCheck.ErrorsList(IndexError))
                                        ListOfRsErrorsVar.Add(ErrorChecksum)
                                    Next
                                    FileCheck.CloseFile()
                                    Return False
                                End If
                                FileCheck.CloseFile()
                        End Select
                    End If

                Next
                ' Catches errors recorded inside the loop that did not return directly, such as
                ' missing fields and any added by VerifyFormatValue.
                If ListOfRsErrorsVar.Count > 0 Then
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    ReceivedDataVar.Clear()
                    Return False
                End If
            Else
                'RSE protetto
                Dim ErrorChecksum As New RsErrorObject
                ' In the protected path field 0 is a hex string, and field 1 is an encrypted
                ' section that is decrypted before the section and CRC32 checks.
                Dim Rc4Object As New Rc4
                Dim Chiave As String = String.Empty
                Dim StringToVerify As String = ReceivedDataVar(0)
                ' Field 0 must be all uppercase hex, at least 6 and at most twice the first
                ' value's length in digits. A length of 8 allows up to 16 digits.
                If System.Text.RegularExpressions.Regex.Match(StringToVerify, "^[0-9A-F]{1," & (CheckList(RSE)(IndexCheckList).CheckValues(0).NumCharacterValue * 2).ToString & "}$").Length <> StringToVerify.Length OrElse StringToVerify.Length < 6 Then
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    ErrorChecksum.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                    ErrorChecksum.Value = StringToVerify
                    ErrorChecksum.Name = CheckList(RSE)(IndexCheckList).CheckValues(0).NameValue
                    ListOfRsErrorsVar.Add(ErrorChecksum)
                    ReceivedDataVar.Clear()
                    Return False
                Else
                    ' The first six hex digits become three characters of the key, so "414243"
                    ' gives "ABC". The device's own key is appended after them.
                    For cont As Integer = 0 To 2
                        Chiave &= CStr(Convert.ToChar(Convert.ToInt32(StringToVerify(2 * cont) & StringToVerify(2 * cont + 1), 16)))
                    Next
                    ' Without a device key the reply cannot be decrypted, so this is reported as a
                    ' sending error.
                    If ListOfRsDeviceVar.Item(DeviceInUse).RC4Key Is Nothing OrElse ListOfRsDeviceVar.Item(DeviceInUse).RC4Key.Length = 0 Then
                        CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                        ErrorVar = enError.ERROR_COMMAND_SEND
                        ReceivedDataVar.Clear()
                        ErrorChecksum.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR
                        ErrorChecksum.Value = StringToVerify
                        ErrorChecksum.Name = CheckList(RSE)(IndexCheckList).CheckValues(0).NameValue
                        ListOfRsErrorsVar.Add(ErrorChecksum)
                        Return False
                    End If
                    Chiave &= ListOfRsDeviceVar.Item(DeviceInUse).RC4Key
                    ' The decrypted text overwrites field 1 in place, and the CRC32 check below
                    ' receives the list in that state.
                    ReceivedDataVar(1) = Rc4Object.Decrypt(Chiave, ReceivedDataVar(1))
                    ' The section reference is taken from the second value definition, while the
                    ' first describes the hex field.
                    Dim SectionStruct As SectionStruct = CheckList(RSE)(IndexCheckList).CheckValues(1).SectionCheck(NameSectionInTest)
                    If SectionStruct.Section.Length = 0 Then
                        Return False
                    End If
                    Select Case SectionStruct.CheckType
                        Case SectionStruct.enCheckType.UGUALE
                            ' An exact match returns True before the CRC32 check. A mismatch that
                            ' SameAs still accepts falls through to the CRC32 check.
                            If String.Equals(ReceivedDataVar.Item(1), SectionSent) Then
                                Return True
                            Else
                                If Not New CyreZo.TTSection(ReceivedDataVar.Item(1)).SameAs(SectionSent) Then
                                    Return False
                                End If

                            End If
                        Case SectionStruct.enCheckType.FILE
                            ' Same file check as the plain path, here run on the decrypted field
                            ' 1.
                            Dim FileCheck As New CyreZo.TTPartialMCTCFile(ReceivedDataVar.Item(1), _
                                                                             CheckSectionsFileNameVar & "." & SectionStruct.FileExtension, _
                                                                             MctcFileNameVar, OtherCheckFilePathVar)
                            FileCheck.FileName = FileResultName
                            FileCheck.ReadAndCheck()
                            FileErrorCodeVar = New List(Of CyreZo.TTErrorClass)
                            If FileCheck.ContainsErrorsOrWarnings Then
                                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                                ErrorVar = enError.ERROR_ANSWER_RECEIVED
                                For IndexError As Integer = 0 To FileCheck.ErrorsList.Count - 1
                                    Dim ErrorFile As New RsErrorObject
                                    ErrorFile.Name = FileCheck.ErrorsList(IndexError).SectionName & " - " & FileCheck.ErrorsList(IndexError).EntryName
                                    Select Case FileCheck.ErrorsList(IndexError).ErrorCode
                                        Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND
                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.ENTRY_NOT_FOUND
                                        Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_REQUIRED
                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.ENTRY_NOT_REQUIRED
                                        Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_MANDATORY_VALUE
                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.MISSING_MANDATORY_VALUE
                                        Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_NOT_MANUAL_VALUE
                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.NO_MANUAL_VALUE
                                        Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED
                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.PERIODIC_CHECK_DATE_EXPIRED
                                        Case CyreZo.TTErrorClass.enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED
                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.PERIODIC_CHECK_DATE_NOT_PERMITTED

                                        Case Else

                                            ErrorFile.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR

                                    End Select
                                    ErrorFile.Value = FileCheck.ErrorsList(IndexError).Value
                                    FileErrorCodeVar.Add(FileCheck.ErrorsList(IndexError))
                                    ListOfRsErrorsVar.Add(ErrorFile)
                                Next
                                FileCheck.CloseFile()
                                Return False
                            End If
                            FileCheck.CloseFile()
                    End Select
                    'verifico CRC32
                    If Not Crc32Object.IsCRC32Ok(ReceivedDataVar, RegexITypeValueStringWithoutDimension, Rc4Object, Chiave) Then
                        CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                        ErrorVar = enError.ERROR_ANSWER_RECEIVED
                        ErrorChecksum.ErrorType = RsErrorObject.enErrorType.CRC32_CHECKSUM_ERROR
                        ErrorChecksum.Value = ReceivedDataVar(ReceivedDataVar.Count - 1)
                        ErrorChecksum.Name = CheckList(RSE)(IndexCheckList).CheckValues(0).NameValue
                        ListOfRsErrorsVar.Add(ErrorChecksum)
                        ReceivedDataVar.Clear()
                        Return False
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' The class holds no resources of its own to release.
        ''' </summary>
        Protected Overrides Sub CloseObject()

        End Sub

        ''' <summary>
        ''' Completes a frame from the device's prefix: command, then ETB and the argument if there
        ''' is one, then the checksum and ETX. It also sets NameSectionInTest, so argument "[Sez1]"
        ''' sets it to "Sez1".
        ''' </summary>
        Private Function CreateCommand(ByVal command As String, ByVal ArgumentString As String) As String
            Dim Value As New Text.StringBuilder(Me.ListOfRsDeviceVar.Item(Me.DeviceInUse).GenericCommand)
            Value.Append(command)
            If ArgumentString.Length > 0 Then
                Value.Append(ETB)
                Value.Append(ArgumentString)
                Dim StartCharIndex As Integer = ArgumentString.IndexOf("["c)
                Dim EndCharIndex As Integer = ArgumentString.IndexOf("]"c)
                If Not StartCharIndex = -1 And Not EndCharIndex = -1 Then
                    NameSectionInTest = ArgumentString.Substring(StartCharIndex + 1, EndCharIndex - StartCharIndex - 1)
                Else
                    NameSectionInTest = String.Empty
                End If

            Else
                NameSectionInTest = String.Empty
            End If
            ' The checksum covers every character built so far, including STX, the type, the
            ' address and the ETB separators.
            Dim CheckSum As String = RsUtility.ComputeCheckSum(Value.ToString)
            Value.Append(CheckSum)
            Value.Append(Convert.ToChar(3))
            Return Value.ToString
        End Function

        Private Function VerifyCommandToSend(ByVal CommandToSend As String) As Boolean
            Return VerifyCommandToSend(CommandToSend, String.Empty)
        End Function

        ''' <summary>
        ''' Finds the first CheckList entry with the same name whose versions include the device's
        ''' Version. It must then have no values, a plain value while the argument does not start
        ''' with "[", or a section value naming the bracketed section. Its index is stored in
        ''' IndexCheckList.
        ''' </summary>
        Private Function VerifyCommandToSend(ByVal CommandToSend As String, _
                                             ByVal ArgumentString As String) As Boolean

            IndexCheckList = -1
            ' CheckList(RSE) is read for the loop bound before ContainsKey is tested, so the key
            ' must already exist.
            For Cont As Integer = 0 To CheckList(RSE).Count - 1
                If CheckList.ContainsKey(RSE) AndAlso String.Equals(CommandToSend, CheckList(RSE)(Cont).CommandName) And CheckList(RSE)(Cont).VersionList.Contains(Me.ListOfRsDeviceVar.Item(Me.DeviceInUse).Version) Then
                    If CheckList(RSE)(Cont).CheckValues.Count = 0 Then
                        IndexCheckList = Cont
                        Exit For
                    Else
                        For NumValue As Integer = 0 To CheckList(RSE)(Cont).CheckValues.Count - 1
                            If CheckList(RSE)(Cont).CheckValues(NumValue).CheckType = RsValues.enCheckType.VALUE Then
                                ' An argument starting with "[" skips plain value definitions and
                                ' moves on to the command's next value.
                                If ArgumentString.StartsWith("[") Then
                                    Continue For
                                End If
                                IndexCheckList = Cont
                                Exit For
                            Else
                                ' The brackets are removed so that "[Sez1]rest" is looked up as
                                ' "Sez1".
                                Dim ArgumentWithoutSquare As String
                                If ArgumentString.StartsWith("[") Then
                                    ArgumentWithoutSquare = ArgumentString.Remove(0, 1)
                                Else
                                    ArgumentWithoutSquare = ArgumentString
                                End If
                                Dim EndSectionIndex As Integer = ArgumentWithoutSquare.IndexOf("]"c)
                                If EndSectionIndex <> -1 Then
                                    ArgumentWithoutSquare = ArgumentWithoutSquare.Remove(EndSectionIndex)
                                End If
                                If CheckList(RSE)(Cont).CheckValues(NumValue).ContainsSection(ArgumentWithoutSquare) Then
                                    IndexCheckList = Cont
                                    Exit For
                                End If
                            End If

                        Next
                        If IndexCheckList <> -1 Then
                            Exit For
                        End If
                    End If

                End If
            Next
            ' Without a match, SendCommand reports the command as not supported and sends nothing.
            If IndexCheckList = -1 Then
                'Se il comando inserito dall'utente non è previsto per il check in uso
                'si ferma tutto
                Return False
            End If
            Return True
        End Function

#Region "SENDCOMMAND"

        Public Sub SendCommand(ByVal CommandToSend As String)
            SendCommand(CommandToSend, String.Empty)
        End Sub

        Public Sub SendCommand(ByVal CommandToSend As String, _
                ByVal ArgumentString As String)

            ' Sends to the first device marked as main. If none is marked, the first device is
            ' marked as main for good and used.
            Dim DeviceType As String = String.Empty
            For Cont As Integer = 0 To ListOfRsDeviceVar.Count - 1
                If ListOfRsDeviceVar(Cont).IsMainDevice Then
                    DeviceType = ListOfRsDeviceVar(Cont).Type
                    Exit For
                End If
            Next
            If DeviceType.Length = 0 Then
                ListOfRsDeviceVar(0).IsMainDevice = True
                DeviceType = ListOfRsDeviceVar(0).Type
            End If
            SendCommand(CommandToSend, DeviceType, ArgumentString)

        End Sub

        Public Sub SendCommand(ByVal CommandToSend As String, _
                                            ByVal DeviceType As String, _
                                            ByVal ArgumentString As String)

            ' DeviceInUse is set first because the validation, the frame prefix and the later
            ' reply check all read the device it selects.
            Me.DeviceInUse = DeviceType
            Me.ListOfRsErrorsVar.Clear()
            ' Errors from the previous exchange are cleared first, so only this command's problems
            ' are reported.
            If Not VerifyCommandToSend(CommandToSend, ArgumentString) Then
                'comando fuori dall'insieme dei comandi previsti
                Error_WrongDataToStringVar = CommandToSend
                ArgumentToSendVar = New Specialized.StringCollection
                ArgumentToSendVar.Add(ArgumentString)
                Me.ErrorVar = enError.ERROR_COMMAND_NOT_SUPPORTED
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                CommunicationErrorHandler(False)
                Return
            End If
            ' StringToSend keeps the full frame, including its checksum.
            StringToSend = CreateCommand(CommandToSend, ArgumentString)
            If Send(StringToSend) Then
                ' These are recorded only when Send succeeds, so a failed send leaves the previous
                ' command's state in place for VerifyAnswer.
                SectionSent = ArgumentString
                Me.ListOfRsDeviceVar.Item(DeviceType).LastCommandSent = CommandToSend
                Me.ListOfRsDeviceVar.Item(DeviceType).LastArgumentsSent = New Specialized.StringCollection
                Me.ListOfRsDeviceVar.Item(DeviceType).LastArgumentsSent.Add(ArgumentString)
                Me.TypeOfLastCommandSent = DeviceType
            End If
        End Sub

        Public Sub SendCommand(ByVal CommandToSend As String, _
                                ByVal Arguments As Specialized.StringCollection)

            ' Chooses the device the same way as the single-argument overload, then joins the
            ' arguments.
            Dim DeviceType As String = String.Empty
            For Cont As Integer = 0 To ListOfRsDeviceVar.Count - 1
                If ListOfRsDeviceVar(Cont).IsMainDevice Then
                    DeviceType = ListOfRsDeviceVar(Cont).Type
                    Exit For
                End If
            Next
            If DeviceType.Length = 0 Then
                ListOfRsDeviceVar(0).IsMainDevice = True
                DeviceType = ListOfRsDeviceVar(0).Type
            End If
            SendCommand(CommandToSend, DeviceType, Arguments)
        End Sub

        Public Sub SendCommand(ByVal CommandToSend As String, _
                                    ByVal DeviceType As String, _
                                    ByVal Arguments As Specialized.StringCollection)

            ' Arguments are joined with ETB, so {"A", "B"} becomes "A" & ETB & "B". Nothing or an
            ' empty collection sends no argument, and brackets are then looked for across the
            ' whole joined text.
            Dim ArgumentToSend As String = String.Empty

            If Not Arguments Is Nothing AndAlso Arguments.Count > 0 Then
                For Cont As Integer = 0 To Arguments.Count - 1
                    ArgumentToSend &= Arguments(Cont)
                    If Cont <> Arguments.Count - 1 Then
                        ArgumentToSend &= ETB
                    End If
                Next
            End If
            SendCommand(CommandToSend, DeviceType, ArgumentToSend)
        End Sub


#End Region

#End Region

    End Class


End Namespace
