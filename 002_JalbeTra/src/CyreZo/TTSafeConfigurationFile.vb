Imports JalbeTra.CyreZo
Imports System.IO
Imports JalbeTra.TTTraceLib

Namespace CyreZo

    ''' <summary>
    ''' Fornisce i metodi per creare e leggere un file
    ''' verificando la correttezza del contenuto in 
    ''' base ad un file modello.
    ''' </summary>
    ''' <remarks>
    ''' I metodi di scrittura e lettura si basano sulle API di windows
    ''' </remarks>
    <CLSCompliant(True)> _
    Public Class TTSafeConfigurationFile
        Inherits TTConfigurationFile

#Region "File's constants"

        Private Const CHECKSUMENTRY As String = "IntegrityCode"
        ''' <summary>
        ''' The bracketed form is searched for in the raw file text; the bare name is used with the
        ''' section and entry calls.
        ''' </summary>
        Private Const CHECKSUMSECTION As String = "[IntegrityChecks]"
        Private Const CHECKSUMSECTION_1 As String = "IntegrityChecks"
        Private Const INTEGRITYCODE As String = "IntegrityCode"

#End Region

#Region "Variables"

        ''' <summary>
        ''' Working state of the checksum generator, shared by every checksum this instance
        ''' computes. ComputeChecksum resets it, so one computation must finish before the next
        ''' starts.
        ''' </summary>
        Private State(4) As Integer
        Private UseChecksumVar As Boolean

#End Region

#Region "Constructors"

        ''' <summary>
        '''  Creates an TTSafeConfigurationFile object
        ''' </summary>
        ''' <param name="FileName">file used when framework operations are executed</param>
        ''' <remarks>
        ''' This version of constructor assumes that:
        ''' ModelFileName is equal to FileName without suffix
        ''' The dat and dos-file names are obtained from the FileName by
        ''' replacing the suffix as follows:
        ''' if FileName is like C:\Folder1\Test.Ini, ModelFileName is C:\Folder1\Test, ConfigDatFileName is C:\Folder1\TestDat.ini and ConfigDosFileName is C:\Folder1\TestDos.ini
        ''' </remarks>
        Public Sub New(ByVal FileName As String, Optional ByVal UseChecksum As Boolean = True)
            MyBase.New(FileName)
            UseChecksumVar = UseChecksum
        End Sub

        ''' <summary>
        '''  Creates an TTSafeConfigurationFile object
        ''' </summary>
        ''' <param name="FileName">file used when framework operations are executed</param>
        ''' <param name="ModelFile">name of file referred to model-file functions</param>
        ''' <remarks>
        ''' This version of constructor assumes that:
        ''' The dat and dos-file names are obtained from the FileName by
        ''' replacing the suffix as follows:
        ''' if FileName is like C:\Folder1\Test.Ini, ConfigDatFileName is C:\Folder1\TestDat.ini and ConfigDosFileName is C:\Folder1\TestDos.ini
        ''' </remarks>
        Public Sub New(ByVal FileName As String, ByVal ModelFile As String, Optional ByVal UseChecksum As Boolean = True)
            MyBase.New(FileName, ModelFile)
            UseChecksumVar = UseChecksum
        End Sub

        ''' <summary>
        '''  Creates an TTSafeConfigurationFile object
        ''' </summary>
        ''' <param name="FileName">file used when framework operations are executed</param>
        ''' <param name="ModelFileName">name of file referred to model-file functions</param>
        ''' <param name="ConfigDatFileName">name of file referred to some dat- file functions</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal ConfigDatFileName As String)
            ' This constructor and the next do not set UseChecksumVar, so it stays False and the
            ' checksum is off unless UseChecksum is set later.
            MyBase.New(FileName, ModelFileName, ConfigDatFileName)
        End Sub

        ''' <summary>
        '''  Creates an TTSafeConfigurationFile object
        ''' </summary>
        ''' <param name="FileName">file used when framework operations are executed</param>
        ''' <param name="ModelFileName">name of file referred to model-file functions</param>
        ''' <param name="ConfigDatFileName">name of file referred to some dat- file functions</param>
        ''' <param name="ConfigurationDosFilesName">names of files referred to dos-files functions</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal ConfigDatFileName As String, ByVal ConfigurationDosFilesName As System.Collections.Specialized.StringCollection)
            MyBase.New(FileName, ModelFileName, ConfigDatFileName, ConfigurationDosFilesName)
        End Sub

        ''' <summary>
        '''  Creates an TTSafeConfigurationFile object
        ''' </summary>
        ''' <param name="FileName">file used when framework operations are executed</param>
        ''' <param name="ModelFileName">name of file referred to model-file functions</param>
        ''' <param name="ConfigDatFileName">name of file referred to some dat- file functions</param>
        ''' <param name="configurationDosFileName">name of file referred to dos-file functions</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal ConfigDatFileName As String, ByVal ConfigurationDosFileName As String)
            MyBase.New(FileName, ModelFileName, ConfigDatFileName, ConfigurationDosFileName)
        End Sub

#End Region

        ''' <summary>
        ''' Imports the value of the configuration file
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Sub ReadFromFile()
            MyBase.ReadFromFile()
        End Sub


        ''' <summary>
        '''  Imports the value of the configuration file 
        '''  and doesn't execute some controls on file structure
        '''  The aim of this method is to improve the speed of software
        '''  on file reading when the same file was read with ReadFileAndContinueReadWithoutChecking()
        '''  Pay attention: if the file was read with ReadFile() or ReadFileAndContinueReadWithoutChecking
        '''  this method does the same work of previous versions and executes all controls
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub ReadFromFileWithoutCheck()
            ' ReadFromFile(False) skips the checks, so the checksum is verified here, and only
            ' when the read logged no errors or warnings.
            ReadFromFile(False)
            'Checks that are normally done in ReadFromFile, if reading is made without checks
            If UseChecksum AndAlso Not ContainsErrorsOrWarnings() Then
                VerifyChecksum()
            End If
        End Sub

        ''' <summary>
        ''' Writes the content of memory into file
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub WriteToFile()
            ' Write-only path: the integrity section is written first because the code below must
            ' find its header in the file text. The file is then read back and the checksum is
            ' computed over its actual text.
            If isFileForWriteOnly Then
                ' Write checksum into file
                WriteToFile(CHECKSUMSECTION_1, INTEGRITYCODE)


                If ContainsErrorsOrWarnings() Then
                    Return
                Else
                    'calculate checksum
                    Dim checksum As Integer
                    Dim fileContent As String
                    Dim lettureFile As StreamReader = Nothing

                    fileContent = Nothing

                    Try
                        lettureFile = New MyStreamReader(Me.FileName)
                        fileContent = lettureFile.ReadToEnd()

                    Catch ex As SystemException
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)

                    Finally
                        If lettureFile IsNot Nothing Then
                            lettureFile.Close()
                        End If

                    End Try

                    ' Stops before hashing if the file could not be read back.
                    If ContainsErrorsOrWarnings() Then Return

                    Dim index As Integer
                    index = fileContent.IndexOf(CHECKSUMSECTION)
                    If index = -1 Then
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
                        Return
                    End If
                    ' The hash covers the text from the first "[" after the checksum header to the
                    ' end of the file. The checksum section and anything before it are left out,
                    ' so writing the code does not change the hash.
                    index = fileContent.IndexOf("["c, index + 1)
                    If index = -1 Then
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
                        Return
                    End If
                    fileContent = fileContent.Substring(index)
                    checksum = ComputeChecksum(fileContent.ToString())

                    'write checksum
                    Dim result As Boolean
                    ' The profile API resolves a name without a folder against the Windows
                    ' directory, so a bare name gets ".\" to keep it in the current directory.
                    Dim writefilename As String
                    'WritePrivateProfileString does not add .\ to "FileName" if FileName does not contain a '\'
                    If String.Equals(System.IO.Path.GetFileName(FileName), FileName) Then
                        writefilename = ".\" + FileName
                    Else
                        writefilename = FileName
                    End If

                    ' "X" gives uppercase hex without padding. A negative result prints as eight
                    ' digits, such as FFFF0000 for -65536, which Convert.ToInt32(..., 16) in
                    ' VerifyChecksum reads back as the same value.
                    result = CyreZo.WritePrivateProfileString(CHECKSUMSECTION_1, INTEGRITYCODE, checksum.ToString("X"), writefilename)
                    If Not result Then
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_WRITE_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
                        Return
                    End If
                    ' Calling with all arguments Nothing flushes the cached profile data to disk.
                    CyreZo.WritePrivateProfileString(Nothing,
                             Nothing, Nothing, writefilename)
                End If
            Else
                ' Memory path: the text is rebuilt as "[section]" followed by "entry=value" lines,
                ' each ending with a new line, skipping the checksum section. VerifyChecksum
                ' hashes the raw file, so for it to pass, this text must equal the file as
                ' written, from the first section after the checksum section onward.
                Dim stringBufer As System.Text.StringBuilder = New System.Text.StringBuilder
                'get list of sections
                Dim sectionList As System.Collections.Specialized.StringCollection
                sectionList = GetSections()

                'create string buffer
                Dim i, j As Integer
                Dim entryList As System.Collections.Specialized.StringCollection
                For i = 0 To sectionList.Count - 1
                    If Not String.Equals(sectionList(i), CHECKSUMSECTION_1) Then
                        stringBufer.Append("[")
                        stringBufer.Append(sectionList(i))
                        stringBufer.Append("]")
                        stringBufer.Append(vbCrLf)

                        entryList = Me.Item(sectionList(i))
                        For j = 0 To entryList.Count - 1
                            stringBufer.Append(entryList(j))
                            stringBufer.Append("=")
                            stringBufer.Append(Me.Item(sectionList(i), entryList(j)))
                            stringBufer.Append(vbCrLf)
                        Next
                    End If
                Next

                'compute chacksum
                Dim checksum As Integer
                ' Hex gives the same unpadded uppercase form as ToString("X").
                checksum = ComputeChecksum(stringBufer.ToString())

                'write it
                Me.Item(CHECKSUMSECTION_1, INTEGRITYCODE) = Hex(checksum)
                Me.WriteToFile(CHECKSUMSECTION_1)
            End If
        End Sub

        ''' <summary>
        ''' Gets the list of sections
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shadows Function GetSections() As System.Collections.Specialized.StringCollection
            Return MyBase.GetSections()
        End Function

        ''' <summary>
        ''' Closes file
        ''' </summary>
        ''' <remarks></remarks>
        Public Shadows Sub CloseFile()
            MyBase.CloseFile()
        End Sub

        ''' <summary>
        ''' Writes the content of memory into file
        ''' and then closes file
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub WriteToFileAndClose()
            WriteToFile()
            CloseFile()
        End Sub

#Region "SafeFile methods"

        ''' <summary>
        ''' Compares the file checksum with what is written in
        ''' the file
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub VerifyChecksum()
            'read the first non comment line of the file
            If ReadAllFile.Length = 0 Then
                AddErrorToList(TTErrorClass.enErrorCode.ERR_EMPTY_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
                Return
            End If

            Dim actualChecksum As Integer
            Dim readChecksum As String

            Dim i, checksumSection As Integer
            Dim lines As String
            Dim stringBuffer, remainingString As String

            ' Lines must end with CRLF, and the first line must be exactly "[IntegrityChecks]". The
            ' constant is qualified because the local checksumSection hides it (names ignore case).
            ' Any other first line, even a blank one, is reported as ERR_FILE_FORMAT at that line
            ' index.
            lines = ReadAllFile
            Dim separator() As String = {vbCrLf}
            Dim words() As String
            words = lines.Split(separator, StringSplitOptions.None)
            Dim index, startOfLine As Integer
            Dim inEx As SystemException

            For i = 0 To words.Length - 1
                If Not String.Equals(words(i), vbCrLf) And _
                   Not String.Equals(words(i), TTSafeConfigurationFile.CHECKSUMSECTION) Then
                    Me.AddErrorToList(i, TTErrorClass.enErrorCode.ERR_FILE_FORMAT, TTErrorClass.enErrorType.ERROR_TYPE)
                    Return
                End If

                'find index of checksum's section
                If String.Equals(words(i), TTSafeConfigurationFile.CHECKSUMSECTION) Then
                    checksumSection = i
                    Exit For
                End If
            Next

            ' index of next section must be greater than index of checksum section
            For index = checksumSection + 1 To words.Length - 1
                ' If no later line starts with "[", the loop ends with index equal to
                ' words.Length, which is tested below. That also covers a checksum section on the
                ' last line.
                If words(index).StartsWith("[") Then
                    'Found Name of next section
                    startOfLine = index
                    Exit For
                End If
            Next
            If index = words.Length Then
                Me.AddErrorToList(index, TTErrorClass.enErrorCode.ERR_FILE_FORMAT, TTErrorClass.enErrorType.ERROR_TYPE)
                Return
            End If

            'Index of next section
            stringBuffer = words(startOfLine)
            'Index of end of last readable line in file before next Section
            startOfLine = ReadAllFile.IndexOf(stringBuffer)
            If startOfLine = -1 Then
                Me.AddErrorToList(index, TTErrorClass.enErrorCode.ERR_FILE_FORMAT, TTErrorClass.enErrorType.ERROR_TYPE)
                Return
            End If

            ' The hashed span starts at the first occurrence of that header text and runs to the
            ' end of the file, matching the span WriteToFile hashes.
            remainingString = ReadAllFile.Substring(startOfLine)
            actualChecksum = ComputeChecksum(remainingString)

            readChecksum = Me.Item(CHECKSUMSECTION_1, INTEGRITYCODE)

            ' Any error logged so far, including one from reading the entry, is reported as
            ' ERR_ENTRY_CHECK.
            If ContainsErrorsOrWarnings() Then
                Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_ENTRY_CHECK, TTErrorClass.enErrorType.ERROR_TYPE)
                Return
            End If

            If readChecksum.Length = 0 Then
                Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_CHECKSUM_ERROR, TTErrorClass.enErrorType.ERROR_TYPE)
                Return
            End If

            Try

                ' Convert.ToInt32 throws on text that is not hex or is longer than eight digits,
                ' and that is also reported as a checksum error.
                If actualChecksum <> _
                   Convert.ToInt32(readChecksum, 16) Then
                    Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_CHECKSUM_ERROR, TTErrorClass.enErrorType.ERROR_TYPE)
                    Return
                End If

            Catch inEx
                Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_CHECKSUM_ERROR, TTErrorClass.enErrorType.ERROR_TYPE)
            End Try

        End Sub

#Region "Computation of SafeFile checksum"

        ''' <summary>
        ''' Computes the checksum of file's content 
        ''' </summary>
        ''' <param name="Lines">the file content</param>
        ''' <remarks></remarks>
        Private Function ComputeChecksum(ByVal Lines As String) As Integer
            ' The result packs two 16-bit outputs: H 0x1234 and L 0xABCD give 0x1234ABCD. An H of
            ' 0x8000 or more makes the result negative.
            Dim i As Integer
            Dim H, L As Integer

            For i = 0 To 4
                State(i) = 0
            Next

            ' Seeds all five state slots with the second argument and mixes in the first. Any
            ' change to the seed, the step or the finish changes every checksum, and existing
            ' files then fail verification.
            crypt(31261, 28459)

            crypt(Lines)

            ' Two more steps with zero input produce the high and low halves.
            H = crypt(0, 0)
            L = crypt(0, 0)

            Return (H << 16) + L
        End Function

        ''' <summary>
        ''' One generator step: State(4) is rotated right by 3 bits within 16 bits, the slots shift,
        ''' the input is mixed into State(3), and the two are added with end-around carry. For
        ''' State(4) = 1, D is 0 and C is 0x2000, so A is 0x2000.
        ''' </summary>
        Private Function crypt(ByVal dato As Integer, ByVal ini As Integer) As Integer
            Dim A, D As Integer
            Dim R, I As Integer
            Dim C As Integer
            R = 0
            A = 0
            D = 0
            C = 0
            If ini <> 0 Then
                For I = 0 To 4
                    State(I) = ini
                Next
            End If
            D = State(4) \ &H8
            C = State(4) << &HD And &HFFFF
            A = CInt((D + C) And &HFFFF)
            State(4) = State(3)
            State(3) = State(2) Xor dato
            State(2) = State(1)
            State(1) = State(0)
            R = A + State(3)
            ' A carry out of 16 bits is added back in: A 0xFFFF plus State(3) 2 gives 0x10001,
            ' then 0x10002, which is kept as 0x0002.
            If (R And &HFFFF0000L) <> 0 Then
                R = R + 1
            End If
            State(0) = R And &HFFFF

            crypt = State(0) Xor State(2)
        End Function

        ''' <summary>
        ''' Repeats the step of the integer overload once per character. Characters go in as UTF-16
        ''' code units, so the checksum depends on the decoded text, not on the file bytes. Empty
        ''' text leaves the state unchanged.
        ''' </summary>
        Private Function crypt(ByVal dato As String) As Integer
            Dim A, D As Integer
            Dim R, I As Integer
            Dim C As Integer

            R = 0
            A = 0
            D = 0
            C = 0

            For I = 0 To dato.Length - 1
                D = State(4) \ &H8
                C = State(4) << &HD And &HFFFF
                A = CInt((D + C) And &HFFFF)
                State(4) = State(3)
                State(3) = State(2) Xor Convert.ToInt32(dato.Chars(I))
                State(2) = State(1)
                State(1) = State(0)
                R = A + State(3)
                If (R And &HFFFF0000L) <> 0 Then
                    R = R + 1
                End If
                State(0) = R And &HFFFF
            Next
            Return State(0) Xor State(2)
        End Function

#End Region

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or Sets if checksum must be used;
        ''' it could be useful in older releases
        ''' </summary>
        ''' <value>Returns True if checksum is used else it returns False
        ''' </value>
        ''' <returns>True if checksum is used else it returns False
        ''' </returns>
        ''' <remarks></remarks>
        Protected Property UseChecksum() As Boolean
            Get
                Return UseChecksumVar
            End Get

            Set(ByVal Value As Boolean)
                UseChecksumVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the model file name
        ''' </summary>
        ''' <value>Returns the complete path of the model file</value>
        ''' <returns>the complete path of the model file</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ModelFileName() As String
            Get
                Return MyBase.ModelFileName
            End Get
        End Property

#End Region

#Region "Overridable methods"

        ''' <summary>
        ''' Chooses the right recovery operations in the
        ''' event that the file is corrupted
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub SelectRightOperations()
            ' RELOAD_FILE: errors are cleared because the file is rebuilt from the model. Any
            ' error in the rebuild sets NO_RELOAD_FILE and nothing is written.
            Select Case FileStatus
                Case TTConfigurationFile.enFileStatus.RELOAD_FILE
                    'clear error list
                    ErrorsList.Clear()
                    'crete file from model file
                    CreateNewFileFromModel()
                    If ContainsErrorsOrWarnings() Then
                        'return error file status
                        SetStateFile(enFileStatus.NO_RELOAD_FILE)
                        Return
                    Else
                        'write file
                        WriteToFile()
                    End If

                    'deleting more entries is more or less the same 
                    'as deleting whole sections
                Case TTConfigurationFile.enFileStatus.SECTIONS_OR_ENTRIES_UPDATED
                    'File's lost sections and entries must be managed and saved in memory before
                    'switching to WriteFromMemory mode
                    AddLostSectionsAndEntries()
                    ' Lost sections and entries are restored in memory before the ones not allowed
                    ' are removed. If either step fails, the status becomes
                    ' SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED and the write is skipped.
                    If ContainsErrorsOrWarnings() Then
                        'return error file status
                        SetStateFile(enFileStatus.SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED)
                        Return
                    End If

                    'Removing of not allowed sections and entries is done here, so only during write file
                    RemoveNotAllowedSectionsAndEntries()
                    If ContainsErrorsOrWarnings() Then
                        'return error file status
                        SetStateFile(enFileStatus.SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED)
                        Return
                    End If

                    'write file
                    WriteToFile()
            End Select

        End Sub

        ''' <summary>
        ''' Verifies the integrity of file and 
        ''' selects the right operation
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OtherChecks()
            ' The checksum is verified only when it is enabled and earlier checks logged nothing;
            ' the model comparison and recovery always run.
            If UseChecksum AndAlso Not ContainsErrorsOrWarnings() Then
                'verify checksum
                VerifyChecksum()
            End If

            'compare the file with model
            CompareFileWithModel()

            'select right operations
            SelectRightOperations()

            ' The model file is closed only after recovery, which may rebuild the file from it.
            If Not ModelFileVar Is Nothing Then
                ModelFileVar.CloseFile()
            End If
        End Sub

#End Region


    End Class

End Namespace
