' Wraps one configuration file behind an alias, delegating every operation to either a plain
' TTConfigurationFile or a checksummed TTSafeConfigurationFile, with TypeFile, set once in the
' constructor, deciding which one each member uses. Reading the file registers the instance in
' Common under DBAlias, and WriteToFileAndClose or CloseFile unregisters it, so the object is
' reachable through Common.GetIniByAlias only between those calls. Clone and MakeCompliantoTo copy
' sections and values between two wrappers using the section, entry and indexer members of the
' same class.
Imports System.Collections.Specialized


Namespace CyreZo
<System.CLSCompliant(True)> _
Public Class TTConfigFileByAlias

    Private dbaliasValue As String
    Private FileIniErrorCodeValue As TTErrorClass
    Private FileIniObjInitializedValue As Boolean = False
    Private TestProcedureVar As String = "ITA"
    Public FileConfig As TTConfigurationFile
    Public FileSafeConfig As TTSafeConfigurationFile

    Private FileNameVar As String
    ''' <summary>
    ''' Selects the delegate for every member; only the field matching it is assigned, and the other
    ''' stays Nothing.
    ''' </summary>
    Private TypeFile As enTypeFile

    ''' <summary>
    ''' Starts empty and is replaced by the wrapped file's error list when ContainsErrorsOrWarnings
    ''' finds errors there.
    ''' </summary>
    Public ErrorsList As New TTListErrors


#Region "Property"
    Public Enum enTypeFile
        CONFIG = 0
        SAFECONFIG = 1
    End Enum


    ''' <summary>
    ''' With UseCheckSum left at its default of True the checksummed variant is built and receives
    ''' True as its third argument whatever FileMustBeReload is; FileName is taken from the created
    ''' file object rather than from pathName.
    ''' </summary>
    Public Sub New(ByVal pathName As String, ByVal ModelFileName As String, ByVal FileMustBeReload As Boolean, ByVal dAlias As String, Optional ByVal UseCheckSum As Boolean = True)
        If Not UseCheckSum Then
            FileConfig = New TTConfigurationFile(pathName, ModelFileName, FileMustBeReload)
            TypeFile = enTypeFile.CONFIG
            FileName = FileConfig.FileName
        Else
            FileSafeConfig = New TTSafeConfigurationFile(pathName, ModelFileName, True)
            TypeFile = enTypeFile.SAFECONFIG
            FileName = FileSafeConfig.FileName
        End If
        Me.DBAlias = dAlias
    End Sub

    ''' <summary>
    ''' Uses the enum member's name as the alias.
    ''' </summary>
    Public Sub New(ByVal pathName As String, ByVal ModelFileName As String, ByVal FileMustBeReload As Boolean, ByVal dAliasEnum As System.Enum, Optional ByVal UseCheckSum As Boolean = True)
        Me.New(pathName, ModelFileName, FileMustBeReload, dAliasEnum.ToString(), UseCheckSum)
    End Sub
    Public Property DBAlias() As String
        Get
            Return dbaliasValue
        End Get
        Set(ByVal Value As String)
            If dbaliasValue = Value Then Exit Property
            dbaliasValue = Value
        End Set
    End Property


    ''' <summary>
    ''' Starts as "ITA"; the setter stores the upper-case form, so "abc" is read back as "ABC".
    ''' </summary>
    Public Property TestProcedure() As String
        Get
            Return TestProcedureVar
        End Get
        Set(ByVal Value As String)
            TestProcedureVar = Value.ToUpper
        End Set
    End Property
    Public Property FileIniErrorCode() As TTErrorClass
        Get
            Return FileIniErrorCodeValue
        End Get
        Set(ByVal Value As TTErrorClass)
            FileIniErrorCodeValue = Value
        End Set
    End Property
    Public Property FileIniObjInitialized() As Boolean
        Get
            Return FileIniObjInitializedValue
        End Get
        Set(ByVal Value As Boolean)
            FileIniObjInitializedValue = Value
        End Set
    End Property


    Public Property FileName() As String
        Get
            Return FileNameVar
        End Get
        Set(ByVal Value As String)
            FileNameVar = Value
        End Set
    End Property
#End Region

#Region "Indexer"
    ''' <summary>
    ''' Reads return an empty string when the section or entry is missing, so a missing entry and an
    ''' empty value look the same. Writes only change entries that already exist; assigning to a new
    ''' section or entry name does nothing, and AddSecEntry is the way to add them.
    ''' </summary>
    Default Public Property Entry(ByVal sec As String, ByVal ent As String) As String
        Get
            If TypeFile = enTypeFile.CONFIG Then
                If FileConfig.ContainsKey(sec) Then
                    If FileConfig(sec).Contains(ent) Then
                        Return FileConfig(sec, ent)
                    End If
                End If
                Return String.Empty
            ElseIf TypeFile = enTypeFile.SAFECONFIG Then
                If FileSafeConfig.ContainsKey(sec) Then
                    If FileSafeConfig(sec).Contains(ent) Then
                        Return FileSafeConfig(sec, ent)
                    End If
                End If
                Return String.Empty
            End If
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            If TypeFile = enTypeFile.CONFIG Then
                If FileConfig.ContainsKey(sec) Then
                    If FileConfig(sec).Contains(ent) Then
                        FileConfig(sec, ent) = Value
                    End If
                End If
            ElseIf TypeFile = enTypeFile.SAFECONFIG Then
                If FileSafeConfig.ContainsKey(sec) Then
                    If FileSafeConfig(sec).Contains(ent) Then
                        FileSafeConfig(sec, ent) = Value
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports the wrapped file's status, falling back to NONE if TypeFile matches neither kind.
    ''' </summary>
    Public ReadOnly Property FileStatus() As TTConfigurationFile.enFileStatus
        Get
            If TypeFile = enTypeFile.CONFIG Then
                Return FileConfig.FileStatus
            ElseIf TypeFile = enTypeFile.SAFECONFIG Then
                Return FileSafeConfig.FileStatus
            End If
            Return TTConfigurationFile.enFileStatus.NONE
        End Get
    End Property

    ''' <summary>
    ''' Like the other delegating members, returns Nothing if TypeFile matches neither kind.
    ''' </summary>
    Public Function GetSections() As StringCollection
        If TypeFile = enTypeFile.CONFIG Then
            Return FileConfig.GetSections()
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            Return FileSafeConfig.GetSections()
        End If
        Return Nothing
    End Function
    Public Sub RemoveSection(ByVal SectionName As String)
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.RemoveSection(SectionName)
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.RemoveSection(SectionName)
        End If
    End Sub
    Public Sub AddSecEntry(ByVal SectionName As String, ByVal newEntVal As Generic.Dictionary(Of String, String))
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.Add(SectionName, newEntVal)
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.Add(SectionName, newEntVal)
        End If
    End Sub
    ''' <summary>
    ''' Converts to a dictionary before delegating; NameValueCollection.Item(i) joins a key's
    ''' multiple values with commas, so a key added with "1" and "2" is stored as "1,2".
    ''' </summary>
    Public Sub AddSecEntry(ByVal SectionName As String, ByVal newEntVal As NameValueCollection)
        Dim runningCollection As New Generic.Dictionary(Of String, String)
        Dim key As String
        Dim val As String
        Dim i As Integer
        For i = 0 To newEntVal.Count - 1
            key = newEntVal.Keys(i)
            val = newEntVal.Item(i)
            runningCollection.Add(key, val)
        Next
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.Add(SectionName, runningCollection)
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.Add(SectionName, runningCollection)
        End If

    End Sub
    Public Function GetEntries(ByVal SectionName As String) As StringCollection
        If TypeFile = enTypeFile.CONFIG Then
            Return FileConfig.GetEntries(SectionName)
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            Return FileSafeConfig.GetEntries(SectionName)
        End If
        Return Nothing
    End Function
    Public Function GetEntriesAndValues(ByVal SectionName As String) As NameValueCollection
        If TypeFile = enTypeFile.CONFIG Then
            Return FileConfig.GetEntriesAndValues(SectionName)
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            Return FileSafeConfig.GetEntriesAndValues(SectionName)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Each call appends a new registration in Common, so reading twice leaves the alias registered
    ''' twice and GetIniByAlias returns the first.
    ''' </summary>
    Public Sub ReadFromFile()
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.ReadFromFile()
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.ReadFromFile()
        End If
        Common.Add(Me, DBAlias)
    End Sub

    ''' <summary>
    ''' Registers in Common the same way as ReadFromFile.
    ''' </summary>
    Public Sub ReadFromFileWithoutCheck()
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.ReadFromFileWithoutCheck()
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.ReadFromFileWithoutCheck()
        End If
        Common.Add(Me, DBAlias)
    End Sub
    ''' <summary>
    ''' Returns True when any error in ErrorsList has a code other than OK. The list is only
    ''' replaced when the wrapped file reports errors or warnings, otherwise the previous list is
    ''' checked. Common.RemoveIniByAlias uses this result to close without writing instead of
    ''' writing and closing.
    ''' </summary>
    Public Function ContainsErrorsOrWarnings() As Boolean
        If TypeFile = enTypeFile.CONFIG Then
            If FileConfig.ContainsErrorsOrWarnings Then
                ErrorsList = FileConfig.ErrorsList
            End If
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            If FileSafeConfig.ContainsErrorsOrWarnings Then
                ErrorsList = FileSafeConfig.ErrorsList
            End If
        End If
        If ErrorsList.Count = 0 Then Return False
        Dim i As Integer
        For i = 0 To ErrorsList.Count - 1
            If ErrorsList(i).ErrorCode <> TTErrorClass.enErrorCode.OK Then Return True

        Next
        Return False
    End Function
    ''' <summary>
    ''' Writes, closes and then unregisters the alias from Common; WriteToFile below saves without
    ''' unregistering.
    ''' </summary>
    Public Sub WriteToFileAndClose()
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.WriteToFileAndClose()
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.WriteToFileAndClose()
        End If
        Common.RemoveIniByAlias(DBAlias)
    End Sub
    Public Sub WriteToFile()
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.WriteToFile()
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.WriteToFile()
        End If
    End Sub
    ''' <summary>
    ''' Closes without writing and unregisters the alias from Common.
    ''' </summary>
    Public Sub CloseFile()
        If TypeFile = enTypeFile.CONFIG Then
            FileConfig.CloseFile()
        ElseIf TypeFile = enTypeFile.SAFECONFIG Then
            FileSafeConfig.CloseFile()
        End If
        Common.RemoveIniByAlias(DBAlias)
    End Sub

    ''' <summary>
    ''' The copy opens FileName as its path with an empty model name, takes the alias with "_CLONE"
    ''' appended ("MAIN" becomes "MAIN_CLONE") and, since UseCheckSum defaults to True, is always
    ''' the checksummed kind. It is not registered in Common, because only the read methods call
    ''' Common.Add.
    ''' </summary>
    Public Function Clone() As TTConfigFileByAlias
        Dim clonedFile As New TTConfigFileByAlias(FileName, "", False, DBAlias + "_CLONE")
        Dim secName As String
        Dim entCol As NameValueCollection
        Dim runningCollection As Generic.Dictionary(Of String, String)
        Dim key As String
        Dim val As String
        Dim i As Integer
        Dim entName As String
        For Each secName In GetSections()
            ' Sections the copy lacks are added whole; for sections it already has, values go
            ' through the Entry setter, which only updates entries that exist in both.
            If Not clonedFile.GetSections.Contains(secName) Then
                'the section doesn't exists, copy the entire section
                entCol = GetEntriesAndValues(secName)
                runningCollection = New Generic.Dictionary(Of String, String)
                For i = 0 To entCol.Count - 1
                    key = entCol.Keys(i)
                    val = entCol.Item(i)
                    runningCollection.Add(key, val)
                Next
                clonedFile.AddSecEntry(secName, runningCollection)
            Else
                'the section exists, copy entry by entry
                For Each entName In GetEntries(secName)
                    clonedFile.Entry(secName, entName) = CType(Entry(secName, entName).Clone(), String)
                Next
            End If
        Next
        Return clonedFile
    End Function
    ''' <summary>
    ''' Brings this file in line with OriginalFile: sections missing here are copied whole, and in
    ''' sections present in both, values of shared entries are overwritten. Entries found only in
    ''' OriginalFile within a shared section are not added, and sections found only here are left
    ''' untouched.
    ''' </summary>
    Public Sub MakeCompliantoTo(ByVal OriginalFile As TTConfigFileByAlias)
        Dim secName As String

        Dim entCol As NameValueCollection
        Dim runningCollection As Generic.Dictionary(Of String, String)
        Dim key As String
        Dim val As String
        Dim i As Integer
        Dim entName As String
        For Each secName In OriginalFile.GetSections()
            If Not GetSections.Contains(secName) Then
                'the section doesn't exists into current file, so copy the entire section
                entCol = OriginalFile.GetEntriesAndValues(secName)
                runningCollection = New Generic.Dictionary(Of String, String)
                For i = 0 To entCol.Count - 1
                    key = entCol.Keys(i)
                    val = entCol.Item(i)
                    runningCollection.Add(key, val)
                Next
                AddSecEntry(secName, runningCollection)
            Else
                'the section exists, copy entry by entry
                For Each entName In OriginalFile.GetEntries(secName)
                    Entry(secName, entName) = CType(OriginalFile.Entry(secName, entName).Clone, String)
                Next
            End If
        Next
    End Sub
#End Region


End Class
End Namespace
