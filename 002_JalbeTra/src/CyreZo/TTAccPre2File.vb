' Reads, validates, writes and cross-checks the second-generation ACC and PRE files kept in memory
' by the TTAccPreFile base, choosing the .AC2 or .PR2 extension from MCTCType. Reading clears the
' error list and resets the compatibility flag. Writing rebuilds the INI text from the in-memory
' sections and, for ACC files only, adds a checksum before saving. CompareAccAc2Files walks every
' entry, asks GetPossibleValuesLst which twin section, entry and rule apply, and clears the
' compatibility flag on any mismatch. SelectVehicleType maps the TipoVeicolo entry to a vehicle
' type and loads the matching check file. IsFuelAcceptable and CanInvertFuels read shared fuel
' lists that stay empty until LoadCorrectFuel has run.
Imports JalbeTra.TTCommonAccPre

Namespace CyreZo

<CLSCompliant(True)>
Public MustInherit Class TTAccPre2File : Inherits TTAccPreFile

#Region "ACC2 and PRE2 File Utils Variables"

    ''' <summary>
    ''' False until the first ReadFromFile, True after each read, and False once CompareAccAc2Files
    ''' finds a mismatch. Only a new read sets it back to True, so a later clean comparison leaves
    ''' an earlier mismatch in place.
    ''' </summary>
    Private IsCompatibleWithAliasVar As Boolean

#End Region

#Region "ACC2 and PRE2 File Utils Constants"

    ''' <summary>
    ''' The extension each file kind must carry. ReadFromFile picks one of these from MCTCType
    ''' before it loads anything.
    ''' </summary>
    Private Const AC2 As String = ".AC2"
    Private Const PR2 As String = ".PR2"

    ''' <summary>
    ''' Section and entry names that SelectVehicleType uses to look up the declared vehicle type.
    ''' </summary>
    Private Const DATILIBRETTOVEICOLO As String = "DatiLibrettoVeicolo"

    Private Const CATEGORIAINTERNAZIONALE As String = "CategoriaInternazionale"
    Private Const DESCRIZIONEVEICOLO As String = "DescrizioneVeicolo"
    Private Const PREDEFINEDSPECIALVALUES As String = "PredefinedSpecialValues"
    Private Const TIPOVEICOLO As String = "TipoVeicolo"

    ''' <summary>
    ''' The only TipoVeicolo values that SelectVehicleType accepts. The match is exact and
    ''' case-sensitive, so "Pesante" falls through to the error branch.
    ''' </summary>
    Private Const PESANTE As String = "PESANTE"
    Private Const LEGGERO As String = "LEGGERO"
    Private Const MOTOVEICOLO As String = "MOTOVEICOLO"

    Private Const AUTOVETTURA As String = "AUTOVETTURA"
    Private Const PROMISCUO As String = "PROMISCUO"
    Private Const AUTOCARAVAN As String = "AUTOCARAVAN"
    Private Const TRASPORTO_SPECIFICO As String = "TRASPORTO SPECIFICO"
    Private Const USO_SPECIALE As String = "USO SPECIALE"

    Private Const AUTOBUS As String = "AUTOBUS"
    Private Const AUTOCARRO As String = "AUTOCARRO"
    Private Const TRATTORE_STRADALE As String = "TRATTORE STRADALE"
    Private Const TRATTORE_PER_SEMIRIMORCHIO As String = "TRATTORE PER SEMIRIMORCHIO"
    Private Const SEMIRIMORCHIO As String = "SEMIRIMORCHIO"
    Private Const RIMORCHIO As String = "RIMORCHIO"

    Private Const DATAPRIMAIMM As String = "DataPrimaImm"
    Private Const ALIMENTAZIONE_1 As String = "Alimentazione_1"
    Private Const DIRETTIVAEMISSIONIGASBENZINAAUTO As String = "DirettivaEmissioniGasBenzinaAuto"
    Private Const TURBO As String = "Turbo"
    Private Const CORRETTOREPRESSIONE As String = "CorrettorePressione"

    Private Const S As String = "S"
    Private Const N As String = "N"

#End Region

#Region "ACC2 and PRE2 File Utils Functions"

#Region "Constructors"

    ''' <summary>
    ''' Passes the lane number to the base constructor unchanged.
    ''' </summary>
    Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal NumberLane As String, ByVal MctcIniFile As String)
        MyBase.New(FileName, CheckFileDir, NumberLane, MctcIniFile)
    End Sub

    ''' <summary>
    ''' Overload without a lane number. It passes a fixed False as the last base argument, and the
    ''' base gives that argument its meaning.
    ''' </summary>
    Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal MctcIniFile As String)
        MyBase.New(FileName, CheckFileDir, MctcIniFile, False)
    End Sub

#End Region

#Region " Fuel variables "

    ''' <summary>
    ''' Shared by every instance and empty until LoadCorrectFuel fills them. Motorbikes use the
    ''' first list, and every other vehicle type uses the second.
    ''' </summary>
    Private Shared FuelOkListMoto As TipiCarburante() = {}
    Private Shared FuelOkListAuto As TipiCarburante() = {}

#End Region

#Region "File functions"

    ''' <summary>
    ''' Legge il file ACC2 o PRE2.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub ReadFromFile()

        ErrorsList.Clear()

        ' Reset to True on every read; CompareAccAc2Files sets it False on a mismatch with the twin.
        IsCompatibleWithAliasVar = True

        ' For any MCTCType other than the two below, the extension stays empty, and
        ' VerifyExtensionFile decides what that means.
        Dim ExtensionFile As String = String.Empty
        Select Case MCTCType
            Case enAccPreMCTCType.PRE_MCTC_2
                ExtensionFile = PR2
            Case enAccPreMCTCType.ACC_MCTC_2
                ExtensionFile = AC2
        End Select

        ' On a wrong extension the base read is skipped entirely, so the sections keep whatever
        ' they held before this call.
        If Not Me.VerifyExtensionFile(ExtensionFile) Then
            Exit Sub
        End If

        MyBase.ReadFromFile()

        ' ErrorStartChar is set by the base read, so this check must come after
        ' MyBase.ReadFromFile.
        If ErrorStartChar Then
            AddErrorToList(TTErrorClass.enErrorCode.ERR_START_CHAR, TTErrorClass.enErrorType.ERROR_TYPE, FileName)
        End If

    End Sub

    ''' <summary>
    ''' Chiude il file ACC2 o PRE2.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub CloseFile()

        MyBase.CloseFile()

    End Sub

    ''' <summary>
    ''' Scrive il file ACC2 o PRE2.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub WriteToFile()

        ' The text is rebuilt from the in-memory sections in GetSections order, one "[section]"
        ' header per section followed by "name=value" lines, each ending in CRLF.
        Dim FileContent As String = String.Empty

        Dim sectionlist As System.Collections.Specialized.StringCollection = Me.GetSections

        For q As Integer = 0 To sectionlist.Count - 1

            FileContent += "[" & sectionlist(q) & "]" & vbCrLf

            Dim entrylist As System.Collections.Specialized.StringCollection = Me.Item(sectionlist(q))

            For w As Integer = 0 To entrylist.Count - 1

                FileContent += entrylist(w) & "=" & Me.Item(sectionlist(q), entrylist(w)) & vbCrLf

            Next

        Next

        ' Only ACC files get a checksum. A PRE file skips this block and its text is written as
        ' built.
        If MCTCType = enAccPreMCTCType.ACC_MCTC_2 Then

            Dim chksum As String = String.Empty

            Dim CheckSumObject As New LorvoTor

            Dim contenuto As String = FileContent

            ' ErrorCode is read from the LorvoTor type itself, right after the object is created
            ' and before any calculation. Three codes map to specific errors, and any other
            ' non-NONE code adds none here. In every error case chksum stays empty, so the format
            ' error below is also added and nothing is written.
            If LorvoTor.ErrorCode <> LorvoTor.TypeError.NONE Then

                If LorvoTor.ErrorCode = LorvoTor.TypeError.HASP_NOT_FOUND Then
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_HASP_NOT_FOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                ElseIf LorvoTor.ErrorCode = LorvoTor.TypeError.PUBL_KEY_FILE_NOT_FOND Then
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_PUBL_KEY_FILE_NOT_FOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                ElseIf LorvoTor.ErrorCode = LorvoTor.TypeError.PUBL_PRIV_KEY_FILE_NOT_FOND Then
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_PUBL_PRIV_KEY_FILE_NOT_FOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                End If

                chksum = String.Empty

            Else

                ' Strips an earlier checksum so it is not part of the hashed text. The cut runs
                ' from one character before "Checksum=" up to the next-to-last character. For
                ' "...X\r\nChecksum=Y\r\n" this removes "\nChecksum=Y\r" and leaves "...X\r\n",
                ' which is correct when the checksum line is the last one.
                If FileContent.IndexOf("Checksum=") <> -1 Then
                    Dim start As Integer = FileContent.IndexOf("Checksum=")
                    FileContent = FileContent.Remove(start - 1, FileContent.Length - start)
                End If

                ' The checksum covers the text after stripping, so any later change to a section
                ' or entry requires a new call to WriteToFile.
                chksum = CheckSumObject.CalulateSPXCheckSum(FileContent, TTResult2File.TipoCollegamento)

            End If

            ' An empty checksum means the calculation failed or could not run. The method returns
            ' without touching the file on disk.
            If chksum.Length = 0 Then
                AddErrorToList(TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_CODE_FORMAT, TTErrorClass.enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            ' If the last section already has the anti-falsification entry, the checksum is stored
            ' there and the base writer saves the file, so the text built above is discarded. The
            ' hashed text still holds that entry's previous value, because only a "Checksum=" line
            ' is stripped.
            If ContainsKey(Me.GetLastSectionName) AndAlso Me.Item(Me.GetLastSectionName).Contains(CODICEANTIFALSIFICAZIONEENTRY) Then
                Me.Item(Me.GetLastSectionName, CODICEANTIFALSIFICAZIONEENTRY) = chksum
                MyBase.WriteToFile()
                Exit Sub
            Else
                ' Otherwise the checksum becomes a trailing "Checksum=" line. That is the form the
                ' stripping step above removes on the next write.
                FileContent += "Checksum=" & chksum & vbCrLf
            End If

        End If

        ' Finally always closes the writer, even when Write fails. Only IOException becomes
        ' ERR_WRITE_FILE, and any other exception reaches the caller.
        Dim sw As System.IO.StreamWriter = Nothing

        Try
            sw = New MyStreamWriter(FileName, False)
            sw.Write(FileContent)
        Catch ex As IO.IOException
            AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Scrive e chiude il file ACC2 o PRE2.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub WriteToFileAndClose()

        ' Calls this class's WriteToFile before the base write-and-close. The checksum logic above
        ' therefore runs before the base class saves and closes the file.
        WriteToFile()

        MyBase.WriteToFileAndClose()

    End Sub

    ''' <summary>
    ''' Salva il file PRE2 in ACC2.
    ''' </summary>
    ''' <param name="DestFullPath">Destinazione del file.</param>
    ''' <param name="ExaminerName">Nome dell'esaminatore che contiene la cartella.</param>
    ''' <param name="OraInizioControlli">Ora di inizio controlli</param>
    ''' <remarks></remarks>
    Public Overloads Sub ConvertPreIntoAcc(ByVal DestFullPath As String, ByVal ExaminerName As String, Optional ByVal OraInizioControlli As String = "")

        ' Does nothing on an ACC file. On a PRE file whose type is still UNUSED, the type is
        ' worked out first, because the overload it calls needs it.
        If MCTCType = enAccPreMCTCType.PRE_MCTC_2 Then

            If VehicleType = TTVehicle.enVehicleType.UNUSED Then
                SelectVehicleType()
            End If

            ConvertPreIntoAcc(DestFullPath, VehicleType, ExaminerName, OraInizioControlli)

        End If

    End Sub

    ''' <summary>
    ''' Verifica che il carburante dichiarato nel file PRE sia accttabile.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Function IsFuelAcceptable() As System.Collections.Specialized.StringCollection

        ' The motorbike list for motorbikes, the auto list for every other type, including
        ' HEAVY_VEHICLE and UNUSED. Both lists are empty until LoadCorrectFuel has run.
        If VehicleType = TTVehicle.enVehicleType.MOTORBIKE Then
            Return IsFuelAcceptable(FuelOkListMoto)
        Else
            Return IsFuelAcceptable(FuelOkListAuto)
        End If

    End Function

    ''' <summary>
    ''' Uses the same list choice as IsFuelAcceptable, so the same LoadCorrectFuel precondition
    ''' applies.
    ''' </summary>
    Public Shadows ReadOnly Property CanInvertFuels() As Boolean
        Get
            If VehicleType = TTVehicle.enVehicleType.MOTORBIKE Then
                Return MyBase.CanInvertFuels(FuelOkListMoto)
            Else
                Return MyBase.CanInvertFuels(FuelOkListAuto)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Inverte i carburanti nel caso siano previsti i tipi di bivalenza.
    ''' </summary>
    ''' <returns>Lista degli errori riscontrati.</returns>
    ''' <remarks></remarks>
    Public Shadows Function InvertFuel() As System.Collections.Specialized.StringCollection

        Dim Errori As System.Collections.Specialized.StringCollection = Nothing

        ' Delegates straight to the base implementation, which returns the list of errors found.
        Errori = MyBase.InvertFuel()

        Return Errori

    End Function

#End Region

#Region "Helper per la Comparer Tool"

    ''' <summary>
    ''' Tells CompareAccAc2Files how to derive the value expected in the MCTC 1 twin. NONE and
    ''' CONDITION end up using the listed values or the value itself.
    ''' </summary>
    Public Enum CheckType
        NONE = 0
        YEAR = 1
        CONDITION = 2
        DIGITS_SUM = 3
        EQUALS = 4
        EQUALS_ACC = 5
        LENGTH = 6
        NOTCOMPARE = 7
    End Enum

    ''' <summary>
    ''' Finds the rules for "Section_Entry" in FileCompareAccAc2 and returns, through the ByRef
    ''' parameters, the twin section and entry to compare, the allowed values and the check type.
    ''' SourceLen and DestLen are set only for LENGTH and stay at -1 otherwise. This is a Shared
    ''' method, and FileCompareAccAc2 is shared state that this method adds keys to.
    ''' </summary>
    Public Shared Sub GetPossibleValuesLst(ByVal AccFileToCompare As TTMCTCFile, ByVal SourceSection As String, ByVal SourceEntry As String, ByVal SourceValue As String, ByRef DestSection As String,
                                           ByRef DestEntry As String, ByRef ListOfValues() As String, ByRef TypeOfCheck As CheckType, ByRef SourceLen As Integer, ByRef DestLen As Integer)

        SourceLen = -1
        DestLen = -1

        Dim ThereIsStarInSect As Boolean = False
        Dim UsedKey As String = SourceSection & "_" & SourceEntry

        '*** Gestione sezione con asterisco in ACC AC2 ***
        Dim DictList() As Dictionary(Of String, String) = {}

        ' A key with no exact rule gets one built from wildcard keys. The result is cached under
        ' UsedKey, so later calls take the exact-match path.
        If Not TTCommonAccPre.FileCompareAccAc2.ContainsKey(UsedKey) Then

            Dim SplittedName() As String = {}
            Dim SplittedChar As Char = CChar("_")
            Dim IsAllIstValid As Boolean = False

            For Each KeyName As String In TTCommonAccPre.FileCompareAccAc2.Keys

                ' Every key in the rules must contain "_", or reading part 1 below throws.
                SplittedName = KeyName.Split(SplittedChar)

                IsAllIstValid = False

                ' Both halves of the key are tested against SourceSection, not SourceEntry. For
                ' example, the key "*AB_*AB" matches the section "XAB" because "XAB" ends with
                ' "AB" twice, and "AB*_AB*" matches "ABX".
                If SplittedName(0).StartsWith("*") AndAlso SourceSection.EndsWith(SplittedName(0).Replace("*", "")) AndAlso SplittedName(1).StartsWith("*") AndAlso SourceSection.EndsWith(SplittedName(1).Replace("*", "")) Then
                    IsAllIstValid = True
                End If

                If SplittedName(0).EndsWith("*") AndAlso SourceSection.StartsWith(SplittedName(0).Replace("*", "")) AndAlso SplittedName(1).EndsWith("*") AndAlso SourceSection.StartsWith(SplittedName(1).Replace("*", "")) Then
                    IsAllIstValid = True
                End If

                If IsAllIstValid Then

                    ' Each matching key grows the array by one and gets a dictionary holding a
                    ' copy of its entry names and values.
                    ReDim Preserve DictList(DictList.Length)
                    DictList(DictList.Length - 1) = New Dictionary(Of String, String)

                    Dim StrEnumerator As Specialized.StringEnumerator = TTCommonAccPre.FileCompareAccAc2.Item(KeyName).GetEnumerator()

                    While StrEnumerator.MoveNext()

                        Dim secalias As String = StrEnumerator.Current
                        Dim Listofvalue As String = TTCommonAccPre.FileCompareAccAc2.Item(KeyName, secalias)

                        DictList(DictList.Length - 1).Add(secalias, Listofvalue)

                    End While

                End If

            Next

            ' Each copied dictionary is added under the exact key. If no wildcard key matched,
            ' nothing is added, and the lookups below then find no rule for UsedKey.
            For q As Integer = 0 To DictList.Length - 1
                TTCommonAccPre.FileCompareAccAc2.Add(UsedKey, DictList(q))
            Next

        End If

        ' This marker entry splits the rules by the twin's vehicle type into "_MOTO", "_PESANTI"
        ' or "_AUTO" keys. The cast assumes the twin is a TTAccPre1File.
        If TTCommonAccPre.FileCompareAccAc2.ContainsKey(UsedKey) AndAlso TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Contains("@GET_SECTION_AUTO_MOTO_PESANTI") Then

            If CType(AccFileToCompare, TTAccPre1File).VehicleType = TTVehicle.enVehicleType.MOTORBIKE Then
                UsedKey += "_MOTO"
            ElseIf CType(AccFileToCompare, TTAccPre1File).VehicleType = TTVehicle.enVehicleType.HEAVY_VEHICLE Then
                UsedKey += "_PESANTI"
            Else
                UsedKey += "_AUTO"
            End If

        End If


        ' Defaults used when no rule redirects the comparison: same section and entry, no value
        ' list, check type NONE.
        DestSection = SourceSection
        DestEntry = SourceEntry
        ListOfValues = Nothing
        TypeOfCheck = CheckType.NONE

        'Dice se nella AC2 su quella sezione-entry c'è quel valore
        If TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Contains(SourceValue) OrElse ((TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Count > 0) AndAlso (TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Item(0).StartsWith("@OTHER_SEC_ENT"))) Then

            ' An entry named after the value itself lists the allowed twin values, separated by
            ' ";". Under "@OTHER_SEC_ENT" with no such entry, ListOfValues stays Nothing.
            If TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Contains(SourceValue) Then

                Dim separetchar As Char = CChar(";")
                ListOfValues = TTCommonAccPre.FileCompareAccAc2.Item(UsedKey, SourceValue).Split(separetchar)

            End If

            ' SpecialComparerSection maps UsedKey to a "Section_Entry" target in the twin. The
            ' split keeps only the first two parts, so a target name containing more underscores
            ' is cut short.
            If TTCommonAccPre.FileCompareAccAc2.Item("SpecialComparerSection").Contains(UsedKey) Then

                Dim SplittedName() As String = TTCommonAccPre.FileCompareAccAc2.Item("SpecialComparerSection", UsedKey).Split("_"c)

                DestSection = SplittedName(0)
                DestEntry = SplittedName(1)

                TypeOfCheck = CheckType.EQUALS

                Exit Sub

            Else
                DestSection = SourceSection
                DestEntry = SourceEntry

                TypeOfCheck = CheckType.NONE
            End If

        Else

            ' Here the first entry of the rule names the check. EQUALS, DIGITS_SUM, YEAR,
            ' CONDITION and any unlisted "@" code fall out of the Select and take their twin
            ' target from SpecialComparerSection. EQUALS_ACC, LENGTH and NOTCOMPARE return
            ' straight away.
            If TTCommonAccPre.FileCompareAccAc2.ContainsKey(UsedKey) AndAlso (TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Count > 0) AndAlso (TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Item(0).StartsWith("@")) Then

                Select Case TTCommonAccPre.FileCompareAccAc2.Item(UsedKey).Item(0)

                    Case "@EQUALS"

                        TypeOfCheck = CheckType.EQUALS

                    Case "@EQUALS_ACC"

                        TypeOfCheck = CheckType.EQUALS_ACC
                        DestSection = SourceSection
                        DestEntry = SourceEntry
                        Exit Sub

                    Case "@DIGITS_SUM"

                        TypeOfCheck = CheckType.DIGITS_SUM

                    Case "@YEAR"

                        TypeOfCheck = CheckType.YEAR

                    Case "@CONDITION"

                        TypeOfCheck = CheckType.CONDITION

                    Case "@LENGTH"

                        TypeOfCheck = CheckType.LENGTH
                        DestSection = SourceSection
                        DestEntry = SourceEntry

                        ' The "@LENGTH" value has the form of one bracket, two numbers split by a
                        ' comma and a closing character. "(8,6)" becomes "(8,6" once the last
                        ' character is dropped. Then SourceLen is Substring(1, 1) = 8 and DestLen
                        ' is the text after the comma, 6.
                        Dim valore As String = TTCommonAccPre.FileCompareAccAc2.Item(UsedKey, "@LENGTH").Substring(0, TTCommonAccPre.FileCompareAccAc2.Item(UsedKey, "@LENGTH").Length - 1)
                        SourceLen = CInt(valore.Substring(1, valore.IndexOf(",") - 1))
                        DestLen = CInt(valore.Substring(valore.IndexOf(",") + 1))

                        Exit Sub

                    Case "@NOTCOMPARE"

                        TypeOfCheck = CheckType.NOTCOMPARE
                        Exit Sub

                End Select

                Dim separetchar2 As Char = CChar("_")
                Dim SplittedK() As String = TTCommonAccPre.FileCompareAccAc2.Item("SpecialComparerSection", UsedKey).Split(separetchar2)

                DestSection = SplittedK(0)
                DestEntry = SplittedK(1)

                Exit Sub
            End If

        End If

        ' Reached when there is no redirecting rule. An entry that the twin's section lacks is
        ' skipped instead of being reported.
        If Not AccFileToCompare.Item(SourceSection).Contains(SourceEntry) Then
            TypeOfCheck = CheckType.NOTCOMPARE
        End If

    End Sub

#End Region

#Region "Compare with the MCTC 1 twin"

    ''' <summary>
    ''' Compares each entry of this file with its MCTC 1 twin by the rules of the compare file, the
    ''' way TTViewFileMCTC and TTEditListView derive the twin's value through GetPossibleValuesLst
    ''' (which reads the rules from TTCommonAccPre.FileCompareAccAc2). A twin value that differs
    ''' makes IsCompatibleWithAlias False and adds ERR_MCTC_SPECIAL_CHECK_UGUALEAC2 for the entry.
    ''' </summary>
    Public Sub CompareAccAc2Files(ByVal Rules As TTConfigurationFile, ByVal Twin As TTAccPre1File)
        ' Either argument being Nothing makes the whole comparison a no-op, and the compatibility
        ' flag keeps its value.
        If Rules Is Nothing OrElse Twin Is Nothing Then Exit Sub
        For Each SectionName As String In GetSections()
            For Each EntryName As String In Me.Item(SectionName)
                Dim Value As String = Me.Item(SectionName, EntryName)
                Dim DestSection As String = Nothing
                Dim DestEntry As String = Nothing
                Dim Values() As String = Nothing
                Dim Check As CheckType
                Dim SourceLen, DestLen As Integer
                GetPossibleValuesLst(Twin, SectionName, EntryName, Value, DestSection, DestEntry, Values, Check, SourceLen, DestLen)
                ' For a CONDITION rule, the lookup runs again with the entry name suffixed by the
                ' value found at the returned DestSection/DestEntry. That value is read from this
                ' file, not from the twin, and the second lookup's result replaces the first.
                If Check = CheckType.CONDITION Then
                    ' The condition's values are listed under the entry suffixed by the value it
                    ' points to, e.g. "X_2".
                    GetPossibleValuesLst(Twin, SectionName, EntryName & "_" & Me.Item(DestSection, DestEntry), Value, DestSection, DestEntry, Values, Check, SourceLen, DestLen)
                End If
                Dim Expected() As String
                Select Case Check
                    Case CheckType.NOTCOMPARE
                        Continue For
                    Case CheckType.EQUALS, CheckType.EQUALS_ACC
                        Expected = {Value}
                    Case CheckType.YEAR
                        ' Values of 8 or more characters keep characters 5 to 8. For example,
                        ' "01022015" gives "2015". Shorter values are compared as they are.
                        Expected = {If(Value.Length >= 8, Value.Substring(4, 4), Value)}
                    Case CheckType.LENGTH
                        ' Cuts the value only when the twin's field is shorter. With SourceLen 8,
                        ' DestLen 6 and "ABCDEFGH", the expected value is "ABCDEF".
                        Expected = {If(DestLen < SourceLen AndAlso Value.Length > DestLen, Value.Substring(0, DestLen), Value)}
                    Case CheckType.DIGITS_SUM
                        ' S counts as 1 and N as 0: "SN3" gives "4".
                        Expected = {Value.Replace("S", "1").Replace("N", "0").Where(AddressOf Char.IsDigit).Sum(Function(c) Val(c)).ToString}
                    Case Else
                        ' NONE and CONDITION use the value list from the rules when there is one,
                        ' otherwise the value itself.
                        Expected = If(Values, {Value})
                End Select
                ' Array.IndexOf matches strings exactly and case-sensitively, so "s" does not
                ' match "S". Every mismatching entry adds its own error, and the loop carries on.
                If Array.IndexOf(Expected, Twin.Item(DestSection, DestEntry)) < 0 Then
                    IsCompatibleWithAliasVar = False
                    AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_SPECIAL_CHECK_UGUALEAC2, TTErrorClass.enErrorType.ERROR_TYPE, Twin.FileName)
                End If
            Next
        Next
    End Sub

#End Region

#Region "Vehicle Type"

    Protected Overrides Sub SelectVehicleType()

        ' The ContainsErrorsOrWarnings test below also counts errors left by earlier steps, such
        ' as the read. Any earlier error stops the type from being chosen and is reported as a
        ' missing entry.
        Dim vehicletype As String = Me.Item(DATILIBRETTOVEICOLO, TIPOVEICOLO)

        If ContainsErrorsOrWarnings() OrElse vehicletype.Length = 0 Then
            AddErrorToList(DATILIBRETTOVEICOLO, TIPOVEICOLO, ComputeErrorLineNumber(TIPOVEICOLO, vehicletype), TTErrorClass.enErrorCode.ERR_ENTRY_NOT_FOUND, TTErrorClass.enErrorType.ERROR_TYPE)
            Exit Sub
        End If

        If String.Equals(PESANTE, vehicletype) Then

            ' FullPath_CheckFile holds "*" as a placeholder for the type letter: "p" for PESANTE,
            ' "a" for LEGGERO, "m" for MOTOVEICOLO. The check file is tested twice, after
            ' construction and after ReadFromFile. On either failure its first error is copied
            ' here and VehicleTypeVar is left unchanged.
            Me.CheckFile = New TTConfigurationFile(FullPath_CheckFile.Replace("*"c, "p"c))

            If CheckFile.ContainsErrorsOrWarnings() Then
                'Non è un file di controllo, deve esistere per un ACC2/PRE2.
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            CheckFile.ReadFromFile()

            If CheckFile.ContainsErrorsOrWarnings() Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            ' Set only after the check file has loaded cleanly, so a known vehicle type implies
            ' CheckFile is usable.
            VehicleTypeVar = TTVehicle.enVehicleType.HEAVY_VEHICLE

        ElseIf String.Equals(LEGGERO, vehicletype) Then

            Me.CheckFile = New TTConfigurationFile(FullPath_CheckFile.Replace("*"c, "a"c))

            If CheckFile.ContainsErrorsOrWarnings() Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            CheckFile.ReadFromFile()

            If CheckFile.ContainsErrorsOrWarnings() Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            VehicleTypeVar = TTVehicle.enVehicleType.LIGHT_VEHICLE

        ElseIf String.Equals(MOTOVEICOLO, vehicletype) Then

            Me.CheckFile = New TTConfigurationFile(FullPath_CheckFile.Replace("*"c, "m"c))

            If CheckFile.ContainsErrorsOrWarnings() Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            CheckFile.ReadFromFile()

            If CheckFile.ContainsErrorsOrWarnings() Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            VehicleTypeVar = TTVehicle.enVehicleType.MOTORBIKE

        Else

            ' An unknown value resets the type to UNUSED. ConvertPreIntoAcc will then try again on
            ' its next call.
            VehicleTypeVar = TTVehicle.enVehicleType.UNUSED
            AddErrorToList(DATILIBRETTOVEICOLO, TIPOVEICOLO, ComputeErrorLineNumber(TIPOVEICOLO, vehicletype), TTErrorClass.enErrorCode.ERR_ENTRY_NOT_FOUND, TTErrorClass.enErrorType.ERROR_TYPE)
            Exit Sub

        End If

    End Sub

#End Region

#Region "Correct Fuel"

    ''' <summary>
    ''' Builds the allowed pairs of primary (Carbur1) and secondary (Carbur2) fuel. LIGHT_VEHICLE
    ''' and HEAVY_VEHICLE get 13 pairs and MOTORBIKE gets 14. Any other type gets a one-element
    ''' array holding a default TipiCarburante.
    ''' </summary>
    Private Shared Function GetCorrectFuel(ByVal tipoVeicolo As TTVehicle.enVehicleType) As TipiCarburante()

        Dim listOfCarburante(-1) As TipiCarburante
        ' The array starts with one slot. Each pair fills the last slot and then grows the array
        ' by one, and the final pair of each branch skips the growth, so no empty slot is left at
        ' the end.
        ReDim Preserve listOfCarburante(0)

        Dim Carburante As TipiCarburante

        If (tipoVeicolo = TTVehicle.enVehicleType.LIGHT_VEHICLE Or tipoVeicolo = TTVehicle.enVehicleType.HEAVY_VEHICLE) Then

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.METANO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.GPL
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.ELETTRICO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.DIESEL
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.MISCELA
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.GPL
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.ELETTRICO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.METANO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.ELETTRICO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.ELETTRICO
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante

        ElseIf (tipoVeicolo = TTVehicle.enVehicleType.MOTORBIKE) Then

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.METANO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.BENZINA
            Carburante.Carbur2 = TTAccPreFile.GPL
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.GPL
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.ELETTRICO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.METANO
            Carburante.Carbur2 = TTAccPreFile.MISCELA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.METANO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.ELETTRICO
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.GPL
            Carburante.Carbur2 = TTAccPreFile.MISCELA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.DIESEL
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.ELETTRICO
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante
            ReDim Preserve listOfCarburante(listOfCarburante.Length)

            Carburante.Carbur1 = TTAccPreFile.MISCELA
            Carburante.Carbur2 = TTAccPreFile.NESSUNA
            listOfCarburante(listOfCarburante.Length - 1) = Carburante

        End If

        Return listOfCarburante

    End Function

    ''' <summary>
    ''' Must run before IsFuelAcceptable or CanInvertFuels give useful results. The auto list is
    ''' built for LIGHT_VEHICLE and, being the same as the HEAVY_VEHICLE list, also serves heavy
    ''' vehicles.
    ''' </summary>
    Public Shared Sub LoadCorrectFuel()
        FuelOkListMoto = GetCorrectFuel(TTVehicle.enVehicleType.MOTORBIKE)
        FuelOkListAuto = GetCorrectFuel(TTVehicle.enVehicleType.LIGHT_VEHICLE)
    End Sub

#End Region

#Region "Test Method"

    ''' <summary>
    ''' Reports the result of CompareAccAc2Files since the last ReadFromFile. It is False before any
    ''' read.
    ''' </summary>
    Public ReadOnly Property IsCompatibleWithAlias() As Boolean
        Get
            Return IsCompatibleWithAliasVar
        End Get
    End Property

#End Region

#End Region

End Class

End Namespace
