' Loads one MCTC-related file (ACC, AC2, PRE, PR2 or a result file) through the TTMCTCFile
' subclass chosen by its extension, together with its check file and an optional MCTC ini file,
' and exposes section and entry access over it. Construction reports problems through
' ErrorViewFile instead of exceptions, so callers must read it before using other members. Editing
' one entry goes CreateDataEntry, optionally GetPossibleValuesLst, then VerifyNewValue and
' SetNewValue, all sharing the AllDataEntry state. WriteToFile or WriteToFileAndClose persist
' changes, and CloseFile releases the files. For AC2 input a companion ACC file, when found, is
' loaded as an alias and is written and closed with the main file.
Option Explicit On
Imports System.IO
Imports System.Collections.Specialized

Namespace CyreZo
    <CLSCompliant(True)> _
    Public Class TTViewFileMCTC
        Inherits Dictionary(Of String, Dictionary(Of String, String))
        ''' <summary>
        ''' The loaded file stays Nothing when the constructor returns early with ERR_FILE_CHECK or
        ''' ERR_FILE_MCTC, so every member that delegates to it needs a load that got past those
        ''' checks.
        ''' </summary>
        Private FileMCTC As TTMCTCFile
        ''' <summary>
        ''' Starts at OK, the enum's zero value, and is only ever moved to an error value, by the
        ''' constructor and by the readers below; nothing here resets it.
        ''' </summary>
        Private ErrorViewFileVar As enErrorLoadFile
        ''' <summary>
        ''' Kept as given in the path; every Select below upper-cases it, so .acc and .ACC are
        ''' handled alike.
        ''' </summary>
        Private ExtensionFile As String
        ''' <summary>
        ''' Becomes True only when the file was loaded with a check path; a result file opened
        ''' without one keeps it False.
        ''' </summary>
        Private CanModifyVar As Boolean
        ''' <summary>
        ''' Supplies the format rules read by CreateDataEntry and VerifyNewValue; it stays Nothing
        ''' when no check path was passed.
        ''' </summary>
        Private CheckFileObject As TTConfigurationFile
        ''' <summary>
        ''' Loaded only when an ini path is given; the Q branch of CreateDataEntry reads constant
        ''' tables from it.
        ''' </summary>
        Private MctcIniFileObject As TTConfigurationFile

        Public Enum enErrorLoadFile
            OK
            ERR_FILE_CHECK
            ERR_FILE_MCTC
            ERR_FILE_INI
        End Enum

#Region "Dichiarazione costanti"
        Const ACC As String = ".ACC"
        Const AC2 As String = ".AC2"
        Const PRE As String = ".PRE"
        Const PR2 As String = ".PR2"
        Const PREDEFINEDVALUES = "PredefinedValues"
        Const PREDEFINEDMCTCVALUES = "PredefinedMCTCValues"
        Const NUMEROCOSTANTI = "NumeroCostanti"
        Const COSTANTE = "C"
#End Region

        ''' <summary>
        ''' Protocol level of the loaded file, used to pick the right check file when a folder is
        ''' passed.
        ''' </summary>
        Private MctcType As TTResultFile.enResultMCTCType
        ''' <summary>
        ''' Set only in the AC2 branch of the constructor, when a companion ACC file is found and
        ''' loaded into AliasAccFileMCTC.
        ''' </summary>
        Public AliasExists As Boolean
        Public AliasAccFileMCTC As TTMCTCFile


        ''' <summary>
        ''' Costrutore
        ''' </summary>
        ''' <param name="FileName">Path completo del file ACC,AC2,PRE,PR2,Risultato da caricare</param>
        ''' <param name="CheckFileDir">Path del file di Check, nel caso di file ACC,AC2,PRE,PR2,
        ''' Path della cartella contenente i file col file di Check, nel caso di file Risultato. Per far
        ''' selezionare solo il file giusto invocare SelectRightCheckFile(CheckFileDir, Path.GetExtension(FileName), MCTCType)</param>
        ''' <param name="MCTCIniFileName">Path del file ini AC2 o PR2 (Protocollo 2)</param>
        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal MCTCIniFileName As String, ByVal TipoVeicolo As TTVehicle.enVehicleType, Optional ByVal SpecialFileCheckPathVar As String = "")
            ExtensionFile = System.IO.Path.GetExtension(FileName)
            Dim ExtFile As String = ExtensionFile.ToUpper
            ' Dispatch on the upper-cased extension; anything other than ACC, AC2, PRE or PR2 is
            ' treated as a result file.
            Select Case ExtFile

                ' ACC needs a check path; without one, construction stops with ERR_FILE_CHECK and
                ' no file object.
                Case ACC
                    'Valido solo con Check file
                    If CheckFileDir.Length = 0 Then
                        ErrorViewFileVar = enErrorLoadFile.ERR_FILE_CHECK
                        Return
                    End If
                    'Valido solo con Check file
                    CanModifyVar = True
                    FileMCTC = New TTAc1File(FileName, CheckFileDir)
                    CType(FileMCTC, TTAc1File).ReadFromFile()
                    MctcType = TTResultFile.enResultMCTCType.RESULT_MCTC_1
                ' AC2 needs both a check path and an ini path; a missing ini path is reported as
                ' ERR_FILE_MCTC.
                Case AC2
                    'Valido solo con Check file e con file ini AC2
                    If CheckFileDir.Length = 0 Then
                        ErrorViewFileVar = enErrorLoadFile.ERR_FILE_CHECK
                        Return
                    End If
                    If MCTCIniFileName.Length = 0 Then
                        ErrorViewFileVar = enErrorLoadFile.ERR_FILE_MCTC
                        Return
                    End If
                    'Valido solo con Check file e con file ini AC2
                    CanModifyVar = True
                    FileMCTC = New TTAc2File(FileName, CheckFileDir, MCTCIniFileName)
                    CType(FileMCTC, TTAc2File).ReadFromFile()
                    Dim AccFile As String
                    'TEST se file ACC esiste
                    If Not File.Exists(TTCommonAccPre.TwinName(FileName, ACC)) Then
                        ' When no ACC twin of the AC2 name exists, a second name is built by
                        ' replacing the third character with 9, e.g. AB1XYZ.AC2 becomes
                        ' AB9XYZ.AC2, and the ACC twin of that name becomes the alias if it
                        ' exists.
                        AccFile = IO.Path.GetFileName(FileName).Substring(0, 2) & "9" & IO.Path.GetFileName(FileName).Substring(3)
                        AccFile = Path.Combine(IO.Path.GetDirectoryName(FileName), AccFile)
                        If File.Exists(TTCommonAccPre.TwinName(AccFile, ACC)) Then
                            AliasExists = True
                            AliasAccFileMCTC = New TTAc1File(TTCommonAccPre.TwinName(AccFile, ACC), CheckFileDir)
                            CType(AliasAccFileMCTC, TTAc1File).ReadFromFile()
                        End If
                    Else
                        ' The ACC twin of the same name exists, so it becomes the alias directly.
                        AliasExists = True
                        AliasAccFileMCTC = New TTAc1File(TTCommonAccPre.TwinName(FileName, ACC), CheckFileDir)
                        CType(AliasAccFileMCTC, TTAc1File).ReadFromFile()
                    End If
                    MctcType = TTResultFile.enResultMCTCType.RESULT_MCTC_2
                Case PRE
                    'Valido solo con Check file
                    If CheckFileDir.Length = 0 Then
                        ErrorViewFileVar = enErrorLoadFile.ERR_FILE_CHECK
                        Return
                    End If
                    'Valido solo con Check file
                    CanModifyVar = True
                    FileMCTC = New TTPr1File(FileName, CheckFileDir)
                    CType(FileMCTC, TTPr1File).ReadFromFile()
                    MctcType = TTResultFile.enResultMCTCType.RESULT_MCTC_1
                ' PR2 has the same two requirements as AC2 but no alias lookup, so AliasExists
                ' stays False.
                Case PR2
                    'Valido solo con Check file
                    If CheckFileDir.Length = 0 Then
                        ErrorViewFileVar = enErrorLoadFile.ERR_FILE_CHECK
                        Return
                    End If
                    If MCTCIniFileName.Length = 0 Then
                        ErrorViewFileVar = enErrorLoadFile.ERR_FILE_MCTC
                        Return
                    End If
                    'Valido solo con Check file
                    CanModifyVar = True
                    FileMCTC = New TTPr2File(FileName, CheckFileDir, MCTCIniFileName)
                    CType(FileMCTC, TTPr2File).ReadFromFile()

                    MctcType = TTResultFile.enResultMCTCType.RESULT_MCTC_2
                ' Result files also open without a check path, but then
                ' ReadFromFileAndCheckTypeFile is not called here and CanModify stays False; a
                ' non-empty SpecialFileCheckPathVar selects the four-argument constructor.
                Case Else
                    'Valido con e senza Check file
                    If CheckFileDir.Length = 0 Then
                        FileMCTC = New TTResultFile(FileName, CheckFileDir, TipoVeicolo)
                    Else
                        CanModifyVar = True
                        If SpecialFileCheckPathVar.Length = 0 Then
                            FileMCTC = New TTResultFile(FileName, CheckFileDir, TipoVeicolo)
                        Else
                            FileMCTC = New TTResultFile(FileName, CheckFileDir, SpecialFileCheckPathVar, TipoVeicolo)
                        End If

                        CType(FileMCTC, TTResultFile).ReadFromFileAndCheckTypeFile()
                    End If
                    ' For result files the protocol level comes from the file object, not from the
                    ' extension.
                    MctcType = CType(FileMCTC, TTResultFile).MCTCTypeProtocol
            End Select
            ' A load error in the file object is reported as ERR_FILE_INI and stops construction
            ' before the check and ini files are opened.
            If FileMCTC.ContainsErrors() Then
                ErrorViewFileVar = enErrorLoadFile.ERR_FILE_INI
                Return
            End If

            'Carico il file di check
            If CheckFileDir.Length <> 0 Then
                'Controllo se nei parametri della configurazione è stata passata la cartella contenente il file di Check
                If Directory.Exists(CheckFileDir) Then
                    ' A folder path is narrowed to one check file, chosen by the loaded file's
                    ' extension, the protocol level and the vehicle type; a path that is not a
                    ' folder is used as the check file itself.
                    CheckFileDir = Utilities.SelectRightCheckFile(CheckFileDir, IO.Path.GetExtension(FileMCTC.FileName), MctcType, TipoVeicolo)
                End If
                CheckFileObject = New TTConfigurationFile(CheckFileDir)
                CheckFileObject.ReadFromFile()
            End If

            'Carico il file MCTC se è specificato nei parametri di configurazione
            If MCTCIniFileName.Length <> 0 Then
                ' The ini file is read whenever a path is given, even for ACC, PRE and result
                ' files.
                MctcIniFileObject = New TTConfigurationFile(MCTCIniFileName)
                MctcIniFileObject.ReadFromFile()
            End If

        End Sub
        Public ReadOnly Property ErrorViewFile() As enErrorLoadFile
            Get
                Return ErrorViewFileVar
            End Get
        End Property
        Public ReadOnly Property CanModify() As Boolean
            Get
                Return CanModifyVar
            End Get
        End Property

        Public ReadOnly Property FileInitialized() As TTMCTCFile
            Get
                Return FileMCTC
            End Get
        End Property
        ''' <summary>
        ''' Returns a section's entries, or sets ERR_FILE_INI and returns Nothing when the file
        ''' object reports errors after the read.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal SectionName As String) As StringCollection
            Get
                Dim Cltn As StringCollection
                Cltn = FileMCTC.Item(SectionName)
                If FileMCTC.ContainsErrors Then
                    ErrorViewFileVar = enErrorLoadFile.ERR_FILE_INI
                    Return Nothing
                End If
                Return Cltn
            End Get
        End Property

        ''' <summary>
        ''' Same error pattern as the section reader; a value read while the file object holds
        ''' errors comes back as Nothing.
        ''' </summary>
        Default Public Property Item(ByVal SectionName As String, ByVal EntryName As String) As String
            Get
                Dim RetValue As String
                RetValue = FileMCTC.Item(SectionName, EntryName)
                If FileMCTC.ContainsErrors Then
                    ErrorViewFileVar = enErrorLoadFile.ERR_FILE_INI
                    Return Nothing
                End If
                Return RetValue
            End Get
            Set(ByVal Value As String)
                ' Writes into the loaded file object only; nothing reaches disk until WriteToFile.
                FileMCTC.Item(SectionName, EntryName) = Value
                If Me.AliasExists Then
                End If
            End Set
        End Property

        Public ReadOnly Property FileErrorsList() As TTListErrors
            Get
                Return FileMCTC.ErrorsList
            End Get
        End Property
        ''' <summary>
        ''' Follows the same rule: errors in the file object turn the result into Nothing and set
        ''' ERR_FILE_INI.
        ''' </summary>
        Public Function GetSections() As StringCollection

            Dim StrCol As StringCollection
            StrCol = FileMCTC.GetSections()
            If FileMCTC.ContainsErrors Then
                ErrorViewFileVar = enErrorLoadFile.ERR_FILE_INI
                Return Nothing
            End If
            Return StrCol
        End Function

        Public Function FileContainsWarnings() As Boolean
            Return FileMCTC.ContainsWarnings()
        End Function
        Public Function FileContainsErrors() As Boolean
            Return FileMCTC.ContainsErrors
        End Function

        Public Function FileContainsErrorsOrWarnings() As Boolean
            Return FileMCTC.ContainsErrorsOrWarnings
        End Function
        ''' <summary>
        ''' Closes the main file through the subclass that matches its extension, then the AC2 alias
        ''' when present, then the check and ini files if they were loaded. FileMCTC must exist, so
        ''' call this only after a load that passed the early checks.
        ''' </summary>
        Public Sub CloseFile()
            Dim ExtFile As String = ExtensionFile.ToUpper
            Select Case ExtFile
                Case ACC
                    CType(FileMCTC, TTAc1File).CloseFile()
                Case AC2
                    CType(FileMCTC, TTAc2File).CloseFile()
                    If Me.AliasExists Then
                        CType(AliasAccFileMCTC, TTAc1File).CloseFile()
                    End If
                Case PRE
                    CType(FileMCTC, TTPr1File).CloseFile()
                Case PR2
                    CType(FileMCTC, TTPr2File).CloseFile()
                    If Me.AliasExists Then
                        CType(AliasAccFileMCTC, TTPr1File).CloseFile()
                    End If
                Case Else
                    CType(FileMCTC, TTResultFile).CloseFile()
            End Select
            If CheckFileObject IsNot Nothing Then
                CheckFileObject.CloseFile()
            End If
            If MctcIniFileObject IsNot Nothing Then
                MctcIniFileObject.CloseFile()
            End If

        End Sub
        ''' <summary>
        ''' Scrive i dati contenuti nel file e successivamente lo chiude, liberando le risorse
        ''' </summary>
        Public Sub WriteToFileAndClose()
            ' Saving comes before any close. WriteToFile writes only ACC, AC2, PRE and PR2 files and
            ' the ACC alias, so other kinds are closed without being written.
            WriteToFile()

            Dim ExtFile As String = ExtensionFile.ToUpper
            Select Case ExtFile
                Case ACC
                    CType(FileMCTC, TTAc1File).CloseFile()
                Case AC2
                    CType(FileMCTC, TTAc2File).CloseFile()
                    If Me.AliasExists Then
                        CType(AliasAccFileMCTC, TTAc1File).CloseFile()
                    End If
                Case PRE
                    CType(FileMCTC, TTPr1File).CloseFile()
                Case PR2
                    CType(FileMCTC, TTPr2File).CloseFile()
                    If Me.AliasExists Then
                        CType(AliasAccFileMCTC, TTPr1File).CloseFile()
                    End If
                Case Else
                    CType(FileMCTC, TTResultFile).CloseFile()
            End Select
            If CheckFileObject IsNot Nothing Then
                CheckFileObject.CloseFile()
            End If
            If MctcIniFileObject IsNot Nothing Then
                MctcIniFileObject.CloseFile()
            End If

        End Sub
        ''' <summary>
        ''' Lo effettua solo con file ACC, AC2, PRE, PR2, gli altri vuoti
        ''' </summary>
        Public Sub WriteToFile()
            ' For AC2, the alias ACC file is saved right after the main file when one was loaded.
            Dim ExtFile As String = ExtensionFile.ToUpper
            Select Case ExtFile
                Case ACC
                    CType(FileMCTC, TTAc1File).WriteToFile()
                Case AC2
                    CType(FileMCTC, TTAc2File).WriteToFile()
                    If Me.AliasExists Then
                        CType(AliasAccFileMCTC, TTAc1File).WriteToFile()
                    End If
                Case PRE
                    CType(FileMCTC, TTPr1File).WriteToFile()
                Case PR2
                    CType(FileMCTC, TTPr2File).WriteToFile()
            End Select
        End Sub

        ''' <summary>
        ''' Restituisce la sezione dell'entry specificata dal parametro (Utilizzato solo per file Risultato)
        ''' </summary>
        ''' <param name="EntryName">Nome entry da cu individuare la sezione</param>
        Public Function GetSectionToEntry(ByVal EntryName As String) As String
            ' The section comes back through the second argument and the entry's value is
            ' discarded; an entry name found in several sections reports the section of its first
            ' occurrence.
            Dim TempSection As String = String.Empty
            FileMCTC.GetValueOfTheFirstOccurenceOfEntry(EntryName, TempSection)
            Return TempSection
        End Function

        ''' <summary>
        ''' Holds everything known about the entry being edited: its location, current value,
        ''' check-file format rules and the lists of allowed values.
        ''' </summary>
        Private Structure strDataEntry
            Public SectionName As String
            Public EntryName As String

            Public OldValue As String
            Public TypeValue As Char
            Public NumChars As Int32
            Public NumDecimal As Int32
            Public CanBeManual As Boolean
            Public CanBeEmpty As Boolean
            Public ListPredefinedValues As StringCollection
            Public ListPredefinedValuesAcc As StringCollection
        End Structure
        ''' <summary>
        ''' Shared by CreateDataEntry, GetPossibleValuesLst, VerifyNewValue and SetNewValue, and
        ''' describes one entry at a time.
        ''' </summary>
        Dim AllDataEntry As strDataEntry
        ''' <summary>
        ''' Effettua un caricamento completo di tutte le informazioni relative all'Entry con in nome passato come parametro
        ''' </summary>
        ''' <param name="EntryName">Nome Entry da caricare</param>
        Public Sub CreateDataEntry(ByVal EntryName As String)
            Dim SectName As String = Nothing
            ' Rebuilding the structure also discards any ListPredefinedValuesAcc left by an
            ' earlier GetPossibleValuesLst call.
            AllDataEntry = New strDataEntry
            AllDataEntry.ListPredefinedValues = New StringCollection

            'oltre a caricare il valore corrente mi identifica nel file la sezione completa in cui
            'è presente l'entry
            AllDataEntry.OldValue = FileMCTC.GetValueOfTheFirstOccurenceOfEntry(EntryName, SectName)
            ' SectName was filled by the lookup above, so the edited entry is tied to the section
            ' of its first occurrence.
            AllDataEntry.SectionName = SectName
            AllDataEntry.EntryName = EntryName


            Dim Valore As String
            ' CheckFileObject is used without a Nothing test, so this works only when a check path
            ' was given at construction.
            Valore = CheckFileObject.Item(SectName, EntryName)
            ' An entry with no rule in the check file keeps only its location and old value; the
            ' format fields stay at their defaults, so CanBeEmpty is False.
            If Valore.Length = 0 Then
                Exit Sub
            End If

            Dim ch(0) As Char
            ch(0) = ","c
            ' The rule needs at least five comma-separated fields: mandatory flag, type letter,
            ' manual flag, character count and decimals. For example, 1,P,0,5,2 gives CanBeEmpty
            ' False, TypeValue P, CanBeManual False, NumChars 5 and NumDecimal 2.
            Dim StdMCTC As String() = Valore.Split(ch)
            If StdMCTC(0)(0) = "1"c Then
                AllDataEntry.CanBeEmpty = False
            Else
                AllDataEntry.CanBeEmpty = True
            End If
            AllDataEntry.TypeValue = StdMCTC(1)(0)
            If StdMCTC(2)(0) = "1"c Then
                AllDataEntry.CanBeManual = True
            Else
                AllDataEntry.CanBeManual = False
            End If
            AllDataEntry.NumChars = Convert.ToInt32(StdMCTC(3))
            AllDataEntry.NumDecimal = Convert.ToInt32(StdMCTC(4))


            Dim PredefinedValues As String
            ' The type letter decides how the allowed values are built; any letter other than P, Q
            ' and L leaves ListPredefinedValues empty.
            Select Case AllDataEntry.TypeValue
                ' P: the list is the PredefinedValues entry split on dashes with empty parts
                ' dropped, so A--B-C gives A, B and C.
                Case "P"c  'Predefiniti
                    PredefinedValues = CheckFileObject.Item(TTViewFileMCTC.PREDEFINEDVALUES, EntryName)
                    ch(0) = "-"c
                    StdMCTC = PredefinedValues.Split(ch, StringSplitOptions.RemoveEmptyEntries)
                    For i As Int32 = 0 To StdMCTC.Length - 1
                        AllDataEntry.ListPredefinedValues.Add(StdMCTC(i))
                    Next
                ' Q: each dash-separated item names an ini section whose constants C1 to Cn are
                ' appended to the list.
                Case "Q"c 'Predefinito MCTC
                    Dim StdMctcValues As String()
                    Dim StdMctcValue As String
                    Dim StdNumbersPos As Int32
                    Dim StdSectName As String
                    Dim NumeroCostanti As String
                    Dim NumCaratteri As Int32
                    Dim ValoreStandard As String
                    Dim Trovato As Boolean

                    'Prendo tutti i valori predefinito MCTC
                    PredefinedValues = CheckFileObject.Item(PREDEFINEDMCTCVALUES, EntryName)

                    'Splitto tutti i valori
                    ch(0) = "-"c
                    StdMctcValues = PredefinedValues.Split(ch, StringSplitOptions.RemoveEmptyEntries)
                    For i1 As Int32 = 0 To StdMctcValues.Length - 1
                        Trovato = False

                        'Tolgo i numeri dal nome della sezione

                        StdNumbersPos = StdMctcValues(i1).IndexOf("["c)
                        If StdNumbersPos <> -1 Then

                            StdSectName = StdMctcValues(i1).Substring(0, StdNumbersPos)
                            StdMctcValue = StdMctcValues(i1).Substring(StdNumbersPos)
                            ' Malformed brackets, a bracket body without exactly three comma
                            ' parts, a missing closing parenthesis or a non-numeric n all end the
                            ' whole method, keeping the values added so far.
                            If Not StdMctcValue.EndsWith("]") Or Not StdMctcValue.StartsWith("[") Then
                                'Errore
                                Exit Sub
                            End If
                            StdMctcValue = StdMctcValue.Substring(1, StdMctcValue.Length - 2)
                            ch(0) = ","c
                            Dim MctcValues As String() = StdMctcValue.Split(ch)
                            If MctcValues.Length <> 3 Then
                                'Errore
                                Exit Sub
                            End If
                            Dim PosPar As Int32

                            ' Entry(n) means take the first n characters of that entry's value;
                            ' without parentheses n is -1, no section lookup happens, Trovato
                            ' stays False and the item adds nothing.
                            PosPar = MctcValues(2).IndexOf("("c)
                            If PosPar = -1 Then
                                ' EntryName is reused for the lookup entry; the edited entry's
                                ' name was already stored in AllDataEntry.
                                EntryName = MctcValues(2)
                                NumCaratteri = -1
                            Else
                                If Not MctcValues(2).EndsWith(")") Then
                                    Exit Sub
                                Else
                                    EntryName = MctcValues(2).Substring(0, PosPar)
                                    Try
                                        NumCaratteri = Convert.ToInt32(MctcValues(2).Substring(PosPar + 1, MctcValues(2).Length - PosPar - 2))
                                    Catch ex As SystemException
                                        Exit Sub
                                    End Try
                                End If
                            End If


                            'Verifico se sezione e entry esistono
                            If MctcValues(0).Length = 0 Then
                                ' An empty first part reads the value from the loaded file, and
                                ' any other first part reads it from the ini file; a missing
                                ' section or entry stops the item loop, and with it the method.
                                If FileMCTC.ContainsKey(MctcValues(1)) AndAlso FileMCTC(MctcValues(1)).Contains(EntryName) Then
                                    ValoreStandard = FileMCTC(MctcValues(1), EntryName)
                                Else
                                    'Errore
                                    Exit For
                                End If
                            Else
                                If MctcIniFileObject.ContainsKey(MctcValues(1)) AndAlso MctcIniFileObject(MctcValues(1)).Contains(EntryName) Then
                                    ValoreStandard = MctcIniFileObject(MctcValues(1), EntryName)
                                Else
                                    'Errore
                                    Exit For
                                End If
                            End If

                            'Prendo il numero di costanti dal valore standard
                            If NumCaratteri <> -1 Then
                                ' n must be strictly less than the value's length, otherwise the
                                ' item loop stops.
                                If NumCaratteri >= ValoreStandard.Length Then
                                    'Errore
                                    Exit For
                                End If

                                ' Example: prefix TAB, value AB12 and n 2 give TABAB, and the
                                ' first ini section whose name starts with TABAB is used; if none
                                ' matches, Trovato stays False and the item adds nothing.
                                StdSectName &= ValoreStandard.Substring(0, NumCaratteri)

                                'Vedo se questa sezione esiste
                                Dim ListSect As StringCollection = MctcIniFileObject.GetSections()
                                For i2 As Int32 = 0 To ListSect.Count - 1
                                    If ListSect.Item(i2).StartsWith(StdSectName) Then
                                        StdSectName = ListSect.Item(i2)
                                        Trovato = True
                                        Exit For
                                    End If
                                Next
                            End If

                        Else ' Se non ci sono numeri nel nome della sezione

                            StdSectName = StdMctcValues(i1)
                            Trovato = True

                        End If


                        If Trovato Then


                            ' The chosen section must give NumeroCostanti; any error or warning in
                            ' the ini file ends the method.
                            NumeroCostanti = MctcIniFileObject.Item(StdSectName, TTViewFileMCTC.NUMEROCOSTANTI)
                            If MctcIniFileObject.ContainsErrorsOrWarnings Then
                                Exit Sub
                            End If
                            Dim NNumCostanti As Int32
                            Try
                                ' A non-numeric or oversized count becomes 0, and a count of 0
                                ' ends the method, so later items are not processed.
                                NNumCostanti = Convert.ToInt32(NumeroCostanti)
                            Catch ex As FormatException
                                NNumCostanti = 0
                            Catch ex2 As OverflowException
                                NNumCostanti = 0
                            End Try

                            If NNumCostanti = 0 Then
                                Exit Sub
                            End If

                            ' Constants are read in order as C1, C2 and so on, e.g. a count of 3
                            ' adds C1, C2 and C3.
                            For i As Int32 = 1 To NNumCostanti
                                ValoreStandard = MctcIniFileObject.Item(StdSectName, COSTANTE & i.ToString)
                                AllDataEntry.ListPredefinedValues.Add(ValoreStandard)
                            Next


                        End If
                    Next


                ' L: logical entries allow only S and N.
                Case "L"c  'Logico
                    AllDataEntry.ListPredefinedValues.Add("S")
                    AllDataEntry.ListPredefinedValues.Add("N")
            End Select

        End Sub
        Public ReadOnly Property ListPredefinedValues() As StringCollection
            Get
                Return AllDataEntry.ListPredefinedValues
            End Get
        End Property
        ''' <summary>
        ''' Stays Nothing until GetPossibleValuesLst fills it, and every CreateDataEntry resets it.
        ''' </summary>
        Public ReadOnly Property ListPredefinedValuesAcc() As StringCollection
            Get
                Return AllDataEntry.ListPredefinedValuesAcc
            End Get
        End Property
        ''' <summary>
        ''' Restituisce una lista dei possibili valori di un Entry ACC, solo in caso in cui il Risultato sia Accettabile o Non Accettabile con delle condizioni
        ''' Altrimenti ritorna null
        ''' </summary>
        ''' <param name="EntryName">Nome Entry</param>
        ''' <param name="EntryValue">Valore Entry</param>
        ''' <remarks></remarks>
        Public Sub GetPossibleValuesLst(ByVal EntryName As String, Optional ByRef EntryValue As String = "")
            ' Only an AC2 file with a loaded ACC alias gets a list; otherwise
            ' ListPredefinedValuesAcc keeps whatever it held.
            If Me.AliasExists Then
                Dim SectName As String = Nothing
                Me.FileMCTC.GetValueOfTheFirstOccurenceOfEntry(EntryName, SectName)
                Dim Value As String = Nothing
                Dim TypeCheck As TTAccPre2File.CheckType
                Dim Start As Int32
                Dim LenghtValue As Int32
                Dim ValueMCTC As String = Nothing
                Dim CondSplit As String() = Nothing

                ' An empty EntryValue is replaced with the entry's current value; because the
                ' parameter is ByRef, the caller sees that value.
                If EntryValue = String.Empty Then
                    EntryValue = Me.FileMCTC.Item(SectName, EntryName)
                End If
                ' The check kind and the split values used below come back through TypeCheck and
                ' CondSplit.
                TTAccPre2File.GetPossibleValuesLst(Me.AliasAccFileMCTC, SectName, EntryName, EntryValue, Value, ValueMCTC, CondSplit, TypeCheck, Start, LenghtValue)


                Select Case TypeCheck
                    ' NOTCOMPARE, like any kind not listed, leaves the list untouched.
                    Case TTAccPre2File.CheckType.NOTCOMPARE
                        Exit Sub
                    Case TTAccPre2File.CheckType.EQUALS
                        Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                        Me.AllDataEntry.ListPredefinedValuesAcc.Add(EntryValue)
                        Exit Sub
                    Case TTAccPre2File.CheckType.YEAR
                        Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                        ' Takes characters 4 to 7 of the value, e.g. 01022015 gives 2015, so the
                        ' value must be at least eight characters long.
                        Dim Year As String = EntryValue.Substring(4, 4)
                        Me.AllDataEntry.ListPredefinedValuesAcc.Add(Year)
                        Exit Sub

                    Case TTAccPre2File.CheckType.DIGITS_SUM
                        Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                        Dim NumSum As Int32 = 0
                        Dim SumS As String = EntryValue
                        ' S counts as 1 and N as 0, then the digits are summed, e.g. SN3 gives
                        ' 1+0+3 = 4; the value must hold only digits, S and N for Convert.ToInt32
                        ' to succeed.
                        SumS = SumS.Replace("S", "1")
                        SumS = SumS.Replace("N", "0")
                        For i As Int32 = 0 To SumS.Length - 1
                            NumSum += Convert.ToInt32(SumS(i).ToString)
                        Next
                        SumS = NumSum.ToString()
                        Me.AllDataEntry.ListPredefinedValuesAcc.Add(SumS)


                        Exit Sub
                    Case TTAccPre2File.CheckType.CONDITION
                        ' Without split values, the list holds just the current value.
                        If CondSplit Is Nothing Then
                            'Errore
                            Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                            Me.AllDataEntry.ListPredefinedValuesAcc.Add(EntryValue)
                        Else
                            Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                            For Each pv As String In CondSplit
                                Me.AllDataEntry.ListPredefinedValuesAcc.Add(pv)
                            Next
                        End If
                        Exit Sub
                    ' NONE leaves the Select and gets the same handling as CONDITION below.
                    Case TTAccPre2File.CheckType.NONE
                    Case Else
                        Exit Sub
                End Select

                If CondSplit Is Nothing Then
                    'Errore
                    Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                    Me.AllDataEntry.ListPredefinedValuesAcc.Add(EntryValue)
                Else
                    Me.AllDataEntry.ListPredefinedValuesAcc = New StringCollection()
                    For Each pv As String In CondSplit
                        Me.AllDataEntry.ListPredefinedValuesAcc.Add(pv)
                    Next
                End If

            End If

        End Sub

        'Controllo inserimento nuovo valore nell'entry 
        Public Function VerifyNewValue(ByVal NewValue As String) As Boolean
            ' Hands the check file to the file object when it has none or an empty one, so the
            ' format check has rules to apply.
            If FileMCTC.CheckFile Is Nothing OrElse FileMCTC.CheckFile.Count = 0 Then
                FileMCTC.CheckFile = CheckFileObject
            End If
            ' Uses the rules stored by CreateDataEntry, which must have run for the same entry;
            ' Not CanBeEmpty is passed as the mandatory flag.
            Return FileMCTC.VerifyValueFormat(AllDataEntry.SectionName, AllDataEntry.EntryName, NewValue, Not AllDataEntry.CanBeEmpty, AllDataEntry.TypeValue, AllDataEntry.CanBeManual, AllDataEntry.NumChars, AllDataEntry.NumDecimal, CyreZo.enPosition.NONE, Nothing)
        End Function
        Public Sub SetNewValue(ByVal NewValue As String)
            ' Goes through the two-key Item setter, so the change stays in memory until
            ' WriteToFile.
            Item(AllDataEntry.SectionName, AllDataEntry.EntryName) = NewValue
        End Sub


    End Class

End Namespace
