#Region "Imports"

Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
#End Region

Namespace CyreZo
  ''' <summary>
  ''' Class that ovverride the System.Collections.Generic.Dictionary(Of String, Dictionary(Of String, String)) class. 
  ''' The declaration of the class [it's not possible declare it in a generic way because NET it's not MFC].
  ''' Target is to create a class that manages INI files or MCTC files in a standard and specific way.
  ''' The class are declared MustInherit because it's not possible use it directly;
  ''' it's possible to use it only through creating other children classes.
  ''' In the inheritance model, the description  class is simple and static: what it's specific and dynamic it's 
  ''' implemented in the sub-classes.
  ''' To the correct management of a specific file, it's created a specific sub-class for the specific file.
  ''' Key factors to develop a sub-class are:
  '''    1] Create a class that parse and check a specific file  to assure a correctness management of the file.
  '''    2] Create a class that load every sections and values in memory using generic ReadFromFile(...) methods declared.
  '''    3] Create a class that create public methods (GetValueOfEntry,...), catching 2] informations,
  '''    that are easy to use and comprehensive than the generic series.
  '''    4] By user request to optionally write informations in the file [coming from 2]], create correctly public 
  '''    methods for adding/modifing entries/values on the specific file.   The class writes preserving  
  '''    the order of the sections; for a specific section, the class preserves the order of the entry of the section.
  '''    5] Share for any INI file and MCTC file the same method name implement the functionality of the methods,
  '''    so as much it's possible you must do the same logic use.
  ''' </summary>
  ''' <remarks>
  ''' this calss implements a dictionary of (Of String, Dictionary(Of String, String)), where 
  ''' the first collection contains the all the sections;
  ''' the Dictionary(Of String, String) contains entries and relative values;
  ''' it's possible to use the dictionary throw the indexer.
  ''' The main function is  <EM>ReadFromFile</EM>, where the file it's used to 
  ''' populate the Dictionary to use it as a memory access.
  ''' It's possible to write the file throw <EM>WriteToFile</EM> function.
  ''' </remarks>
  <CLSCompliant(True)> Public MustInherit Class CyreZo
    Inherits Dictionary(Of String, Dictionary(Of String, String))

#Region "Variables"

    ''' <summary>
    ''' Variable that holds the file name of the file.
    ''' It's assigned from the constructors of the class.
    ''' </summary>
    Private FileNameVar As String

    ''' <summary>
    ''' Variable that contain the errors that are generated during the handling of the file.
    ''' </summary>
    Private ErrorObjectVar As TTListErrors

    ''' <summary>
    ''' Variable that contain all the path of the files in memory.
    ''' This variable it's operative when a ReadFromFile method of the classes  will be implemented.
    ''' </summary>
    Private Shared FilesInMemory As System.Collections.Specialized.StringCollection

    ''' <summary>
    ''' Variable that holds the statement of the entire file.
    ''' </summary>
    Protected ReadAllFileVar As String

    ''' <summary>
    ''' Variable that contain the total byte dimension of the file.
    ''' </summary>
    Private TotalFileDimensionVar As Integer

    ''' <summary>
    ''' Variable that contain the total number of the line of the file.
    ''' </summary>
    Private TotalNumberLineVar As Integer

    ''' <summary>
    ''' Flag that manage the status of the file [for writing or not].
    ''' </summary>
    Private isFileForWriteOnlyVar As Boolean

#Region "Helper variables for checking purposes"
    ''' <summary>
    ''' Variable that contains space is permitted between the char of the file.
    ''' </summary>
    Private AreSpacesPermittedVar As Boolean = True

    Private TypeFileVar As enTypeFile
    ''' <summary>
    ''' Flag that highlights that the file contains an error in the start carachter of the file during the parsing
    ''' phase.
    ''' </summary>
    Protected ErrorStartChar As Boolean

#End Region

    ''' <summary>
    ''' Number format with the point as decimal separator and no group separator.
    ''' </summary>
    Protected nfi As NumberFormatInfo

#End Region

#Region "API"

    ''' <summary>
    ''' Managed profile write, in the code page of MyStreamReader and MyStreamWriter: merges pKeyName=pString into section
    ''' pAppName of the file, or creates the file. A key is updated in place, a missing key is added
    ''' at the end of its section and a missing section at the end of the file. Section and key
    ''' names match case-insensitively, and every line ends with CRLF. Each call writes the file,
    ''' so a call with pAppName Nothing (the flush) has nothing left to do. The function returns
    ''' False when the write fails.
    ''' </summary>
    Protected Shared Function WritePrivateProfileString(ByVal pAppName As String, _
                                                        ByVal pKeyName As String, _
                                                        ByVal pString As String, _
                                                        ByVal pFilename As String) As Boolean
      If pAppName Is Nothing Then Return True
      Dim FilePath As String = pFilename.Replace("\"c, Path.DirectorySeparatorChar)
      Try
        Dim Lines As New List(Of String)
        If File.Exists(FilePath) Then
          Using Reader As New MyStreamReader(FilePath)
            Lines.AddRange(Reader.ReadToEnd().Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None))
          End Using
        End If
        ' The empty piece after the last line end is not a line.
        If Lines.Count > 0 AndAlso Lines(Lines.Count - 1).Length = 0 Then Lines.RemoveAt(Lines.Count - 1)
        Dim NewLine As String = pKeyName & "=" & pString
        Dim SectionStart As Integer = Lines.FindIndex(Function(l) String.Equals(l.Trim(), "[" & pAppName & "]", StringComparison.OrdinalIgnoreCase))
        If SectionStart < 0 Then
          Lines.Add("[" & pAppName & "]")
          Lines.Add(NewLine)
        Else
          Dim InsertAt As Integer = SectionStart + 1
          Dim i As Integer = SectionStart + 1
          While i < Lines.Count AndAlso Not Lines(i).TrimStart().StartsWith("[")
            Dim Equal As Integer = Lines(i).IndexOf("="c)
            If Equal > 0 AndAlso String.Equals(Lines(i).Substring(0, Equal).Trim(), pKeyName, StringComparison.OrdinalIgnoreCase) Then
              Lines(i) = NewLine
              InsertAt = -1
              Exit While
            End If
            If Lines(i).Trim().Length > 0 Then InsertAt = i + 1
            i += 1
          End While
          If InsertAt >= 0 Then Lines.Insert(InsertAt, NewLine)
        End If
        Using Writer As New MyStreamWriter(FilePath, False)
          Writer.Write(String.Join(vbCrLf, Lines) & vbCrLf)
        End Using
        Return True
      Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        Return False
      End Try
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Base constructor; 
    ''' only accept the file name; the file it's not readed nor populated.
    ''' </summary>
    Protected Sub New(ByVal FileName As String)
      Me.FileNameVar = FileName
      Me.ErrorObjectVar = New TTListErrors
      ' FilesInMemory is shared by every instance and created once, by the first constructor.
      If FilesInMemory Is Nothing Then _
       FilesInMemory = New System.Collections.Specialized.StringCollection
      ' -1 marks that no file has been read yet. ReadAndCheckFile sets both values.
      TotalFileDimensionVar = -1
      TotalNumberLineVar = -1
      ' A fresh object writes through WritePrivateProfileString, which merges entries into
      ' whatever the file already holds. ReadFromFile switches this off.
      isFileForWriteOnlyVar = True
      ErrorStartChar = False
      ' With "." as the decimal separator and no group separator, numbers read and written through
      ' nfi do not depend on the machine culture. Double.Parse("1234.5", nfi) is 1234.5 even where
      ' the culture uses a comma.
      nfi = New NumberFormatInfo
      nfi.NumberDecimalSeparator = "."
      nfi.NumberGroupSeparator = ""

    End Sub

#End Region

#Region "Properties/Indexes"

    ''' <summary>
    ''' Get/Set the path of the file.
    ''' </summary>
    Public Property FileName() As String
      Get
        Return FileNameVar
      End Get
      Set(ByVal Value As String)
        FileNameVar = Value
      End Set
    End Property

    ''' <summary>
    ''' Property that get/set a list of errors.
    ''' Errors are recorded during the handling of the file.
    ''' </summary>
    Public Property ErrorsList() As TTListErrors
      Get
        Return ErrorObjectVar
      End Get
      Friend Set(ByVal Value As TTListErrors)
        ErrorObjectVar = Value
      End Set
    End Property

    ''' <summary>
    ''' Property ReadAllFile that contains the totality of the statement of the file.
    ''' </summary>
    Protected ReadOnly Property ReadAllFile() As String
      Get
        ' Never returns Nothing, so the Split, StartsWith and EndsWith calls on it need no null
        ' check.
        If ReadAllFileVar Is Nothing Then ReadAllFileVar = String.Empty
        Return ReadAllFileVar
      End Get
    End Property

    ''' <summary>
    ''' Indexer property that set/get, given a section and an entry, the value of the entry.
    ''' </summary>
    Default Public Shadows Property Item(ByVal SectionName As String, ByVal EntryName As String) As String
      Get
        Return GetValue(SectionName, EntryName)
      End Get
      Set(ByVal Value As String)
        SetValue(SectionName, EntryName, Value)
      End Set
    End Property

    ''' <summary>
    ''' Indexer property that reads only the Entries of a given section.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal SectionName As String) As StringCollection
      Get
        Return GetEntries(SectionName)
      End Get
    End Property

    ''' <summary>
    ''' Property that allow/deny to permit spaces into definition of entry.
    ''' </summary>
    Protected Property AreSpacesPermitted() As Boolean
      Get
        Return AreSpacesPermittedVar
      End Get
      Set(ByVal value As Boolean)
        AreSpacesPermittedVar = value
      End Set
    End Property

    ''' <summary>
    ''' Property that gives the  information that  file  it's for write only.
    ''' </summary>
    Public ReadOnly Property isFileForWriteOnly() As Boolean
      Get
        Return Me.isFileForWriteOnlyVar
      End Get
    End Property

    ''' <summary>
    ''' Read only property that gives as output back the name of the last section of the 
    ''' current file.
    ''' </summary>
    Protected ReadOnly Property GetLastSectionName() As String
      Get
        Dim Sections As StringCollection = GetSections()
        ' Needs at least one section. With none, the index is -1 and StringCollection throws.
        Return Sections.Item(Sections.Count - 1)
      End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Base Method that reads  and  populates the object from a file.
    ''' </summary>
    Protected Sub ReadFromFile(ByVal isCheckNecessary As Boolean)
      'The file are readed and check entirely;
      'in any case the writing is always allowed.
      Me.ErrorObjectVar.Clear()
      ' The error list was cleared just before, so the checks below see only this read's problems.
      ' This flag is set before any early exit. Once a read is attempted, even a failing one,
      ' WriteToFile rewrites the whole file from memory instead of writing entry by entry through
      ' WritePrivateProfileString.
      isFileForWriteOnlyVar = False

      'Check the file name [dimension].
      If FileName Is Nothing OrElse FileName.Length = 0 Then
        AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_NAME,
                       TTErrorClass.enErrorType.ERROR_TYPE)
        Exit Sub
      End If

      'Check if the file is already open in memory.
      If FilesInMemory.IndexOf(FileName) > -1 Then
      End If

      'Assures that the file exist.
      If Not File.Exists(FileName) Then
        AddErrorToList(TTErrorClass.enErrorCode.ERR_FIND_FILE,
                       TTErrorClass.enErrorType.ERROR_TYPE)
        Exit Sub
      End If

      'Read all the file and put in a string local variable.
      Dim fileStreamReader As StreamReader = Nothing
      Try
        fileStreamReader = New MyStreamReader(FileNameVar)
        ReadAllFileVar = fileStreamReader.ReadToEnd()
      Catch ex As IOException
        AddErrorToList(TTErrorClass.enErrorCode.ERR_FIND_FILE,
                       TTErrorClass.enErrorType.ERROR_TYPE)
        Exit Sub
      Finally
        If fileStreamReader IsNot Nothing Then
          fileStreamReader.Close()
        End If
      End Try

      'Check if there are problems introduced by ReadToEnd function
      If ContainsErrorsOrWarnings() Then Exit Sub

      'Check that the last characters on the file are the combination "\r\n".
      If Not ReadAllFile.EndsWith(vbCrLf) Then
        ' A missing final CRLF only records a temporary error for MCTC files, and reading goes on.
        ' For any other type it is an error and the file is not parsed.
        If TypeFile = CyreZo.enTypeFile.MCTC Then
          AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_FORMAT,
                         TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
        Else
          AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_FORMAT,
                         TTErrorClass.enErrorType.ERROR_TYPE)
          Exit Sub
        End If
      End If

      'Check that the first carachter of the file is [.
      If Not ReadAllFile.StartsWith("[") Then
        ' An MCTC file that does not start with "[" is only flagged through ErrorStartChar, for
        ' the subclass to judge. Any other type records an error and stops.
        If TypeFile = CyreZo.enTypeFile.MCTC Then
          ErrorStartChar = True
        Else
          ErrorStartChar = True
          AddErrorToList(TTErrorClass.enErrorCode.ERR_START_CHAR,
                         TTErrorClass.enErrorType.ERROR_TYPE)
          Exit Sub
        End If
      End If

      'Parse, load in memory and populate the collection.
      MyBase.Clear()
      ReadAndCheckFile(isCheckNecessary)
      ' Only ERROR_TYPE or WARNING_TYPE entries stop here. A file that raised only temporary
      ' errors during parsing is still registered in FilesInMemory.
      If ContainsErrorsOrWarnings() Then
        Exit Sub
      End If

      'Adds file name to the list of files read in memory.
      FilesInMemory.Add(FileNameVar)
    End Sub

    ''' <summary>
    ''' Method that closing the file.
    ''' Used to reset the variable use in memory.
    ''' Function implemented in child class not used.
    ''' </summary>
    Protected Sub CloseFile()
      MyBase.Clear()
      Me.ErrorObjectVar.Clear()
      FilesInMemory.Remove(FileNameVar)
      ReadAllFileVar = String.Empty
      TotalFileDimensionVar = -1
      TotalNumberLineVar = -1
      FileNameVar = String.Empty
      ' This is added after the list was cleared, so UNUSED is the only entry, which is what
      ' isUnsedFile tests for. It carries an empty file name because FileNameVar was cleared just
      ' above.
      AddErrorToList(TTErrorClass.enErrorCode.UNUSED,
                     TTErrorClass.enErrorType.ERROR_TYPE)
    End Sub

    ''' <summary>
    ''' Method that write the file and closes it.
    ''' Used when a file has not to be used anymore.
    ''' Function implemented in child class not used.
    ''' </summary>
    Protected Sub WriteToFileAndClose()
      ' Write first, because CloseFile empties the sections and the file name that WriteToFile
      ' needs.
      WriteToFile()
      CloseFile()
    End Sub

    ''' <summary>
    ''' Method that write the object in a file.
    ''' Function implemented in child class not used.
    ''' </summary>
    Protected Sub WriteToFile()
      If isFileForWriteOnly Then
        Dim CurrentFolder As String
        ' WritePrivateProfileString looks for a bare file name in the Windows directory, so a name
        ' without a folder gets ".\" to keep it in the current directory. The rewrite branch below
        ' opens FileName as given.
        If String.Equals(Path.GetFileName(FileName), FileName) Then
          CurrentFolder = ".\" & FileName
        Else
          CurrentFolder = FileName
        End If
        Dim n As Integer
        Dim m As Integer
        Dim SectionsCollection As System.Collections.Specialized.StringCollection = GetSections()
        Dim Entries As System.Collections.Specialized.StringCollection
        Dim OperationCorrect As Boolean
        For n = 0 To SectionsCollection.Count - 1
          Entries = Me.Item(SectionsCollection(n))
          For m = 0 To Entries.Count - 1
            OperationCorrect = WritePrivateProfileString(SectionsCollection(n), _
                                                         Entries(m), _
                                                         Me.Item(SectionsCollection(n), _
                                                                 Entries(m)), _
                                                         CurrentFolder)
            If Not OperationCorrect Then
              AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
              Exit Sub
            End If
          Next
        Next
        'Close the file
        WritePrivateProfileString(Nothing, Nothing, Nothing, CurrentFolder)
      Else
        'Build a complete string
        Dim WholeString As String = String.Empty
        Dim Sections As StringCollection = GetSections()
        For i As Integer = 0 To Sections.Count - 1
          ' Every line, the last one included, ends with CRLF, which keeps the file passing the
          ' trailing CRLF check in ReadFromFile. With no sections the file is written empty.
          WholeString = WholeString & "[" & Sections(i) & "]" & vbCrLf
          Dim entries As StringCollection = Me.Item(Sections(i))
          For j As Integer = 0 To entries.Count - 1
            WholeString = WholeString & entries(j) & "=" & Me.Item(Sections(i), _
                                                                   entries(j)) & vbCrLf
          Next
        Next
        Dim SR As StreamWriter = Nothing
        Try
          'default encoding
          SR = New MyStreamWriter(FileName, False)
          'it doesn't appends the text to the file.
          SR.Write(WholeString)
        Catch ex As IOException
          AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE,
                         TTErrorClass.enErrorType.ERROR_TYPE)
        Finally
          If SR IsNot Nothing Then
            SR.Close()
          End If
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Method that write the file but give priority to a  section in the file that will be put in the top-list.
    ''' Function implmented in child class not used.
    ''' </summary>
    Protected Sub WriteToFile(ByVal SpecialSection As String)
      WriteToFile(SpecialSection, String.Empty)
    End Sub

    ''' <summary>
    ''' Method that write the file but give priority to a section and to an entry of the section,
    ''' that will be put in the top-list.
    ''' Function implmented in child classes not used.
    ''' </summary>
    Protected Sub WriteToFile(ByVal SpecialSection As String, ByVal SpecialEntry As String)
      ' An empty SpecialSection writes nothing at all. Nothing throws when Length is read.
      If SpecialSection.Length = 0 Then Exit Sub
      If Me.isFileForWriteOnly Then
        Dim CurrentFolder As String
        If String.Equals(Path.GetFileName(FileName), FileName) Then
          CurrentFolder = ".\" & FileName
        Else
          CurrentFolder = FileName
        End If
        Dim n As Integer
        Dim m As Integer
        Dim SectionsCollection As System.Collections.Specialized.StringCollection = GetSections()
        Dim Entries As System.Collections.Specialized.StringCollection
        Dim OperationCorrect As Boolean
        For n = 0 To SectionsCollection.Count - 1
          Entries = Me.Item(SectionsCollection(n))
          For m = 0 To Entries.Count - 1
            OperationCorrect = WritePrivateProfileString(SectionsCollection(n), _
                                                         Entries(m), _
                                                         Me.Item(SectionsCollection(n), _
                                                                 Entries(m)), _
                                                         CurrentFolder)
            If Not OperationCorrect Then
              AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
              Exit Sub
            End If
          Next
        Next
        'Close the file
        WritePrivateProfileString(Nothing, Nothing, Nothing, CurrentFolder)

        Dim SR As StreamReader = Nothing
        Dim NewReadToEnd As String = String.Empty
        Try
          'default encoding
          SR = New MyStreamReader(FileNameVar)
          NewReadToEnd = SR.ReadToEnd
        Catch ex As IOException
          AddErrorToList(TTErrorClass.enErrorCode.ERR_FIND_FILE,
                         TTErrorClass.enErrorType.ERROR_TYPE)
          Exit Sub
        Finally
          If SR IsNot Nothing Then
            SR.Close()
          End If
        End Try
        Dim startIndex As Integer = NewReadToEnd.IndexOf(SpecialSection)
        ' IndexOf of an empty string returns 0. With no SpecialEntry, the condition below tests
        ' startIndex alone.
        Dim startIndex2 As Integer = NewReadToEnd.IndexOf(SpecialEntry)
        If startIndex = -1 Or (SpecialEntry.Length > 0 AndAlso startIndex2 <= startIndex) Then
          Dim InsertAtTheTopOfTheFile As New StringBuilder(String.Empty)
          InsertAtTheTopOfTheFile.Append("[")
          InsertAtTheTopOfTheFile.Append(SpecialSection)
          InsertAtTheTopOfTheFile.Append("]")
          InsertAtTheTopOfTheFile.Append(vbCrLf)
          If SpecialEntry.Length > 0 Then
            InsertAtTheTopOfTheFile.Append(SpecialEntry)
            InsertAtTheTopOfTheFile.Append("=")
            InsertAtTheTopOfTheFile.Append(vbCrLf)
          End If
          InsertAtTheTopOfTheFile.Append(NewReadToEnd)
          Dim SW As StreamWriter = Nothing
          Try
            'default encoding
            SW = New MyStreamWriter(FileNameVar, False)
            ' WriteLine adds one more CRLF after text that already ends with one.
            SW.WriteLine(InsertAtTheTopOfTheFile.ToString())
          Catch ex As IOException
            AddErrorToList(TTErrorClass.enErrorCode.ERR_FIND_FILE,
                           TTErrorClass.enErrorType.ERROR_TYPE)
            Exit Sub
          Finally
            If SW IsNot Nothing Then
              SW.Close()
            End If
          End Try

        End If

      Else
        Dim WholeString As String = String.Empty
        Dim Sections As StringCollection = GetSections()
        ' The special section goes first only if it exists; otherwise the file is written in the
        ' usual order. The loop below skips it by an exact, case-sensitive comparison.
        If Sections.Contains(SpecialSection) Then
          WholeString = WholeString & "[" & SpecialSection & "]" & vbCrLf
          Dim entries As StringCollection = Me.Item(SpecialSection)
          For j As Integer = 0 To entries.Count - 1
            WholeString = WholeString & entries(j) & "=" & Me.Item(SpecialSection, _
                                                                   entries(j)) & vbCrLf
          Next
        End If
        For i As Integer = 0 To Sections.Count - 1
          If Not (String.Equals(Sections(i), SpecialSection)) Then
            WholeString = WholeString & "[" & Sections(i) & "]" & vbCrLf
            Dim entries As StringCollection = Me.Item(Sections(i))
            For j As Integer = 0 To entries.Count - 1
              WholeString = WholeString & entries(j) & "=" & Me.Item(Sections(i), _
                                                                     entries(j)) & vbCrLf
            Next
          End If
        Next
        Dim SR As StreamWriter = Nothing
        Try
          'default encoding
          SR = New MyStreamWriter(FileName, False)
          'it doesn't appends the text to the file.
          SR.Write(WholeString)
        Catch ex As IOException
          AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
        Finally
          If SR IsNot Nothing Then
            SR.Close()
          End If
        End Try
      End If
    End Sub

    Protected Function ComputeErrorLineNumber(ByVal EntryName As String, _
                                              ByVal Value As String) As Integer
      Return ComputeErrorLineNumber(EntryName & "=" & Value)
    End Function

    Protected Function ComputeErrorLineNumber(ByVal Line As String) As Integer
      Dim SplitSeparators(0) As String
      SplitSeparators(0) = vbCrLf
      ' StringSplitOptions.None keeps empty lines, so the index matches the physical line. The
      ' first exact match wins and is returned 1-based. -1 means no line equals the text, for
      ' example once the line was trimmed during parsing.
      Dim WholeFileStringArray As String() = ReadAllFile.Split(SplitSeparators, _
                                                               System.StringSplitOptions.None)
      For i As Integer = 0 To WholeFileStringArray.Length - 1
        If String.Equals(WholeFileStringArray(i), Line) Then
          Return i + 1
        End If
      Next
      Return -1
    End Function

    Protected Sub RemoveSection(ByVal SectionName As String)
      ' A missing section records a warning, which then counts in ContainsErrorsOrWarnings.
      If Not Remove(SectionName) Then _
         AddErrorToList(SectionName, _
                        String.Empty, _
                        -1, _
                        TTErrorClass.enErrorCode.ERR_REMOVING_SECTION, _
                        TTErrorClass.enErrorType.WARNING_TYPE)
    End Sub

    Protected Sub RemoveEntry(ByVal SectionName As String, _
                              ByVal EntryName As String)
      ' The section must exist, because MyBase.Item throws KeyNotFoundException otherwise.
      Dim SectionCollection As Dictionary(Of String, String) = MyBase.Item(SectionName)
      If SectionCollection.Remove(EntryName) Then
        MyBase.Item(SectionName) = SectionCollection
        ' Removing the last entry removes the section too, so this path never leaves an empty
        ' section.
        If SectionCollection.Count = 0 Then
          'Entry was the last one in the section: removing section
          RemoveSection(SectionName)
        End If
        Exit Sub
      Else
        AddErrorToList(SectionName, _
                       EntryName, _
                       -1, _
                       TTErrorClass.enErrorCode.ERR_REMOVING_ENTRY, _
                       TTErrorClass.enErrorType.WARNING_TYPE)
      End If
    End Sub

    Public Function GetEntriesAndValues(ByVal SectionName As String) As NameValueCollection
      Dim toRet As New NameValueCollection
      Dim sc As StringCollection = Me.Item(SectionName)
      ' Any error or warning already in the list, not only one for this section, makes this return
      ' an empty collection. A missing section gives an empty collection and records no error.
      If ContainsErrorsOrWarnings() Then Return toRet
      For i As Integer = 0 To sc.Count - 1
        Dim Value As String = Me.Item(SectionName, sc(i))
        If Not ContainsErrorsOrWarnings() Then
          toRet.Add(sc(i), Value)
        End If
      Next
      Return toRet
    End Function

    Protected Function Contains(ByVal SectionName As String, _
                                ByVal EntryName As String) As Boolean
      If ContainsKey(SectionName) Then
        If Not Me.Item(SectionName).Contains(EntryName) Then _
           Return False
      Else
        Return False
      End If
      Return True
    End Function

    Protected Function GetEntries(ByVal SectionName As String) As StringCollection
      ' Returns a new collection of names, so changing it does not change the object. A missing
      ' section gives an empty collection without an error.
      Dim toRet As New StringCollection
      If Not ContainsKey(SectionName) Then Return toRet
      Dim Entries As Dictionary(Of String, String).KeyCollection = MyBase.Item(SectionName).Keys
      For Each Entry As String In Entries
        toRet.Add(Entry)
      Next
      Return toRet
    End Function

    Protected Function GetValues(ByVal SectionName As String) As StringCollection
      Dim toRet As New StringCollection
      Dim Entries As StringCollection = Me.Item(SectionName)
      ' Same rule as GetEntriesAndValues: any error or warning recorded earlier, even for another
      ' section, ends the call with an empty collection.
      If ContainsErrorsOrWarnings() Then
        AddErrorToList(SectionName, _
                       String.Empty, _
                       ComputeErrorLineNumber(SectionName), _
                       TTErrorClass.enErrorCode.ERR_SECTION_NOT_FOUND, _
                       TTErrorClass.enErrorType.ERROR_TYPE)
        Return toRet
      End If
      For i As Integer = 0 To Entries.Count - 1
        Dim Value As String = Me.Item(SectionName, Entries(i))
        If ContainsErrorsOrWarnings() Then
          AddErrorToList(SectionName, _
                         String.Empty, _
                         ComputeErrorLineNumber(SectionName), _
                         TTErrorClass.enErrorCode.ERR_SECTION_NOT_FOUND, _
                         TTErrorClass.enErrorType.ERROR_TYPE)
          Return toRet
        End If
        toRet.Add(Value)
      Next
      Return toRet
    End Function

    Protected Function isLastEntryOfFile(ByVal SectionName As String, _
                                         ByVal EntryName As String) As Boolean
      If Not String.Equals(GetLastSectionName, SectionName) Then Return False
      Dim Entries As StringCollection = GetEntries(SectionName)
      ' Reached only when SectionName is the last section. That section needs at least one entry,
      ' or the index is -1 and the call throws.
      If Not String.Equals(Entries.Item(Entries.Count - 1), EntryName) Then Return False
      Return True
    End Function

    Public Function ContainsEntry(ByVal EntryName As String) As String
      Dim Sections As StringCollection = GetSections()
      If Sections.Count = 0 Then
        ' Returns the value from the first section, in key order, that holds the entry, or Nothing
        ' when none does.
        Return Nothing
      End If
      For i As Integer = 0 To Sections.Count - 1
        Dim Entries As StringCollection = Me.Item(Sections(i))
        If Entries.Contains(EntryName) Then
          Return Me.Item(Sections(i), EntryName)
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' Adds a missing section or entry, overwrites an existing value, and never records an error.
    ''' </summary>
    Protected Overloads Sub Add(ByVal SectionName As String, _
                                ByVal EntryName As String, _
                                ByVal ValueName As String)
      'Add a new section
      If Not ContainsKey(SectionName) Then
        Dim EntriesAndValues As New Dictionary(Of String, String)
        EntriesAndValues.Add(EntryName, ValueName)
        MyBase.Add(SectionName, EntriesAndValues)
      Else
        Dim EntriesAndValues As Dictionary(Of String, String) = MyBase.Item(SectionName)
        'Add or modify an existing entry of an input section
        If Not EntriesAndValues.ContainsKey(EntryName) Then
          EntriesAndValues.Add(EntryName, ValueName)
          MyBase.Item(SectionName) = EntriesAndValues
        Else
          EntriesAndValues.Item(EntryName) = ValueName
        End If
      End If
    End Sub

    'Overload of the previous Add method:
    'accept a section name and all its entries and relative values
    Private Overloads Sub Add(ByVal SectionName As String, _
                              ByVal EntriesValues As Dictionary(Of String, String))
      'Add the whole section
      If Not ContainsKey(SectionName) Then
        ' The passed dictionary is stored as it is, not copied, so the caller must not keep
        ' filling it for another section.
        MyBase.Add(SectionName, EntriesValues)
      Else
        Dim collection As Dictionary(Of String, String) = MyBase.Item(SectionName)
        Dim EntriesCollection As Dictionary(Of String, String).KeyCollection = _
                                           EntriesValues.Keys
        'Add the whole entries of the section passed as input
        For Each Entry As String In EntriesCollection
          If Not collection.ContainsKey(Entry) Then
            collection.Add(Entry, EntriesValues(Entry))
          Else
            ' On a repeated section, entries of the later occurrence overwrite entries with the
            ' same name from the earlier one.
            collection(Entry) = EntriesValues(Entry)
          End If
        Next
        'Usage of the Indexer to modify the existing dictionary
        MyBase.Item(SectionName) = collection
      End If
    End Sub

    ''' <summary>
    ''' Method that parses and loads in memory the data of a file.
    ''' </summary>
    Protected Sub ReadAndCheckFile(ByVal isCheckNecessary As Boolean)
      ' This is the length of the read text in characters.
      TotalFileDimensionVar = ReadAllFile.Length
      Dim SplitSeparators(0) As String
      SplitSeparators(0) = vbCrLf
      ' Blank lines are dropped here, so LoopLine + 1 in the errors below is the position among
      ' non-empty lines. ComputeErrorLineNumber counts every physical line.
      Dim WholeFileStringArray As String() = ReadAllFile.Split(SplitSeparators, _
                                                               StringSplitOptions.RemoveEmptyEntries)
      Dim ReadSection As String = vbNullString
      Dim CurrentEntry As String = vbNullString
      Dim CurrentValue As String = vbNullString
      Dim CurrentSection As String = vbNullString
      Dim Entries As Dictionary(Of String, String) = Nothing
      Dim CheckTTEntryQty As Integer = 1
      TotalNumberLineVar = WholeFileStringArray.Length
      For LoopLine As Integer = 0 To WholeFileStringArray.Length - 1
        ReadSection = String.Empty
        CurrentEntry = String.Empty
        If TypeFile = enTypeFile.MCTC Then
          ' The pattern is anchored at both ends, so its match is either the whole line or empty.
          ' A line that is not a section token with surrounding text, or that is an entry line,
          ' goes on to the space check.
          If Not (RegexMCTCSectionSub.Match(WholeFileStringArray(LoopLine)).Length = _
                  WholeFileStringArray(LoopLine).Length) OrElse _
             RegexEntryValue.IsMatch(WholeFileStringArray(LoopLine)) Then
            If Not AreSpacesPermittedVar Then
              If Not String.Equals(WholeFileStringArray(LoopLine), _
                                   WholeFileStringArray(LoopLine).Trim) Then
                AddErrorToList(ReadSection, _
                               WholeFileStringArray(LoopLine), _
                               LoopLine + 1, _
                               TTErrorClass.enErrorCode.ERR_FILE_FORMAT, _
                               TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
                ' The trimmed line is the one passed to isSectionLine and isEntryLine, so parsing
                ' goes on after the temporary error is recorded.
                WholeFileStringArray(LoopLine) = WholeFileStringArray(LoopLine).Trim
              End If
            End If
          Else
            'Ex.> [Section]String123[Section]
            Dim LastIDPosSQ As Integer = WholeFileStringArray(LoopLine).LastIndexOf("["c, _
                                           WholeFileStringArray(LoopLine).IndexOf("]"c))
            Dim FirstIDPosSQ As Integer = WholeFileStringArray(LoopLine).IndexOf("]"c)
            Dim CorrectString As String = WholeFileStringArray(LoopLine)
            If LastIDPosSQ <> -1 Then CorrectString = WholeFileStringArray(LoopLine) _
               .Substring(LastIDPosSQ, _
                          (FirstIDPosSQ - LastIDPosSQ) + 1)
            'Checks that the whole string is not reduced [...]
            If Not String.Equals(WholeFileStringArray(LoopLine),
                                 CorrectString) Then
              AddErrorToList(WholeFileStringArray(LoopLine), _
                             String.Empty, _
                             LoopLine + 1, _
                             TTErrorClass.enErrorCode.ERR_FILE_FORMAT, _
                             TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
              WholeFileStringArray(LoopLine) = CorrectString
            End If
          End If
        End If
        If Me.isSectionLine(WholeFileStringArray(LoopLine), _
                            ReadSection, _
                            isCheckNecessary) Then
          If Not Entries Is Nothing Then
            If Not CurrentSection Is Nothing AndAlso ContainsKey(CurrentSection) Then
              ' Checked reads record the repeated section as a temporary error and merge its
              ' entries into the first occurrence, with the latest values winning.
              If isCheckNecessary Then
                'Section with the same name: adding Entries of the last Section,
                'except Duplicated Entries
                AddErrorToList(CurrentSection, _
                               String.Empty, _
                               LoopLine + 1, _
                               TTErrorClass.enErrorCode.ERR_DUP_SECTION, _
                               TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
                Add(CurrentSection, Entries)
              End If
            Else
              Add(CurrentSection, Entries)
            End If
            CurrentSection = ReadSection
            ' Add stores the dictionary object itself for a new section, so the previous one now
            ' belongs to the outer collection. A fresh one keeps the next section's entries out of
            ' it.
            Entries = New Dictionary(Of String, String)
          ElseIf Not String.Equals(ReadSection, CurrentSection) Then
            CurrentSection = ReadSection
            Entries = New Dictionary(Of String, String)
          End If
        ElseIf Me.isEntryLine(WholeFileStringArray(LoopLine), _
                              CurrentEntry, _
                              CurrentValue, _
                              isCheckNecessary) Then
          'This security code manages the CheckTT case
          If String.Equals(CurrentEntry, CHECKTT) Then
            'Adds a number to find all the Entries;
            CurrentEntry = CurrentEntry & CStr(CheckTTEntryQty)
            CheckTTEntryQty = CheckTTEntryQty + 1
          End If
          ' Entries stays Nothing until the first section line, so entries that come before any
          ' section are not stored.
          If Not Entries Is Nothing Then
            If Entries.ContainsKey(CurrentEntry) Then
              If isCheckNecessary Then
                'Entry with the same name: adding error 
                AddErrorToList(CurrentSection, _
                               CurrentEntry, _
                               LoopLine + 1, _
                               TTErrorClass.enErrorCode.ERR_DUP_ENTRY, _
                               TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
              End If
            Else
              Entries.Add(CurrentEntry, CurrentValue)
            End If
          End If
        Else
          ' Lines starting with "#CheckTT" are never reported. The branches only decide what the
          ' format error names. A line with "=" and no brackets is reported under the current
          ' section. A line with any bracket is reported as a section. Anything else is reported
          ' with the raw line as the section.
          If isCheckNecessary AndAlso Not WholeFileStringArray(LoopLine).StartsWith("#CheckTT") Then
            If WholeFileStringArray(LoopLine).IndexOf("="c) <> -1 And _
               WholeFileStringArray(LoopLine).IndexOf("["c) = -1 And _
               WholeFileStringArray(LoopLine).IndexOf("]"c) = -1 Then
              ReadSection = CurrentSection
              CurrentEntry = WholeFileStringArray(LoopLine)
            ElseIf WholeFileStringArray(LoopLine).IndexOf("["c) <> -1 Or _
                   WholeFileStringArray(LoopLine).IndexOf("]"c) <> -1 Then
              ReadSection = WholeFileStringArray(LoopLine)
              CurrentEntry = String.Empty
            Else
              ' In Visual Basic an empty string compares equal to Nothing. ReadSection was set to
              ' String.Empty at the top of the loop, so this always takes the raw line.
              If ReadSection = Nothing Then _
                 ReadSection = WholeFileStringArray(LoopLine)
              If CurrentEntry = Nothing Then _
                 CurrentEntry = String.Empty
            End If
            AddErrorToList(ReadSection, _
                           CurrentEntry, _
                           LoopLine + 1, _
                           TTErrorClass.enErrorCode.ERR_FILE_FORMAT, _
                           TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
          End If
        End If
      Next
      ' The last section is only stored here, after the loop. A section with no entries is still
      ' added, as an empty dictionary.
      If Not Entries Is Nothing Then
        If Not CurrentSection Is Nothing AndAlso ContainsKey(CurrentSection) Then
          'Section with the same name: adding Entries of the last Section,
          'except Duplicated Entries
          If isCheckNecessary Then
            AddErrorToList(CurrentSection, _
                           String.Empty, _
                           WholeFileStringArray.Length - 1, _
                           TTErrorClass.enErrorCode.ERR_DUP_SECTION, _
                           TTErrorClass.enErrorType.TEMP_ERROR_TYPE)
            Add(CurrentSection, Entries)
          End If
        Else
          Add(CurrentSection, Entries)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Function that defines and checks if an input line it's a section line.
    ''' </summary>
    Private Function isSectionLine(ByVal line As String, _
                                   ByRef SectionName As String, _
                                   ByVal isCheckNecessary As Boolean) As Boolean
      Dim IDPosSQ As Integer, _
          lastIDPosSQ As Integer
      If isCheckNecessary Then
        ' Any type other than INI, NONE included, uses the MCTC section pattern when checking.
        If TypeFileVar = enTypeFile.INI Then
          If RegexINISection.Match(line).Length = 0 Then _
             Return False
        Else
          If RegexMCTCSection.Match(line).Length = 0 Then _
             Return False
        End If
        IDPosSQ = 1
        lastIDPosSQ = line.Length - 2
      Else
        IDPosSQ = line.IndexOf("["c)
        lastIDPosSQ = line.LastIndexOf("]"c)
        If IDPosSQ = -1 OrElse _
           lastIDPosSQ = -1 Then Return False
        IDPosSQ += 1
        lastIDPosSQ -= IDPosSQ
      End If
      ' Checked lines are cut one character in from each end: "[AB]" gives Substring(1, 2) = "AB".
      ' Unchecked lines take the text between the first "[" and the last "]": for "x[AB]y" the "["
      ' is at 1 and the "]" at 4, so the start is 2 and the length is 4 - 2 = 2, again "AB".
      SectionName = line.Substring(IDPosSQ, lastIDPosSQ)
      Return True
    End Function

    ''' <summary>
    ''' Function that defines and check if an input line is an entry line.
    ''' </summary>
    Private Function isEntryLine(ByVal line As String, _
                                 ByRef EntryName As String, _
                                 ByRef Value As String, _
                                 ByVal isCheckNecessary As Boolean) As Boolean
      If isCheckNecessary Then
        If RegexEntryValue.Match(line).Length = 0 Then
          Return False
        End If
      Else
        If line.IndexOf("="c) = -1 Then
          Return False
        End If
      End If
      Dim IDPosEQ As Integer = line.IndexOf("="c)
      If IDPosEQ < 0 Then Return False
      ' The name is everything before the first "=": "A=b=c" gives the name "A" and the value
      ' "b=c".
      EntryName = line.Substring(0, IDPosEQ)
      ' "Key=" leaves nothing after the "=", so Value is String.Empty.
      If (line.Length - IDPosEQ - 1) = 0 Then
        Value = String.Empty
      Else
        Value = line.Substring(IDPosEQ + 1, line.Length - IDPosEQ - 1)
      End If
      ' With spaces not permitted, a value with leading or trailing spaces makes the line count as
      ' not an entry, although EntryName and Value are already set. A checked read then reports
      ' the line as a format error.
      If Not AreSpacesPermittedVar Then
        If Not String.Equals(Value, Value.Trim()) Then _
           Return False
      End If
      Return True
    End Function

    Private Function GetValue(ByVal SectionName As String, _
                              ByVal EntryName As String) As String
      If ContainsKey(SectionName) Then
        Dim collection As Dictionary(Of String, String) = MyBase.Item(SectionName)
        If collection.ContainsKey(EntryName) Then
          Return collection(EntryName)
        Else
          ' A missing entry or section returns String.Empty and leaves an ERROR_TYPE entry in the
          ' list until the list is cleared. Meanwhile GetEntriesAndValues, GetValues and Section
          ' return empty results.
          AddErrorToList(SectionName, _
                         EntryName, _
                         -1, _
                         TTErrorClass.enErrorCode.ERR_ENTRY_NOT_FOUND, _
                         TTErrorClass.enErrorType.ERROR_TYPE)
        End If
      Else
        AddErrorToList(SectionName, _
                       EntryName, _
                       -1, _
                       TTErrorClass.enErrorCode.ERR_SECTION_NOT_FOUND, _
                       TTErrorClass.enErrorType.ERROR_TYPE)
      End If
      Return String.Empty
    End Function

    Private Sub SetValue(ByVal SectionName As String, _
                         ByVal EntryName As String, _
                         ByVal Value As String)
      'Add a value to an existing entry of input section
      If ContainsKey(SectionName) Then
        Dim collection As Dictionary(Of String, String) = MyBase.Item(SectionName)
        If collection.ContainsKey(EntryName) Then
          collection(EntryName) = Value
        Else
          collection.Add(EntryName, Value)
        End If
        MyBase.Item(SectionName) = collection
      Else
        Add(SectionName, EntryName, Value)
      End If
    End Sub

    'Hides the base method Clear
    Private Shadows Sub Clear()
      MyBase.Clear()
    End Sub

    'Hides the base property Comparer
    Private Shadows ReadOnly Property Comparer() As System.Collections.Generic.IEqualityComparer(Of String)
      Get
        Return MyBase.Comparer
      End Get
    End Property

#Region "Static and shared methods"

    ''' <summary>
    ''' Function that checks that the object of the class has been closed
    ''' (isUnsedFile) by the method CloseFile. 
    ''' </summary>
    Public Function isUnsedFile() As Boolean
      ' True only while UNUSED is the single entry. Any error added after CloseFile makes this
      ' False.
      If Me.ErrorsList.Count = 1 AndAlso _
         Me.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.UNUSED Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Function that verifies that the list of ERRORS recorded in the object contains errors.
    ''' </summary>
    Public Function ContainsErrors() As Boolean
      If Me.ErrorsList.Count = 0 Then Return False
      For i As Integer = 0 To ErrorsList.Count - 1
        ' Entries whose ErrorCode is OK never count.
        If Not (Me.ErrorsList.Item(i).ErrorCode = TTErrorClass.enErrorCode.OK) And _
           Me.ErrorsList.Item(i).TypeError = TTErrorClass.enErrorType.ERROR_TYPE Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Function that verifies that the list of WARNINGS recorded in the object contains warnings.
    ''' </summary>
    Public Function ContainsWarnings() As Boolean
      If Me.ErrorsList.Count = 0 Then Return False
      For i As Integer = 0 To ErrorsList.Count - 1
        If Not (Me.ErrorsList.Item(i).ErrorCode = TTErrorClass.enErrorCode.OK) And _
           Me.ErrorsList.Item(i).TypeError = TTErrorClass.enErrorType.WARNING_TYPE Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Function that verifies that the list of WARNINGS and/or ERRORS recorded in the object contains warnings and/or errors.
    ''' </summary>
    Public Function ContainsErrorsOrWarnings() As Boolean
      If Me.ErrorsList.Count = 0 Then Return False
      For i As Integer = 0 To ErrorsList.Count - 1
        ' TEMP_ERROR_TYPE and TEMP_WARNING_TYPE entries are not counted here. Temporary parse
        ' errors therefore do not stop ReadFromFile, and callers must ask
        ' ContainsTempErrorsOrTempWarnings for them.
        If Not (Me.ErrorsList.Item(i).ErrorCode = TTErrorClass.enErrorCode.OK) And _
           (Me.ErrorsList.Item(i).TypeError = TTErrorClass.enErrorType.WARNING_TYPE Or _
            Me.ErrorsList.Item(i).TypeError = TTErrorClass.enErrorType.ERROR_TYPE) Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Function that verifies that the list of TEMPORARY WARNINGS and/or
    ''' TEMPORARY ERRORS recorded in the object contains warnings and/or errors.
    ''' The controls are made during parsing of the file.
    ''' </summary>
    Public Function ContainsTempErrorsOrTempWarnings() As Boolean
      If Me.ErrorsList.Count = 0 Then Return False
      For i As Integer = 0 To ErrorsList.Count - 1
        If Not (Me.ErrorsList.Item(i).ErrorCode = TTErrorClass.enErrorCode.OK) And _
           (Me.ErrorsList.Item(i).TypeError = TTErrorClass.enErrorType.TEMP_WARNING_TYPE Or _
            Me.ErrorsList.Item(i).TypeError = TTErrorClass.enErrorType.TEMP_ERROR_TYPE) Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Sub that add an error to the list of errors.
    ''' This is the first overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal FileName As String, _
                                 ByVal ListOfFormatControls As String())
      Dim Err As New TTErrorClass
      Err.ErrorCode = ErrorCode
      ' The line is found by looking for the exact text "EntryName=Value" in the file, and is -1
      ' when no line matches.
      Err.NumberLine = ComputeErrorLineNumber(EntryName, Value)
      Err.SectionName = SectionName
      Err.EntryName = EntryName
      Err.TypeError = ErrorType
      Err.ErrorFileName = FileName
      Err.Value = Value
      Err.ListOfFormatControls = ListOfFormatControls
      Me.ErrorsList.Add(Err)
    End Sub

    Public Sub AddErrorToList(ByVal SectionName As String, _
                              ByVal EntryName As String, _
                              ByVal Value As String, _
                              ByVal ErrorCode As TTErrorClass.enErrorCode, _
                              ByVal ErrorType As TTErrorClass.enErrorType, _
                              ByVal FileName As String)
      Dim empty As String() = Nothing
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileName, _
                     empty)
    End Sub

    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal FileName As String, _
                                 ByVal ConditionSection As String, _
                                 ByVal ConditionEntry As String)
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileName, _
                     ConditionSection, _
                     ConditionEntry, _
                     TTMCTCFile.enTypeValue.NONE, _
                     Nothing)
    End Sub

    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal FileName As String, _
                                 ByVal ConditionSection As String, _
                                 ByVal ConditionEntry As String, _
                                 ByVal ConditionToCheck As TTMCTCFile.enTypeValue, _
                                 Optional ByVal ValueToCompare As String = "")
      Dim Err As New TTErrorClass
      Err.ErrorCode = ErrorCode
      Err.NumberLine = ComputeErrorLineNumber(EntryName, Value)
      Err.SectionName = SectionName
      Err.EntryName = EntryName
      Err.TypeError = ErrorType
      Err.ErrorFileName = FileName
      Err.ConditionSection = ConditionSection
      Err.ConditionEntry = ConditionEntry
      Err.ConditionToCheck = ConditionToCheck
      Err.ValueToCompare = ValueToCompare
      Err.Value = Value
      Me.ErrorsList.Add(Err)
    End Sub

    ''' <summary>
    ''' This is the second overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType)
      Dim empty As String() = Nothing
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar, _
                     empty)
    End Sub

    ''' <summary>
    ''' This is the Third overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal ListOfFormalControls As String())
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar, _
                     ListOfFormalControls)
    End Sub

    ''' <summary>
    ''' This is the forth overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal ConditionSection As String, _
                                 ByVal ConditionEntry As String)
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar, _
                     ConditionSection, _
                     ConditionEntry)
    End Sub

    ''' <summary>
    ''' This is the Firth overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal ConditionSection As String, _
                                 ByVal ConditionEntry As String, _
                                 ByVal ConditionToCheck As TTMCTCFile.enTypeValue)
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar, _
                     ConditionSection, _
                     ConditionEntry, _
                     ConditionToCheck, "")
    End Sub

    ''' <summary>
    ''' This is the sixth overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal Value As String, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal ConditionSection As String, _
                                 ByVal ConditionEntry As String, _
                                 ByVal ConditionToCheck As TTMCTCFile.enTypeValue, _
                                 ByVal ValueToCompare As String)
      AddErrorToList(SectionName, _
                     EntryName, _
                     Value, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar, _
                     ConditionSection, _
                     ConditionEntry, _
                     ConditionToCheck, _
                     ValueToCompare)
    End Sub

    ''' <summary>
    ''' The Forth overload of the AddErrorToList class that manages the insertion of an error
    ''' in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal NumberLine As Integer, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal FileName As String)
      Dim Err As New TTErrorClass
      Err.ErrorCode = ErrorCode
      Err.NumberLine = NumberLine
      Err.SectionName = SectionName
      Err.EntryName = EntryName
      Err.TypeError = ErrorType
      Err.ErrorFileName = FileName
      ErrorsList.Add(Err)
    End Sub

    Protected Sub AddErrorToList(ByVal SectionName As String, _
                                 ByVal EntryName As String, _
                                 ByVal NumberLine As Integer, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType)
      AddErrorToList(SectionName, _
                     EntryName, _
                     NumberLine, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar)
    End Sub

    ''' <summary>
    ''' This is the Fifth overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal FileName As String)
      Dim Err As New TTErrorClass
      Err.ErrorCode = ErrorCode
      Err.TypeError = ErrorType
      Err.ErrorFileName = FileName
      ErrorsList.Add(Err)
    End Sub

    Protected Sub AddErrorToList(ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType)
      AddErrorToList(ErrorCode, _
                     ErrorType, _
                     FileNameVar)
    End Sub

    ''' <summary>
    ''' This is the Sixth overload of the AddErrorToList class that manages
    ''' the insertion of an error in the object.
    ''' </summary>
    Protected Sub AddErrorToList(ByVal NumberLine As Integer, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType, _
                                 ByVal FileName As String)
      Dim Err As New TTErrorClass
      Err.ErrorCode = ErrorCode
      Err.TypeError = ErrorType
      Err.NumberLine = NumberLine
      Err.ErrorFileName = FileName
      ErrorsList.Add(Err)
    End Sub

    Protected Sub AddErrorToList(ByVal NumberLine As Integer, _
                                 ByVal ErrorCode As TTErrorClass.enErrorCode, _
                                 ByVal ErrorType As TTErrorClass.enErrorType)
      AddErrorToList(NumberLine, _
                     ErrorCode, _
                     ErrorType, _
                     FileNameVar)
    End Sub

#End Region
    ''' <summary>
    ''' Function that returns a string collection with all the sections
    ''' recorded in the object.
    ''' </summary>
    Public Function GetSections() As StringCollection
      Dim toRet As New StringCollection
      Dim Sections As Dictionary(Of String, _
                           Dictionary(Of String, String)).KeyCollection = Keys
      For Each SectionName As String In Sections
        toRet.Add(SectionName)
      Next
      Return toRet
    End Function

    ''' <summary>
    ''' Method that returns the value of the first occurence in the file
    ''' object of the entry passed as parameter.
    ''' </summary>
    Public Function GetValueOfTheFirstOccurenceOfEntry(ByVal EntryName As String, _
                                                       ByRef SectionName As String) As String
      Dim SectionsName As StringCollection = GetSections()
      For i As Integer = 0 To SectionsName.Count - 1
        Dim entries As StringCollection = Me.Item(SectionsName(i))
        If entries.Contains(EntryName) Then
          SectionName = SectionsName(i)
          Return Me.Item(SectionsName(i), EntryName)
        End If
      Next
      ' When no section holds the entry, the result is String.Empty and SectionName keeps whatever
      ' the caller passed.
      Return String.Empty
    End Function

    ''' <summary>
    ''' Get/Set the type of the file.
    ''' </summary>
    Protected Property TypeFile() As enTypeFile
      Get
        Return TypeFileVar
      End Get
      Set(ByVal Value As enTypeFile)
        TypeFileVar = Value
      End Set
    End Property

    ''' <summary>
    ''' Return the Section as String, but does verification calling every time
    ''' the reading function without taking profits of the availabilty of data
    ''' in memory.
    ''' NOT OPTIMIZED FUNCTION
    ''' </summary>
    ''' <param name="SectionName">Name of the section to return.</param>
    Public Function Section(ByVal SectionName As String) As String
      If Not ContainsKey(SectionName) Then
        Return String.Empty
      End If
      'If not error on Section...
      Dim NameValues As NameValueCollection
      Dim SectionString As New System.Text.StringBuilder
      SectionString.Append("[")
      SectionString.Append(SectionName)
      SectionString.Append("]")
      SectionString.Append(vbCrLf)
      NameValues = GetEntriesAndValues(SectionName)
      ' Same rule as GetEntriesAndValues: any error or warning already recorded, including one
      ' from an earlier lookup, gives an empty string.
      If ContainsErrorsOrWarnings() Then
        Return String.Empty
      End If
      'If not error on KeyValuePairs of Section...
      For i As Integer = 0 To NameValues.Count - 1
        SectionString.Append(NameValues.Keys(i))
        SectionString.Append("=")
        SectionString.Append(NameValues.Item(NameValues.Keys(i)))
        SectionString.Append(vbCrLf)
      Next
      Return SectionString.ToString()
    End Function

#End Region

#Region "Definition of the type of file: PROTECTED Constraints"

    Friend Enum enPosition As Integer
      NONE
      LAST
    End Enum

    Protected Enum enTypeFile As Integer
      NONE
      MCTC
      INI
    End Enum

#End Region

#Region "RegEx strings for file section definition."

    Private Const PartialRegexMCTCSectionString As String = _
                                     "[[A-Za-z0-9_]{2,}\]"
    ' Description of the regular expression for INI file section  definition.
    ' Where : The parentheses (...) allow to construct a unique block.
    '         The sign (|) allow to define two or more alternatives of search;
    '         the first alternative matching is accepted.
    '         The square brackets [] delimit a set of characters; if a match occurs,
    '         the regular expression will recognize this defined set. In combination
    '         with the curly brackets its possible to catch a number of repetition
    '         of the defined set (ex. it's possible to find only X occurence of a 
    '         defined set.
    '         The  sign ^  (when it's not used into the square brakets) defines the
    '         beginning of the string to find.
    '         The sign $ define the end of the string to find.

    Private Const RegexMCTCSectionString As String = "^[[A-Za-z0-9_]{2,}\]$"
    ''' <summary>
    ''' The patterns are shared and built once for all instances.
    ''' </summary>
    Private Shared RegexMCTCSection As New System.Text.RegularExpressions.Regex(RegexMCTCSectionString)

    ' Description of the regular expression for MCTC Section definition.
    ' This regEx is particularly put into to catch the [ ] delimiter when are 
    ' present unwarranted spaces arround.
    ' Ex.:
    '       [  Section]   ->  [Section] -> OK;
    '       [Section  ]   ->  [Section] -> OK;
    '       [  Section  ] ->  [Section] -> OK;
    '       [Section]String123[Section] -> [Section]
    Private Const RegexMCTCSectionSubstring As String = "^([[A-Za-z0-9_]{2,}\]|" & _
                                                        "[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,}[[A-Za-z0-9_]{2,}\]|" & _
                                                        "[[A-Za-z0-9_]{2,}\][\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,}|" & _
                                                        "[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,}[[A-Za-z0-9_]{2,}\][\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,})$"
    Private Shared RegexMCTCSectionSub As New System.Text.RegularExpressions.Regex(RegexMCTCSectionSubstring)

    Private Const RegexINISectionString As String = "^[[A-Za-z0-9_+\-,.;:*?!^]{2,}\]$"
    Private Shared RegexINISection As New System.Text.RegularExpressions.Regex(RegexINISectionString)

#End Region

#Region "RegEx string for file name Value Definition."

    ' Description of the regular expression for Value definition.
    Private Const RegexEntryValueString As String = "^([A-Za-z0-9_%]{1,}(=)|[A-Za-z0-9_%]{1,}(=)[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,})$"
    ''' <summary>
    ''' The entry name is one or more letters, digits, underscores or percent signs, followed by
    ''' "=". The value after it may be empty.
    ''' </summary>
    Private Shared RegexEntryValue As New System.Text.RegularExpressions.Regex(RegexEntryValueString)
    Private Const CHECKTT As String = "CheckTT"

#End Region

  End Class

End Namespace
