' Reads, classifies, validates and writes result files made of sections and entries, building on
' the section store inherited from TTMCTCFile. A read constructor stores the check-file directory
' and the vehicle type. ReadFromFile or ReadFromFileAndCheckTypeFile then loads the file, decides
' between protocol 1 and 2 from the version entry and the extension, picks and reads a check file,
' and verifies the content against it. TestResult derives one outcome from the outcome entries.
' The file-name-only constructor instead puts the object in creation mode, where reads are refused
' and Add, WriteToFile and CloseFile build a new file, adding a checksum to protocol 2 files.
Option Explicit On
Option Strict On

Imports System.Collections.Specialized
Imports System.IO
Imports JalbeTra.CyreZo.TTErrorClass

Namespace CyreZo


    <CLSCompliant(True)> Public Class TTResultFile
        Inherits TTMCTCFile

#Region " Constants "

        ''' <summary>
        ''' NONE means the protocol is not yet determined or its version was rejected; the read
        ''' methods set RESULT_MCTC_1 or RESULT_MCTC_2, and WriteToFile adds a checksum only for
        ''' RESULT_MCTC_2.
        ''' </summary>
        Public Enum enResultMCTCType
            NONE
            RESULT_MCTC_1
            RESULT_MCTC_2
        End Enum

        Public Enum enResultValues
            NONE
            REGULAR
            IRREGULAR
            ABORTED
            MANUAL_REGULAR
            MANUAL_IRREGULAR
        End Enum

#End Region

#Region " Private property variables "

        Private CheckFilePathVar As String
        Private VerifyTypeFileVar As Boolean
        ''' <summary>
        ''' True only after the file-name-only constructor; both read methods check it and refuse to
        ''' load a file that is being created.
        ''' </summary>
        Private isCreatingFile As Boolean
        Private MCTCTypeProtocolVar As enResultMCTCType
        Private TipoVeicoloVar As TTVehicle.enVehicleType
        ''' <summary>
        ''' Entry names looked up to find the protocol version number and date, which choose between
        ''' protocol 1 and 2.
        ''' </summary>
        Private Const NUMVERSIONEPROTOCOLLO As String = "NumVersioneProtocollo"
        Private Const DATAVERSIONEPROTOCOLLO As String = "DataVersioneProtocollo"
        ''' <summary>
        ''' Cached outcome for TestResult; NONE means not yet computed, so a NONE result is
        ''' recalculated on every access.
        ''' </summary>
        Private TestResultVar As enResultValues

#End Region

#Region " Constructors and destructors "

        ''' <summary>
        ''' Read constructor; CheckFileDir may be Nothing, and the read methods then use the default
        ''' check-file directory of the detected protocol.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal TipoVeicolo As TTVehicle.enVehicleType)
            MyBase.New(FileName)
            CheckFilePathVar = CheckFileDir
            TipoVeicoloVar = TipoVeicolo
            isCreatingFile = False
        End Sub

        ''' <summary>
        ''' Same as the first read constructor, but it also sets the inherited SpecialFileCheckPath.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal SpecialFileCheckPathVar As String, _
         ByVal TipoVeicolo As TTVehicle.enVehicleType)
            MyBase.New(FileName)
            CheckFilePathVar = CheckFileDir
            TipoVeicoloVar = TipoVeicolo
            isCreatingFile = False
            Me.SpecialFileCheckPath = SpecialFileCheckPathVar
        End Sub

        ''' <summary>
        ''' Read constructor that also sets the inherited FileMCTCName from MctcIniFile.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal TipoVeicolo As TTVehicle.enVehicleType, ByVal MctcIniFile As String)
            MyBase.New(FileName)
            CheckFilePathVar = CheckFileDir
            Me.TipoVeicoloVar = TipoVeicolo
            MyBase.FileMCTCName = MctcIniFile
            isCreatingFile = False
        End Sub

        ''' <summary>
        ''' Creation constructor: it deletes any existing file at FileName so no earlier content
        ''' survives, and it marks the object as creating, so both read methods fail with
        ''' ERR_INCORRECT_OPERATION.
        ''' </summary>
        Public Sub New(ByVal FileName As String)
            MyBase.New(FileName)
            If File.Exists(FileName) Then
                File.Delete(FileName)
            End If
            isCreatingFile = True
        End Sub
#End Region

#Region " Public property "

        Protected Property CheckFilePath() As String
            Get
                Return CheckFilePathVar
            End Get
            Set(ByVal Value As String)
                CheckFilePathVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Set by the read methods; for a file being created it stays NONE unless the caller sets
        ''' it, and then WriteToFile adds no checksum.
        ''' </summary>
        Public Property MCTCTypeProtocol() As enResultMCTCType
            Get
                Return MCTCTypeProtocolVar
            End Get
            Set(ByVal Value As enResultMCTCType)
                MCTCTypeProtocolVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Computed from the loaded entries on first access and cached unless the result is NONE.
        ''' </summary>
        Public ReadOnly Property TestResult() As enResultValues
            Get
                If TestResultVar = enResultValues.NONE Then
                    TestResultVar = CalculateResult()
                End If
                Return TestResultVar
            End Get
        End Property

        Private Function CalculateResult() As enResultValues
            Dim Sections As StringCollection, CurrentSection As String, CurrentValues As NameValueCollection, CurrentEntry As String
            Dim CurrentEsito As enResultValues = enResultValues.REGULAR
            Dim CountRegular As Integer

            ' An error code in CodeErrore overrides every outcome entry.
            If CodeErrore.Length > 0 Then Return enResultValues.ABORTED

            CountRegular = 0
            Sections = GetSections()
            For Each CurrentSection In Sections

                CurrentValues = GetEntriesAndValues(CurrentSection)

                For Each CurrentEntry In CurrentValues.AllKeys
                    ' Outcome entries are those whose names start with ESITO, plus CONTROLLO
                    ' entries in ANALISI_EOBD sections; names are compared without case, but
                    ' values must match exactly.
                    If CurrentEntry.ToUpper.StartsWith("ESITO") OrElse _
                    (CurrentSection.ToUpper.StartsWith("ANALISI_EOBD") AndAlso CurrentEntry.ToUpper.StartsWith("CONTROLLO")) Then
                        If CurrentValues.Item(CurrentEntry) = "I" Then Return enResultValues.IRREGULAR
                        If CurrentValues.Item(CurrentEntry) = "#I" Then Return enResultValues.MANUAL_IRREGULAR
                        If CurrentValues.Item(CurrentEntry) = "E" Then Return enResultValues.ABORTED
                        ' #R only marks the result as manual and does not count as a regular
                        ' value.
                        If CurrentValues.Item(CurrentEntry) = "#R" Then CurrentEsito = enResultValues.MANUAL_REGULAR
                        If CurrentValues.Item(CurrentEntry) = "R" Then CountRegular += 1
                    Else
                        ' In PROVAFARI sections, the vertical and horizontal entries also carry
                        ' outcome codes and are judged the same way.
                        If CurrentSection.ToUpper.StartsWith("PROVAFARI") And (CurrentEntry.ToUpper.StartsWith("VERT") Or CurrentEntry.ToUpper.StartsWith("ORIZZ")) Then

                            If CurrentValues.Item(CurrentEntry) = "I" Then Return enResultValues.IRREGULAR
                            If CurrentValues.Item(CurrentEntry) = "#I" Then Return enResultValues.MANUAL_IRREGULAR
                            If CurrentValues.Item(CurrentEntry) = "E" Then Return enResultValues.ABORTED

                            If CurrentValues.Item(CurrentEntry) = "#R" Then CurrentEsito = enResultValues.MANUAL_REGULAR
                            If CurrentValues.Item(CurrentEntry) = "R" Then CountRegular += 1

                        End If
                    End If
                Next
            Next
            ' Without any plain R the result is NONE, even when #R was seen: Esito1=R with
            ' Esito2=#R gives MANUAL_REGULAR, while Esito1=#R alone gives NONE.
            If CountRegular = 0 Then Return enResultValues.NONE

            Return CurrentEsito
        End Function
#End Region

#Region " Public methods "

        ''' <summary>
        ''' Loads the file, detects the protocol, loads the matching check file and verifies the
        ''' content against it; failures are recorded in the error list rather than thrown.
        ''' </summary>
        Protected Overloads Sub ReadFromFile()

            If isCreatingFile Then
                AddErrorToList(enErrorCode.ERR_INCORRECT_OPERATION, enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            ' Base load; any error or warning from it stops the method before protocol detection.
            ReadFromFile(True)
            If ContainsErrorsOrWarnings() Then Exit Sub

            Dim TypeProtocolVerify As enMctcType
            Dim iniMctcType As enResultMCTCType
            Dim ProtocolNumVar As String, ProtocolDateVar As String

            ProtocolNumVar = CType(ContainsEntry(NUMVERSIONEPROTOCOLLO), String)
            ProtocolDateVar = CType(ContainsEntry(DATAVERSIONEPROTOCOLLO), String)

            ' An extension ending in IMM forces protocol 2, whatever the version entries hold.
            If FileName.ToUpper.EndsWith("IMM") Then
                iniMctcType = enResultMCTCType.RESULT_MCTC_2
                MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2
            Else
                ' A missing version number or date means protocol 1, except for AC2 files; because
                ' this test comes first, version 200 without a date is still protocol 1.
                If ProtocolNumVar Is Nothing OrElse ProtocolDateVar Is Nothing Then
                    iniMctcType = enResultMCTCType.RESULT_MCTC_1
                    MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1
                    If FileName.ToUpper.EndsWith("AC2") Then
                        iniMctcType = enResultMCTCType.RESULT_MCTC_2
                        MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2
                    End If
                ElseIf String.Equals(ProtocolNumVar, "200") OrElse String.Equals(ProtocolNumVar, "210") Then
                    ' Only 200 and 210 are accepted as protocol 2 versions; any other value goes
                    ' to the error branch and leaves the protocol NONE.
                    iniMctcType = enResultMCTCType.RESULT_MCTC_2
                    MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2
                Else
                    iniMctcType = enResultMCTCType.NONE
                    MCTCTypeProtocol = enResultMCTCType.NONE
                    AddErrorToList(enErrorCode.ERR_NUM_VER_MCTCNET, enErrorType.ERROR_TYPE)
                    Exit Sub
                End If
            End If

            ' Only Nothing triggers the default directory for the detected protocol; an empty
            ' string does not.
            If CheckFilePathVar Is Nothing Then
                If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1 Then
                    CheckFilePathVar = TTCommonAccPre.CheckFileDirAcc
                Else
                    If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2 Then
                        CheckFilePathVar = TTCommonAccPre.CheckFileDirAc2
                    End If
                End If
            End If
            ' The chosen path depends on the directory, the file's extension, the protocol and the
            ' vehicle type; an empty result means no suitable check file was found.
            CheckFilePathVar = Utilities.SelectRightCheckFile(CheckFilePathVar, System.IO.Path.GetExtension(FileName), iniMctcType, Me.TipoVeicoloVar)
            If CheckFilePathVar.Equals(String.Empty) Then
                AddErrorToList(enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            CheckFile = New TTConfigurationFile(CheckFilePathVar)
            If CheckFile.ContainsErrorsOrWarnings() Then
                ' Only the first error of the check file is copied, with its section, entry and
                ' line, under ERR_CHECK_FILE.
                AddErrorToList(CheckFile.ErrorsList(0).SectionName, CheckFile.ErrorsList(0).EntryName, CheckFile.ErrorsList(0).NumberLine, _
                  enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            CheckFile.ReadFromFile()
            If CheckFile.ContainsErrorsOrWarnings Then
                AddErrorToList(CheckFile.ErrorsList(0).SectionName, CheckFile.ErrorsList(0).EntryName, CheckFile.ErrorsList(0).NumberLine, _
                  enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            ' Protocol 1 is verified as MCTC_NET_1 without the version 2 flag, and protocol 2 as
            ' MCTC_NET_2 with it.
            Dim versione2 As Boolean
            If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1 Then
                versione2 = False
                TypeProtocolVerify = enMctcType.MCTC_NET_1
            Else
                versione2 = True
                TypeProtocolVerify = enMctcType.MCTC_NET_2
            End If
            VerifyFileWithModel(versione2, TypeProtocolVerify)

            CheckFile.CloseFile()

            If ContainsErrorsOrWarnings() Then Exit Sub

        End Sub

        ''' <summary>
        ''' Runs the same load and verification as ReadFromFile with a different detection rule and
        ''' returns the detected protocol. NONE is returned only when reading is refused, the base
        ''' load fails or the version is rejected; after check-file or verification errors the
        ''' protocol is still returned, so callers must inspect the error list.
        ''' </summary>
        Public Function ReadFromFileAndCheckTypeFile() As enResultMCTCType
            Dim TypeProtocolVerify As enMctcType

            If isCreatingFile Then
                AddErrorToList(enErrorCode.ERR_INCORRECT_OPERATION, enErrorType.ERROR_TYPE)
                Return enResultMCTCType.NONE
            End If

            ReadFromFile(True)
            If ContainsErrorsOrWarnings() Then Return enResultMCTCType.NONE

            Dim iniMctcType As enResultMCTCType = enResultMCTCType.NONE
            Dim ProtocolNumVar As String = CType(ContainsEntry(NUMVERSIONEPROTOCOLLO), String)
            ' Only the version number decides here: if it is missing, the file is protocol 1
            ' unless its name ends in AC2 or IMM, and the date is never read.
            If ProtocolNumVar Is Nothing Then
                iniMctcType = enResultMCTCType.RESULT_MCTC_1
                MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1
                If FileName.ToUpper.EndsWith("AC2") OrElse FileName.ToUpper.EndsWith("IMM") Then
                    iniMctcType = enResultMCTCType.RESULT_MCTC_2
                    MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2
                End If

            ElseIf String.Equals(ProtocolNumVar, "200") OrElse String.Equals(ProtocolNumVar, "210") Then


                iniMctcType = enResultMCTCType.RESULT_MCTC_2
                MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2
                ' With an accepted protocol 2 version, ErrorStartChar from the base load is
                ' reported as a first-line error, and the method stops before loading the check
                ' file.
                If ErrorStartChar Then
                    AddErrorToList("FIRST LINE EMPTY", String.Empty, 0, enErrorCode.ERR_START_CHAR, enErrorType.ERROR_TYPE, FileName)
                    Return iniMctcType
                End If

            Else
                ' The rejected version value is recorded with the entry name so the error can show
                ' it.
                AddErrorToList(String.Empty, NUMVERSIONEPROTOCOLLO, ProtocolNumVar, enErrorCode.ERR_MCTC_PROTOCOL_VERSION, enErrorType.ERROR_TYPE, FileName)
                Return enResultMCTCType.NONE

            End If

            If CheckFilePathVar Is Nothing Then
                If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1 Then
                    CheckFilePathVar = TTCommonAccPre.CheckFileDirAcc
                Else
                    If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2 Then
                        CheckFilePathVar = TTCommonAccPre.CheckFileDirAc2
                    End If
                End If
            End If
            CheckFilePathVar = Utilities.SelectRightCheckFile(CheckFilePathVar, System.IO.Path.GetExtension(FileName), iniMctcType, Me.TipoVeicoloVar)
            If CheckFilePathVar.Equals(String.Empty) Then
                AddErrorToList(enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE)
                Return iniMctcType
            End If

            CheckFile = New TTConfigurationFile(CheckFilePathVar)
            If CheckFile.ContainsErrorsOrWarnings Then
                AddErrorToList(CheckFile.ErrorsList(0).SectionName, CheckFile.ErrorsList(0).EntryName, CheckFile.ErrorsList(0).NumberLine, _
                  enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE)
                Return iniMctcType

            End If
            CheckFile.ReadFromFile()
            If CheckFile.ContainsErrorsOrWarnings Then
                AddErrorToList(CheckFile.ErrorsList(0).SectionName, CheckFile.ErrorsList(0).EntryName, CheckFile.ErrorsList(0).NumberLine, _
                  enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE)
                Return iniMctcType

            End If

            Dim versione2 As Boolean
            If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1 Then
                versione2 = False
                TypeProtocolVerify = enMctcType.MCTC_NET_1
            Else
                versione2 = True
                TypeProtocolVerify = enMctcType.MCTC_NET_2
            End If
            VerifyFileWithModel(versione2, TypeProtocolVerify)

            CheckFile.CloseFile()

            If ContainsErrorsOrWarnings() Then Return iniMctcType

            Return iniMctcType
        End Function

        ''' <summary>
        ''' Besides closing the base file, clears the check-file path to an empty string, so a later
        ''' read skips the default-directory fallback, which tests only for Nothing.
        ''' </summary>
        Public Overloads Sub CloseFile()
            MyBase.CloseFile()
            CheckFilePathVar = String.Empty
        End Sub

        ''' <summary>
        ''' Serializes each section as a bracketed header followed by entry=value lines, each ended
        ''' by CRLF, then writes the text over the file.
        ''' </summary>
        Public Sub WriteToFile()
            Dim IniFileLines As String = String.Empty
            Dim Sections As StringCollection, CurrentSection As String, CurrentValues As StringCollection
            Dim CurrentEntry As String, CurrentCheckSum As String
            Dim w As StreamWriter = Nothing

            Sections = GetSections()
            For Each CurrentSection In Sections
                IniFileLines = IniFileLines & "[" & CurrentSection & "]" & ControlChars.CrLf

                CurrentValues = Me(CurrentSection)

                For Each CurrentEntry In CurrentValues
                    IniFileLines = IniFileLines & CurrentEntry & "=" & Me(CurrentSection, CurrentEntry) & vbCrLf
                Next
            Next

            Try


                ' Protocol 2 files other than SOS, DER and CLK get a checksum computed over the
                ' text built above.
                If MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2 AndAlso Path.GetExtension(FileName).ToUpper <> ".SOS" _
                      AndAlso Path.GetExtension(FileName).ToUpper <> ".DER" AndAlso Path.GetExtension(FileName).ToUpper <> ".CLK" Then

                    With New LorvoTor()
                        ' ErrorCode is read through the LorvoTor type, not the new instance. Any
                        ' error leaves the checksum empty; only the three listed codes add their
                        ' own error before the checksum-format error below.
                        If LorvoTor.ErrorCode <> LorvoTor.TypeError.NONE Then
                            If LorvoTor.ErrorCode = LorvoTor.TypeError.HASP_NOT_FOUND Then
                                AddErrorToList(enErrorCode.ERR_HASP_NOT_FOUND, enErrorType.ERROR_TYPE)
                            ElseIf LorvoTor.ErrorCode = LorvoTor.TypeError.PUBL_KEY_FILE_NOT_FOND Then
                                AddErrorToList(enErrorCode.ERR_PUBL_KEY_FILE_NOT_FOUND, enErrorType.ERROR_TYPE)
                            ElseIf LorvoTor.ErrorCode = LorvoTor.TypeError.PUBL_PRIV_KEY_FILE_NOT_FOND Then
                                AddErrorToList(enErrorCode.ERR_PUBL_PRIV_KEY_FILE_NOT_FOUND, enErrorType.ERROR_TYPE)
                            End If
                            CurrentCheckSum = String.Empty
                        Else
                            CurrentCheckSum = .CalulateSPXCheckSum(IniFileLines, TTResult2File.TipoCollegamento)
                        End If
                    End With

                    ' An empty checksum aborts the write, so nothing reaches the file.
                    If CurrentCheckSum.Length = 0 Then
                        AddErrorToList(enErrorCode.ERR_MCTC_CHECKSUM_CODE_FORMAT, enErrorType.ERROR_TYPE)
                        Exit Sub

                    End If

                    ' If the last section already has the anti-falsification entry, the checksum
                    ' is stored there and the base writer saves the store; the checksum was
                    ' computed over text holding that entry's previous value.
                    If ContainsKey(GetLastSectionName) AndAlso Me(GetLastSectionName).Contains(CODICEANTIFALSIFICAZIONEENTRY) Then
                        Me(GetLastSectionName, CODICEANTIFALSIFICAZIONEENTRY) = CurrentCheckSum
                        MyBase.WriteToFile()
                        Exit Sub
                    Else
                        ' Otherwise a Checksum line is appended after the last entry, so it falls
                        ' inside the last section but outside the checksummed text.
                        IniFileLines = IniFileLines & "Checksum=" & CurrentCheckSum & ControlChars.CrLf
                    End If
                End If

                ' Opened with append False, so an existing file is overwritten.
                w = New MyStreamWriter(FileName, False)
                w.Write(IniFileLines)
                w.Close()

            Catch ex As IOException
                AddErrorToList(enErrorCode.ERR_WRITE_FILE, enErrorType.ERROR_TYPE, ex.ToString)
            Finally
                ' Closes the writer if an exception left it open.
                If Not w Is Nothing Then w.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Writes first, because CloseFile releases the base file and clears the check-file path.
        ''' </summary>
        Public Sub WriteToFileAndClose()
            WriteToFile()
            CloseFile()
        End Sub

        ' Warning!
        ' Correct use of Add to create a new Result File:
        ' - create a TTResultfile passing the filepath, the file must not exist already
        ' - use Add to add Sections and Fields
        ' - WriteToFile
        ' - CloseFile

        Public Overloads Sub Add(ByVal SectionName As String, ByVal EntryName As String, ByVal ValueName As String)
            ' Passes straight to the base store; WriteToFile later writes entries in the order
            ' GetSections and each section's collection return them.
            MyBase.Add(SectionName, EntryName, ValueName)
        End Sub


#End Region

    End Class


End Namespace
