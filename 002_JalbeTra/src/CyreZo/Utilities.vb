' Shared helpers for vehicle data files and their check files. The search functions build one
' result from two search objects: TTSearchAc2File or TTSearchPr2File gives the first list, and
' TTSearchAc1File or TTSearchPr1File gives a second list. Entries in the second list are dropped
' when a first-list file name matches them. The SelectRightCheckFile overloads look for check
' files in a given directory, then in a Check_MCTCNet subdirectory chosen by a number. Other
' members remove duplicate plates, test file names, compare configuration files entry by entry,
' expand "*" and "**" path prefixes and gather the errors found when a file is read; DirVisaName
' is module state that CreatePathValue reads.
Imports System.IO
Imports System.Text
Imports System.Collections.Specialized

Namespace CyreZo
    Public Module Utilities

        Private Const PREDEFINEDVALUESSECTION As String = "PredefinedValues"
        Private Const DESCRIZIONEVEICOLO As String = "DescrizioneVeicolo"
        ''' <summary>
        ''' Prefix of check file names; joined with "*" and an extension it forms the search
        ''' pattern, e.g. "Check_*.ac2".
        ''' </summary>
        Private Const CHECK As String = "Check_"
        Private Const ACC As String = ".acc"
        Private Const AC2 As String = ".ac2"
        Private Const PRE As String = ".pre"
        Private Const PR2 As String = ".pr2"
        ''' <summary>
        ''' Subdirectory searched when the check directory itself lacks the files; a digit is
        ''' appended, giving e.g. "Check_MCTCNet2".
        ''' </summary>
        Private Const DIR_CHECK As String = "Check_MCTCNet"

        ''' <summary>
        ''' Length that a successful match of RegexFileNameString must have; the pattern is
        ''' anchored, so a match is either the whole eight-digit name or empty with length 0.
        ''' </summary>
        Private Const MAX_FILE_NAME_DIMENSION As Integer = 8
        Private Const RegexFileNameString As String = "^[0-9]{8}$"

        Private Const VISAPLANET As String = "VISAPLAnet"

        ''' <summary>
        ''' Ranges and single code points in regex escape form without enclosing brackets, so a
        ''' pattern has to wrap it in [ ] to use it as a character class.
        ''' </summary>
        Friend Const Regexx20x255String As String = "\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020" & _
                                                     "\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090" & _
                                                     "\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161" & _
                                                     "\u203A\u0153\u009D\u017E\u0178"


        ''' <summary>
        ''' Directory name that CreatePathValue looks for in the current directory, matched without
        ''' regard to case; it starts as VISAPLANET.
        ''' </summary>
        Private DirVisaNameVar As String = VISAPLANET
        ''' <summary>
        ''' Module-wide, so a new value affects every later CreatePathValue call in the process.
        ''' </summary>
        Public Property DirVisaName As String
            Get
                Return DirVisaNameVar
            End Get
            Set(ByVal value As String)
                DirVisaNameVar = value
            End Set
        End Property


        ''' <summary>
        ''' No lane filter and no check file path: both are passed as empty strings, and
        ''' SearchAccFiles reads an empty lane as all lanes.
        ''' </summary>
        Public Function SearchAllAccAndAc2Files(ByVal PathSearchFiles As String) As TTListInfoVehicles
            Return SearchAccFiles(PathSearchFiles, String.Empty, String.Empty)
        End Function

        ''' <summary>
        ''' An empty lane returns Nothing instead of searching everything; the one-argument overload
        ''' is the way to get all lanes.
        ''' </summary>
        Public Function SearchAllAccAndAc2Files(ByVal PathSearchFiles As String, ByVal NumberLane As String) As TTListInfoVehicles
            If NumberLane.Length = 0 Then
                Return Nothing
            End If
            Return SearchAccFiles(PathSearchFiles, NumberLane, String.Empty)
        End Function

        ''' <summary>
        ''' Same as the two-argument overload, but CheckFile is handed on to both search objects as
        ''' their check file path.
        ''' </summary>
        Public Function SearchAllAccAndAc2Files(ByVal PathSearchFiles As String, ByVal NumberLane As String, ByVal CheckFile As String) As TTListInfoVehicles
            If NumberLane.Length = 0 Then
                Return Nothing
            End If
            Return SearchAccFiles(PathSearchFiles, NumberLane, CheckFile)
        End Function

        ''' <summary>
        ''' ResultList gets the first search's list, then the second search's list without the
        ''' entries that already have a first-list counterpart. If the first search object or its
        ''' search reports an error, the list comes back empty, not Nothing; if only the second one
        ''' fails, the first list alone is returned. With WantAllACCFile True the second list is
        ''' added unfiltered.
        ''' </summary>
        Private Function SearchAccFiles(ByVal PathSearchFiles As String, ByVal NumberLane As String, ByVal CheckFilePath As String, Optional ByVal WantAllACCFile As Boolean = False) As TTListInfoVehicles
            Dim ResultList As New TTListInfoVehicles

            Dim TTSearchFiles As New TTSearchAc2File(PathSearchFiles, CheckFilePath)
            Dim FlagError As Boolean = True
            ' FlagError stays True only while every step so far reported OK; a False value skips
            ' both later blocks.
            If TTSearchFiles.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                FlagError = False
            End If
            Dim ListActiveFiles As TTListInfoVehicles = Nothing
            If FlagError Then
                If NumberLane.Length = 0 Then
                    ListActiveFiles = TTSearchFiles.SearchFiles
                Else
                    ListActiveFiles = TTSearchFiles.SearchFiles(NumberLane)
                End If
                If TTSearchFiles.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                    FlagError = False
                End If
            End If
            If FlagError Then
                ResultList.Add(ListActiveFiles)
                'Search files with ACC extension
                Dim TTSearchAcc As New TTSearchAc1File(PathSearchFiles, CheckFilePath)
                ' A failure in the second search is not fatal: the first list, already added, is
                ' returned on its own.
                If TTSearchAcc.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                    Return ResultList
                End If
                Dim ListInactiveFiles As TTListInfoVehicles
                If NumberLane.Length = 0 Then
                    ListInactiveFiles = TTSearchAcc.SearchFiles
                Else
                    ListInactiveFiles = TTSearchAcc.SearchFiles(NumberLane)
                End If

                If TTSearchAcc.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                    Return ResultList
                End If

                ' Skips the name comparison below, so entries with a first-list counterpart are
                ' kept too.
                If WantAllACCFile Then
                    ResultList.Add(ListInactiveFiles)
                    Return ResultList
                End If

                Dim TTListInactiveNew As New TTListInfoVehicles

                'Compare the two list
                For Each InactiveVehicleElem As TTVehicle In ListInactiveFiles
                    Dim InsertFlag As Boolean = True
                    For Each ActiveVehicleElem As TTVehicle In ListActiveFiles
                        'Remove from the list those vehicles for which exist the corresponding Active file
                        If Path.GetFileNameWithoutExtension(ActiveVehicleElem.FileName) = Path.GetFileNameWithoutExtension(InactiveVehicleElem.FileName) Then
                            'If exist an active file, different from the inactive one, this inactive file wouldn't be insered into the final list
                            InsertFlag = False
                            Exit For
                        Else
                            ' Builds the counterpart name with the third character set to "9":
                            ' "12345678.ac2" gives "12" + "9" + "45678.ac2" = "12945678.ac2", so a
                            ' second-list "12945678.acc" is also dropped. First-list names shorter
                            ' than three characters make Substring throw here.
                            Dim FhyNameSupposedToInactive As String = Path.GetFileName(ActiveVehicleElem.FileName).Substring(0, 2) + "9" + Path.GetFileName(ActiveVehicleElem.FileName).Substring(3)
                            If Path.GetFileNameWithoutExtension(FhyNameSupposedToInactive) = Path.GetFileNameWithoutExtension(InactiveVehicleElem.FileName) Then
                                'If exist an active file, different from the inactive one, this inactive file wouldn't be insered into the final list
                                InsertFlag = False
                                Exit For
                            End If
                        End If
                    Next
                    ' InsertFlag is still True only when no first-list entry matched by either
                    ' rule.
                    If InsertFlag Then
                        TTListInactiveNew.Add(InactiveVehicleElem)
                    End If
                Next

                ResultList.Add(TTListInactiveNew)
            End If
            Return ResultList
        End Function

        ''' <summary>
        ''' Removes from MyListOfVehicles every copy of each non-empty plate that appears more than
        ''' once. Returns every copy removed, or Nothing when there are no duplicates. Plates are
        ''' compared with case. Example: plates A,B,A gives the result [A(2), A(0)] and leaves the
        ''' list as [B].
        ''' </summary>
        Public Function GetDoublePlates(ByRef MyListOfVehicles As TTListInfoVehicles) As TTListInfoVehicles
            Dim TTListOfDoublePlates As TTListInfoVehicles = Nothing
            ' Walks from the end so that removals never shift the indexes still to be visited;
            ' index 0 is reached only as a k below.
            For i As Integer = MyListOfVehicles.Count - 1 To 1 Step -1
                ' Entries with Nothing or empty plates are never removed: they are skipped as i,
                ' and a non-empty plate never equals them as k.
                If MyListOfVehicles(i).Plate IsNot Nothing AndAlso MyListOfVehicles(i).Plate.Length > 0 Then
                    Dim TTListElementToRemove As New List(Of Integer)
                    ' k runs downwards, so TTListElementToRemove holds indexes in descending
                    ' order.
                    For k As Integer = i - 1 To 0 Step -1
                        If String.Equals(MyListOfVehicles(i).Plate, MyListOfVehicles(k).Plate) Then
                            ' Every copy removed is recorded, the plate's last copy first.
                            If TTListOfDoublePlates Is Nothing Then
                                TTListOfDoublePlates = New TTListInfoVehicles
                            End If
                            ' The list is still empty only at the first match for this i, so the
                            ' entry at i is added once.
                            If TTListElementToRemove.Count = 0 Then TTListOfDoublePlates.Add(MyListOfVehicles(i))
                            TTListOfDoublePlates.Add(MyListOfVehicles(k))
                            TTListElementToRemove.Add(k)
                        End If
                    Next
                    ' i is removed first because it is above every k, and the k indexes follow in
                    ' descending order, so no removal moves an entry still to be removed. Example
                    ' A,A,A: remove 2, then 1, then 0.
                    If TTListElementToRemove.Count > 0 Then
                        'Remove the last
                        MyListOfVehicles.RemoveAt(i)

                        For k As Integer = 0 To TTListElementToRemove.Count - 1
                            MyListOfVehicles.RemoveAt(TTListElementToRemove(k))
                        Next

                        ' Every k removed sat below i, so the remaining entries before i end at
                        ' index i - count - 1, and lowering i by count makes Next land there.
                        ' Tracing A,B,A: i goes from 2 to 1, and the check below ends the loop
                        ' since only B is left.
                        i = i - TTListElementToRemove.Count
                    End If
                End If
                ' With one entry or none left no pair remains, so the loop ends early.
                If MyListOfVehicles.Count <= 1 Then
                    Exit For
                End If
            Next
            Return TTListOfDoublePlates
        End Function

        ''' <summary>
        ''' Like SearchAllAccAndAc2Files, but over the Pr2 and Pr1 search objects; an empty lane and
        ''' check path mean no filter.
        ''' </summary>
        Public Function SearchAllPreAndPr2Files(ByVal PathSearchFiles As String) As TTListInfoVehicles
            Return SearchPreFiles(PathSearchFiles, String.Empty, String.Empty)
        End Function
        ''' <summary>
        ''' An empty lane returns Nothing rather than all files.
        ''' </summary>
        Public Function SearchAllPreAndPr2Files(ByVal PathSearchFiles As String, ByVal NumberLane As String) As TTListInfoVehicles
            If NumberLane.Length = 0 Then
                Return Nothing
            End If
            Return SearchPreFiles(PathSearchFiles, NumberLane, String.Empty)
        End Function
        ''' <summary>
        ''' CheckFile is passed to both search objects as their check file path.
        ''' </summary>
        Public Function SearchAllPreAndPr2Files(ByVal PathSearchFiles As String, ByVal NumberLane As String, ByVal CheckFile As String) As TTListInfoVehicles
            If NumberLane.Length = 0 Then
                Return Nothing
            End If
            Return SearchPreFiles(PathSearchFiles, NumberLane, CheckFile)
        End Function

        ''' <summary>
        ''' Same flow and error rules as SearchAccFiles: TTSearchPr2File gives the first list and
        ''' TTSearchPr1File the second, filtered unless WantAllPREFile is True.
        ''' </summary>
        Private Function SearchPreFiles(ByVal PathSearchFiles As String, ByVal NumberLane As String, ByVal CheckFilePath As String, Optional ByVal WantAllPREFile As Boolean = False) As TTListInfoVehicles
            Dim ResultList As New TTListInfoVehicles

            Dim TTSearchFiles As New TTSearchPr2File(PathSearchFiles, CheckFilePath)
            Dim FlagError As Boolean = True
            If TTSearchFiles.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                FlagError = False
            End If
            Dim ListActiveFiles As TTListInfoVehicles = Nothing
            If FlagError Then
                If NumberLane.Length = 0 Then
                    ListActiveFiles = TTSearchFiles.SearchFiles
                Else
                    ListActiveFiles = TTSearchFiles.SearchFiles(NumberLane)
                End If
                If TTSearchFiles.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                    FlagError = False
                End If
            End If
            If FlagError Then
                ResultList.Add(ListActiveFiles)
                'Search files with PRE extension
                Dim TTSearchAcc As New TTSearchPr1File(PathSearchFiles, CheckFilePath)
                ' As in SearchAccFiles, a failure here returns the first list alone.
                If TTSearchAcc.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                    Return ResultList
                End If
                Dim ListInactiveFiles As TTListInfoVehicles
                If NumberLane.Length = 0 Then
                    ListInactiveFiles = TTSearchAcc.SearchFiles
                Else
                    ListInactiveFiles = TTSearchAcc.SearchFiles(NumberLane)
                End If

                If TTSearchAcc.ErrorObject.ErrorCode <> TTErrorClass.enErrorCode.OK Then
                    Return ResultList
                End If

                If WantAllPREFile Then
                    ResultList.Add(ListInactiveFiles)
                    Return ResultList
                End If

                Dim TTListInactiveNew As New TTListInfoVehicles

                'Compare the two list
                For Each InactiveVehicleElem As TTVehicle In ListInactiveFiles
                    Dim InsertFlag As Boolean = True
                    For Each ActiveVehicleElem As TTVehicle In ListActiveFiles
                        'Remove from the list those vehicles for which exist the corresponding Active file
                        If Path.GetFileNameWithoutExtension(ActiveVehicleElem.FileName) = Path.GetFileNameWithoutExtension(InactiveVehicleElem.FileName) Then
                            'If exist an active file, different from the inactive one, this inactive file wouldn't be insered into the final list
                            InsertFlag = False
                            Exit For
                        Else
                            ' First-list names shorter than three characters make Substring throw
                            ' here as well.
                            Dim FhyNameSupposedToInactive As String = Path.GetFileName(ActiveVehicleElem.FileName).Substring(0, 2) + "9" + Path.GetFileName(ActiveVehicleElem.FileName).Substring(3)
                            If Path.GetFileNameWithoutExtension(FhyNameSupposedToInactive) = Path.GetFileNameWithoutExtension(InactiveVehicleElem.FileName) Then
                                'If exist an active file, different from the inactive one, this inactive file wouldn't be insered into the final list
                                InsertFlag = False
                                Exit For
                            End If
                        End If
                    Next
                    If InsertFlag Then
                        TTListInactiveNew.Add(InactiveVehicleElem)
                    End If
                Next

                ResultList.Add(TTListInactiveNew)
            End If
            Return ResultList
        End Function

        ''' <summary>
        ''' Returns a wildcard path, not a single file. Example: CheckFileDir "C:\Cfg" and ".AC2"
        ''' become ".ac2" and number "2". If C:\Cfg holds Check_a.ac2 the result is
        ''' "C:\Cfg\Check_*.ac2"; otherwise it is the same pattern inside C:\Cfg\Check_MCTCNet2 if
        ''' that folder holds Check_a.ac2; otherwise it is an empty string.
        ''' </summary>
        Friend Function SelectRightCheckFile(ByVal CheckFileDir As String, ByVal ExtensionFile As String) As String
            ' Check files are named in lower case, like the extensions above.
            ExtensionFile = ExtensionFile.ToLower()
            If Not Directory.Exists(CheckFileDir) Then
                Return String.Empty
            End If

            Dim MCTCCheckFilePath As String
            'Check the settings file according to the first digit of the FileName
            Dim FilesArray() As String
            FilesArray = Directory.GetFiles(CheckFileDir, CHECK + "*" + ExtensionFile)
            Dim NumberString As String = String.Empty
            'Search only the first number inside the ExtensionFile string
            For i As Integer = 0 To ExtensionFile.Length - 1
                If Char.IsDigit(ExtensionFile(i)) Then
                    NumberString += ExtensionFile(i)
                ElseIf NumberString.Length > 0 Then
                    Exit For
                End If
            Next
            If NumberString.Length = 0 Then
                NumberString = "1"
            End If
            ' Check_a with the extension must exist; a directory holding only other Check_ files
            ' for it does not count, and the subdirectory is tried.
            If (FilesArray.Length > 0 And File.Exists(Path.Combine(CheckFileDir, "Check_a" + ExtensionFile))) Then
                'Find the config file in the current directory
                MCTCCheckFilePath = Path.Combine(CheckFileDir, CHECK + "*" + ExtensionFile)
            Else
                ' The subdirectory is used only when the main directory fails; when neither has
                ' the file, callers get an empty string rather than Nothing.
                If Directory.Exists(Path.Combine(CheckFileDir, DIR_CHECK + NumberString)) Then
                    'Find the config file in the sub directory
                    FilesArray = Directory.GetFiles(Path.Combine(CheckFileDir, DIR_CHECK + NumberString), CHECK + "*" + ExtensionFile)
                    If (FilesArray.Length > 0 And File.Exists(Path.Combine(Path.Combine(CheckFileDir, DIR_CHECK + NumberString), "Check_a" + ExtensionFile))) Then
                        'Find the config file in the sub directory
                        MCTCCheckFilePath = Path.Combine(Path.Combine(CheckFileDir, DIR_CHECK + NumberString), CHECK + "*" + ExtensionFile)
                    Else
                        Return String.Empty
                    End If
                Else
                    Return String.Empty
                End If
            End If
            Return MCTCCheckFilePath
        End Function

        ''' <summary>
        ''' Maps each of the four types to its extension and lets the string overload do the search;
        ''' any other value gives an empty string.
        ''' </summary>
        Friend Function SelectRightCheckFile(ByVal CheckFileDir As String, ByVal TypeMCTCFile As TTAccPreFile.enAccPreMCTCType) As String
            Dim ExtensionFile As String
            Select Case TypeMCTCFile
                Case TTAccPreFile.enAccPreMCTCType.ACC_MCTC_1
                    ExtensionFile = ACC
                Case TTAccPreFile.enAccPreMCTCType.ACC_MCTC_2
                    ExtensionFile = AC2
                Case TTAccPreFile.enAccPreMCTCType.PRE_MCTC_1
                    ExtensionFile = PRE
                Case TTAccPreFile.enAccPreMCTCType.PRE_MCTC_2
                    ExtensionFile = PR2
                Case Else
                    Return String.Empty
            End Select

            Return SelectRightCheckFile(CheckFileDir, ExtensionFile)
        End Function

        ''' <summary>
        ''' Returns one concrete file, named Check_ plus a letter for the vehicle type plus the
        ''' lower-cased extension: a heavy vehicle with ".PR2" gives "Check_p.pr2". The result type
        ''' picks the subdirectory number, "2" only for RESULT_MCTC_2 and "1" otherwise. NONE, an
        ''' unknown vehicle type or a missing file all give an empty string.
        ''' </summary>
        Friend Function SelectRightCheckFile(ByVal CheckFileDir As String, ByVal ExtensionFile As String, ByVal TypeMCTCFile As TTResultFile.enResultMCTCType, ByVal TipoVeicolo As TTVehicle.enVehicleType) As String
            ExtensionFile = ExtensionFile.ToLower()
            If TypeMCTCFile = TTResultFile.enResultMCTCType.NONE Then
                Return String.Empty
            End If
            If Not Directory.Exists(CheckFileDir) Then
                Return String.Empty
            End If
            'Check the settings file according to the first digit of the FileName
            Dim FilesArray() As String
            ' Pattern search: any Check_ file with this extension counts here, and the exact file
            ' is tested below.
            FilesArray = Directory.GetFiles(CheckFileDir, CHECK + "*" + ExtensionFile)
            Dim NumberString As String
            Dim FileNameString As String = CHECK
            Dim MCTCCheckFilePath As String = Nothing
            If TypeMCTCFile = TTResultFile.enResultMCTCType.RESULT_MCTC_1 Then
                NumberString = "1"
            ElseIf TypeMCTCFile = TTResultFile.enResultMCTCType.RESULT_MCTC_2 Then
                NumberString = "2"
            Else
                NumberString = "1"
            End If


            If TipoVeicolo = TTVehicle.enVehicleType.LIGHT_VEHICLE Then
                FileNameString += "a" + ExtensionFile
            ElseIf TipoVeicolo = TTVehicle.enVehicleType.HEAVY_VEHICLE Then
                FileNameString += "p" + ExtensionFile
            ElseIf TipoVeicolo = TTVehicle.enVehicleType.MOTORBIKE Then
                FileNameString += "m" + ExtensionFile
            Else
                Return String.Empty
            End If

            If (FilesArray.Length > 0 AndAlso File.Exists(Path.Combine(CheckFileDir, FileNameString))) Then
                'Find the config file in the current directory
                MCTCCheckFilePath = Path.Combine(CheckFileDir, FileNameString)
            Else
                If Directory.Exists(Path.Combine(CheckFileDir, DIR_CHECK + NumberString)) Then
                    'Find the config file in the sub directory
                    FilesArray = Directory.GetFiles(Path.Combine(CheckFileDir, DIR_CHECK + NumberString), FileNameString)
                    If (FilesArray.Length > 0 And File.Exists(Path.Combine(Path.Combine(CheckFileDir, DIR_CHECK + NumberString), FileNameString))) Then
                        'Find the config file in the sub directory
                        MCTCCheckFilePath = Path.Combine(Path.Combine(CheckFileDir, DIR_CHECK + NumberString), FileNameString)
                    Else
                        Return String.Empty
                    End If
                Else
                    Return String.Empty
                End If
            End If
            Return MCTCCheckFilePath
        End Function

        ''' <summary>
        ''' True only when the name before the extension is exactly eight digits and begins with the
        ''' current two-digit year from Date.Now: "12000345.pre" passes only while that year is
        ''' "12", so the same name can pass on one call and fail on a later one.
        ''' </summary>
        Friend Function VerifyMCTCFileName(ByVal [FileName] As String) As Boolean
            Dim TmpFileName As String = Path.GetFileNameWithoutExtension(FileName)
            ' Match gives an empty match of Length 0 on failure and the whole eight-character name
            ' on success.
            If (Text.RegularExpressions.Regex.Match(TmpFileName, RegexFileNameString).Length <> MAX_FILE_NAME_DIMENSION) Then
                Return False
            End If
            'Check the year
            Dim MyDateTime As Date = Date.Now
            Dim TmpStringYear As String = MyDateTime.ToString("yy")
            ' IndexOf must be 0: the year digits elsewhere in the name, as in "00120000" for "12",
            ' do not count.
            If TmpFileName.IndexOf(TmpStringYear) <> 0 Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' True when every file in the list exists and matches the first one. A file with the same
        ''' name, size and last write time is taken as equal without being read. Any other file is
        ''' parsed, and both files must have the same section names, the same key names per section
        ''' and equal values, compared with case and in any order. An empty collection makes
        ''' ListOfFiles(0) throw; a single existing file gives True.
        ''' </summary>
        Public Function VerifyListOfFile(ByVal ListOfFiles As System.Collections.Specialized.StringCollection) As Boolean
            'Select the first file as comparition file
            Dim FileSys1 As New FileInfo(ListOfFiles(0))
            If Not FileSys1.Exists Then
                Return False
            End If
            Dim ReadCurrentFile As TTConfigurationFile = Nothing
            For i As Integer = 1 To ListOfFiles.Count - 1
                'Compare all files of the list with FileSys1
                Dim FileSys2 As New FileInfo(ListOfFiles(i))
                If Not FileSys2.Exists Then
                    Return False
                End If

                If Not String.Equals(FileSys1.Name, FileSys2.Name) Or Not (FileSys1.Length = FileSys2.Length) Or Not (Date.Compare(FileSys1.LastWriteTime, FileSys2.LastWriteTime) = 0) Then
                    'Read the configuration of the compare file and of the current file
                    If ReadCurrentFile Is Nothing Then
                        ReadCurrentFile = New TTConfigurationFile(ListOfFiles(0))
                        ReadCurrentFile.ReadFromFile()
                    End If
                    Dim ReadConfigFile As New TTConfigurationFile(ListOfFiles(i))
                    ReadConfigFile.ReadFromFile()

                    'Verify if exist for all sections the corresponding sections
                    Dim Sections As StringCollection = ReadCurrentFile.GetSections
                    Dim SectionsConfig As StringCollection = ReadConfigFile.GetSections
                    ' Equal counts, plus finding each name of the first file in the other, mean
                    ' both have the same names as long as neither repeats a name.
                    If Not (Sections.Count = SectionsConfig.Count) Then
                        ReadCurrentFile.CloseFile()
                        ReadConfigFile.CloseFile()
                        Return False
                    End If
                    For j As Integer = 0 To Sections.Count - 1
                        'Find the corresponding section of SectionConfig
                        Dim SectionName As String = Sections(j)
                        Dim IndexSec As Integer = SectionsConfig.IndexOf(SectionName)
                        If IndexSec = -1 Then
                            ReadCurrentFile.CloseFile()
                            ReadConfigFile.CloseFile()
                            Return False
                        End If

                        Dim Keys As StringCollection = ReadCurrentFile.Item(Sections(j))
                        Dim KeysConfig As StringCollection = ReadConfigFile.Item(SectionsConfig(IndexSec))
                        'Verify if exist for all keys the corresponding keys
                        If Not (Keys.Count = KeysConfig.Count) Then
                            ReadCurrentFile.CloseFile()
                            ReadConfigFile.CloseFile()
                            Return False
                        End If
                        For k As Integer = 0 To Keys.Count - 1
                            'Find the corresponding key of KeyConfig
                            Dim KeyName As String = Keys(k)
                            Dim IndexKey As Integer = KeysConfig.IndexOf(KeyName)
                            If IndexKey = -1 Then
                                ReadCurrentFile.CloseFile()
                                ReadConfigFile.CloseFile()
                                Return False
                            End If
                            ' Values are looked up through each file's own section and key names,
                            ' so only the texts matter, not the order.
                            If Not String.Equals(ReadCurrentFile.Item(Sections(j), Keys(k)), ReadConfigFile.Item(SectionsConfig(IndexSec), KeysConfig(IndexKey))) Then
                                ReadCurrentFile.CloseFile()
                                ReadConfigFile.CloseFile()
                                Return False
                            End If
                        Next
                    Next
                    ' The compared file is closed before the next one is read, so at most two
                    ' files are open at a time.
                    ReadConfigFile.CloseFile()
                End If
            Next
            If ReadCurrentFile IsNot Nothing Then
                ReadCurrentFile.CloseFile()
            End If
            Return True
        End Function

        ''' <summary>
        ''' Expands path markers at the start of Value. "**\" means StartPath: the current directory
        ''' cut just after the last occurrence of DirVisaName and ending in a separator, or the
        ''' parent of the current directory when the name is absent. "*\" means the root of the
        ''' system directory. Example: in "D:\App\VISAPLAnet\bin", "**\Cfg\a.ini" becomes
        ''' "D:\App\VISAPLAnet\Cfg\a.ini", and "*\Temp" becomes "D:\Temp" when the system directory
        ''' is on D:.
        ''' </summary>
        Public Function CreatePathValue(ByVal Value As String, Optional ByVal ModelUsesPathReplaceOnlyStartString As Boolean = True) As String
            'Replace for the value the current path
            'StartPath is the path of the visaplanet directory
            Dim StartPath As String = Directory.GetCurrentDirectory
            Dim DirWithLastChar As Integer = StartPath.LastIndexOf(DirVisaNameVar, StringComparison.InvariantCultureIgnoreCase)
            If DirWithLastChar <> -1 Then
                ' Ends StartPath with a separator either way. In "D:\App\VISAPLAnet\bin" the name
                ' is at 7, and 7 + 10 < 21, so Substring(0, 18) keeps "D:\App\VISAPLAnet\"; a
                ' directory that ends in the name gets the separator appended.
                StartPath = If(DirWithLastChar + DirVisaNameVar.Length < StartPath.Length, StartPath.Substring(0, DirWithLastChar + DirVisaNameVar.Length + 1), StartPath & Path.DirectorySeparatorChar)
            Else
                ' Directory.GetParent gives a path without a trailing separator, unlike the branch
                ' above.
                StartPath = Directory.GetParent(StartPath).FullName
            End If

            'StartRootPath is the path of the installation disk
            Dim StartRootPath As String
            Dim MyWindowsDir As String = System.Environment.SystemDirectory
            Try
                StartRootPath = Path.GetPathRoot(MyWindowsDir)
            Catch ex As Exception
                ' Falls back to the root of the current directory if the root of the system directory
                ' cannot be read (as under Mono).
                StartRootPath = Path.GetPathRoot(Directory.GetCurrentDirectory)
            End Try

            ' "**" is tested before "*" because a "**" value also starts with "*".
            If Value.StartsWith("**") Then
                ' Replace removes every "**\" in Value, not only the leading one.
                Value = Value.Replace("**\", String.Empty)
                ' The markers and "..\" are matched with a literal backslash, whatever
                ' Path.DirectorySeparatorChar is.
                If Not Value.StartsWith("..\") Then
                    Value = Path.Combine(StartPath, Value)
                Else
                    'Count the number of "..\" string
                    Dim Posizione1 As Integer = 0
                    Dim NumberOfOccurence As Integer = 0
                    Dim LastPos As Integer = 0
                    ' Counts every "..\" in Value, not only the leading ones, and LastPos ends
                    ' just after the last one.
                    Do
                        Posizione1 = Value.IndexOf("..\", Posizione1)
                        If Posizione1 <> -1 Then
                            NumberOfOccurence += 1
                            'Cut the "..\" string
                            Posizione1 += 3
                            'Keep the last position
                            LastPos = Posizione1
                        End If
                    Loop While Posizione1 <> -1
                    'Cut the value; remains for example: Fluent (from: ..\..\Fluent)
                    Value = Value.Substring(LastPos)

                    'Search the start path, that is the last directory in the starting path
                    If (StartPath.EndsWith(Path.DirectorySeparatorChar)) Then
                        ' Dropping the trailing separator lets the first LastIndexOf below find
                        ' the separator before the last directory name.
                        StartPath = StartPath.Remove(StartPath.Length - 1)
                    End If
                    Posizione1 = StartPath.Length - 1
                    ' Each pass moves LastPos back one separator: "D:\App\VISAPLAnet" with one
                    ' "..\" gives LastPos 6, so StartPath becomes "D:\App" and "**\..\Fluent" ends
                    ' as "D:\App\Fluent". Climbing past the first separator leaves LastPos at -1,
                    ' and then the Substring below or the next LastIndexOf throws.
                    For j As Integer = 0 To NumberOfOccurence - 1
                        LastPos = StartPath.LastIndexOf(Path.DirectorySeparatorChar, Posizione1)
                        Posizione1 = LastPos - 1
                    Next
                    'Take only the required part of the Path of the Old Conf
                    StartPath = StartPath.Substring(0, LastPos)
                    'Combine the required path with the new path of the new File
                    Value = Path.Combine(StartPath, Value)
                End If
            ElseIf Value.StartsWith("*") Then
                Value = Value.Replace("*\", String.Empty)
                Value = Path.Combine(StartRootPath, Value)
            End If

            ' Only with the flag False are markers inside the text replaced as well; "**" takes
            ' precedence, and when it is present "*\" is left as it is.
            If Not ModelUsesPathReplaceOnlyStartString Then
                If Value.IndexOf("**") <> -1 Then
                    ' Replace inserts StartPath exactly as built above, with no separator added
                    ' between it and the rest.
                    Value = Value.Replace("**\", StartPath)
                ElseIf Value.IndexOf("*") <> -1 Then
                    Value = Value.Replace("*\", StartRootPath)
                End If
            End If
            Return Value
        End Function


        ''' <summary>
        ''' Returns the errors and warnings of a .pre or .pr2 file. An empty list, never Nothing,
        ''' means no problems. Any other extension also gives an empty list; the extension match
        ''' ignores case. MctcFileName is used only for .pr2.
        ''' </summary>
        Public Function IsFilePrePr2Ok(ByVal FileName As String, ByVal CheckFileDir As String, Optional ByVal MctcFileName As String = Nothing) As TTListErrors
            'Swith the extension
            'Read the file with the check specific of PR1 or PR2
            If String.Equals(Path.GetExtension(FileName), PRE, StringComparison.OrdinalIgnoreCase) Then
                ' Errors are copied before CloseFile, and the file is closed on both paths out of
                ' this block.
                Dim MyPreFile As New TTPr1File(FileName, CheckFileDir)
                MyPreFile.ReadFromFile()
                If MyPreFile.ContainsErrorsOrWarnings Then
                    Dim Errors As TTListErrors = CopyOfErrors(MyPreFile.ErrorsList)
                    MyPreFile.CloseFile()
                    Return Errors
                End If
                MyPreFile.CloseFile()
            End If
            ' A separate test rather than ElseIf; a file matches at most one of the two
            ' extensions.
            If String.Equals(Path.GetExtension(FileName), PR2, StringComparison.OrdinalIgnoreCase) Then
                Dim MyPre2File As New TTPr2File(FileName, CheckFileDir, MctcFileName)
                MyPre2File.ReadFromFile()
                If MyPre2File.ContainsErrorsOrWarnings Then
                    Dim Errors As TTListErrors = CopyOfErrors(MyPre2File.ErrorsList)
                    MyPre2File.CloseFile()
                    Return Errors
                End If
                MyPre2File.CloseFile()
            End If
            Return New TTListErrors
        End Function

        ''' <summary>
        ''' A copy of a file's errors: CloseFile empties the file's own list.
        ''' </summary>
        Friend Function CopyOfErrors(ByVal Errors As TTListErrors) As TTListErrors
            Dim Copy As New TTListErrors
            For Each ErrorObject As TTErrorClass In Errors
                Copy.Add(ErrorObject)
            Next
            Return Copy
        End Function

        ''' <summary>
        ''' Mirrors IsFilePrePr2Ok for .acc and .ac2: an empty list means no problems or another
        ''' extension. MctcFileName defaults to an empty string here, not Nothing, and only
        ''' TTAc2File receives it.
        ''' </summary>
        Public Function IsFileAccAc2Ok(ByVal FileName As String, ByVal CheckFileDir As String, Optional ByVal MctcFileName As String = "") As TTListErrors
            'Swith the extension
            'Read the file with the check specific of AC1 or AC2
            If String.Equals(Path.GetExtension(FileName), ACC, StringComparison.OrdinalIgnoreCase) Then
                Dim MyAc1File As New TTAc1File(FileName, CheckFileDir)
                MyAc1File.ReadFromFile()
                If MyAc1File.ContainsErrorsOrWarnings Then
                    Dim Errors As TTListErrors = CopyOfErrors(MyAc1File.ErrorsList)
                    MyAc1File.CloseFile()
                    Return Errors
                End If
                MyAc1File.CloseFile()
            End If
            If String.Equals(Path.GetExtension(FileName), AC2, StringComparison.OrdinalIgnoreCase) Then
                Dim MyAc2File As New TTAc2File(FileName, CheckFileDir, MctcFileName)
                MyAc2File.ReadFromFile()
                If MyAc2File.ContainsErrorsOrWarnings Then
                    Dim Errors As TTListErrors = CopyOfErrors(MyAc2File.ErrorsList)
                    MyAc2File.CloseFile()
                    Return Errors
                End If
                MyAc2File.CloseFile()
            End If
            Return New TTListErrors
        End Function

    End Module

End Namespace
