Imports System.Text.RegularExpressions
Imports System.Collections.Specialized

Namespace CyreZo
    ''' <summary>
    ''' Classe che consente di leggere un file di configurazione
    ''' </summary>
    <CLSCompliant(True)> _
    Public Class TTConfigurationFile
        Inherits CyreZo

#Region "Enumeration"

        ''' <summary>
        ''' Status reached after CompareFileWithModel and SelectRightOperations. The constructors
        ''' set NONE, which stays in place only when the file had read errors and no model name was
        ''' given.
        ''' </summary>
        Public Enum enFileStatus
            NONE = 0
            ''' <summary>
            ''' Set when the file matches the model, or when no model name was given and the file
            ''' read cleanly.
            ''' </summary>
            OK = 1
            ''' <summary>
            ''' Set when differences were found and the reload flag is true. SelectRightOperations
            ''' then fills and removes entries and writes the file.
            ''' </summary>
            SECTIONS_OR_ENTRIES_UPDATED = 2
            ''' <summary>
            ''' Set by SelectRightOperations when filling lost entries or removing undeclared ones
            ''' produced errors, so nothing was written.
            ''' </summary>
            SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED = 3
            ''' <summary>
            ''' Set when the file itself had read errors, a model name exists and the reload flag is
            ''' true. The file is then rebuilt from the model.
            ''' </summary>
            RELOAD_FILE = 4
            ''' <summary>
            ''' Set when rebuilding from the model reported errors, so the file was not written.
            ''' </summary>
            NO_RELOAD_FILE = 5
            ''' <summary>
            ''' Set when differences or read errors exist but the reload flag is false.
            ''' SelectRightOperations does nothing for this status, so the caller must act on it.
            ''' </summary>
            FILE_MUST_BE_RELOADED = 6
        End Enum

        ''' <summary>
        ''' Keywords of a check line, mapped by CheckOperation. The first bracketed keyword becomes
        ''' CompareOperation and tests the extracted value. The keyword after the closing
        ''' parenthesis becomes Operation and decides what is written: VALORE copies the extracted
        ''' value, UGUALE writes the fixed Value, and DIVENTA rewrites a date.
        ''' </summary>
        Private Enum enOperationType
            NONE = 0
            UGUALE = 1
            DIVERSO = 2
            CONTIENE = 3
            NON_CONTIENE = 4
            COMPRESO = 5
            VALORE = 6
            ''' <summary>
            ''' Compare the last two characters of a two-digit-year date numerically with
            ''' CompareValue.
            ''' </summary>
            yy_MAGGIORE = 7
            yy_MINORE = 8
            DIVENTA = 9
        End Enum

#End Region

#Region "Types"

        ''' <summary>
        ''' One parsed check line from the Config_Dat or CfgDosFile model section, built by
        ''' CreateCheckValuesConfig and evaluated by CheckAndEvaluateDosValue. An empty or null
        ''' DosFileName selects the data-file path through Index. Otherwise the Dos fields locate
        ''' the value in an external text file.
        ''' </summary>
        Private Structure strConfigDatValues
            Dim SectionName As String
            Dim EntryName As String
            ''' <summary>
            ''' Position passed to ConfigDatObject.Datif. It is parsed only when the third part of
            ''' the check line is a plain number.
            ''' </summary>
            Dim Index As Integer
            Dim StartIndex As Integer
            ''' <summary>
            ''' Length of the substring to cut from StartIndex. The value 250 means take everything
            ''' from StartIndex to the end.
            ''' </summary>
            Dim NumChars As Integer
            Dim TypeValue As String
            Dim CompareOperation As enOperationType
            ''' <summary>
            ''' Operand of CompareOperation. For COMPRESO it holds a range written as
            ''' "low&lt;&gt;high", for example "10&lt;&gt;20".
            ''' </summary>
            Dim CompareValue As String
            Dim Operation As enOperationType
            Dim Value As String
            Dim DosFileName As String
            Dim DosSectionName As String
            Dim DosEntryName As String
            ''' <summary>
            ''' Zero-based field number in the text file split by DosSeparatorVar. The value -1
            ''' means the value is found instead by searching for DosSectionName and DosEntryName.
            ''' </summary>
            Dim DosNumLine As Integer
        End Structure

        ''' <summary>
        ''' One model entry, parsed by CreateModelDataValues from a value shaped like
        ''' "Type;Default:value;alt1;alt2;". AllPossibleValues accepts any value. Otherwise a value
        ''' must equal DefaultValue or one of OtherValues, ignoring case.
        ''' </summary>
        Private Structure strModelDataValues
            Dim SectionName As String
            Dim EntryName As String
            Dim DefaultValue As String
            Dim OtherValues As StringCollection
            Dim AllPossibleValues As Boolean
            Dim TypeValue As String
        End Structure

#End Region

#Region "Constants"

        ''' <summary>
        ''' Reserved model section that holds check lines for the data file. VerifyWithModelFile and
        ''' CreateNewFileFromModel skip it when comparing.
        ''' </summary>
        Private Const CONFIGDAT As String = "Config_Dat"
        ''' <summary>
        ''' Reserved model section that holds check lines that read external text files.
        ''' </summary>
        Private Const CFGDOSFILE As String = "CfgDosFile"
        ''' <summary>
        ''' Reserved model section that lists external text file names, each with an optional
        ''' expected field count after a ';'.
        ''' </summary>
        Private Const DOSFILESLIST As String = "DosFilesList"
        ''' <summary>
        ''' When this is the exact third field of a model value, any value is accepted for the
        ''' entry.
        ''' </summary>
        Private Const ALL_OTHER_VALUES As String = "ALL_OTHER_VALUES"
        ''' <summary>
        ''' The date patterns are chosen by the type code. Callers accept a value only when the
        ''' match length equals the format length, for example 6 for ddMMyy and 10 for dd/MM/yyyy. A
        ''' failed match has length 0 and so always fails.
        ''' </summary>
        Private Const RegexDateValueString As String = "^(?:(?:31()(?:0[13578]|1[02]))\1|(?:(?:29|30)()(?:0[1,3-9]|1[0-2])\2))(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:0[1-9]|1\d|2[0-8])()(?:(?:0[1-9])|(?:1[0-2]))\3(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:29()02\4((?:1[9]|2[0,1]))(?:([02468][480]|[13579][2,6]|)))$"
        Private Const RegexDateValueString_1 As String = "^(?:(?:31()(?:0[13578]|1[02]))\1|(?:(?:29|30)()(?:0[1,3-9]|1[0-2])\2))\d{2}$|^(?:0[1-9]|1\d|2[0-8])()(?:(?:0[1-9])|(?:1[0-2]))\3\d{2}$|^(?:29()02\4(?:([02468][480]|[13579][2,6]|)))$"
        Private Const RegexDateValueString_2 As String = "^(?:(?:31(\/)(?:0[13578]|1[02]))\1|(?:(?:29|30)(\/)(?:0[1,3-9]|1[0-2])\2))(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:0[1-9]|1\d|2[0-8])(\/)(?:(?:0[1-9])|(?:1[0-2]))\3(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:29(\/)02\4((?:1[9]|2[0,1]))(?:([02468][480]|[13579][2,6]|)))$"
        Private Const RegexDateValueString_3 As String = "^(?:(?:31(\/)(?:0?[13578]|1[02]))\1|(?:(?:29|30)(\/)(?:0?[1,3-9]|1[0-2])\2))\d{2}$|^(?:0?[1-9]|1\d|2[0-8])(\/)(?:(?:0?[1-9])|(?:1[0-2]))\3\d{2}$|^(?:29(\/)0?2\4(?:([02468][480]|[13579][2,6]|)))$"
        ''' <summary>
        ''' Exactly four digits, hours 00 to 23 then minutes 00 to 59. For example "2359" passes and
        ''' "2400" fails.
        ''' </summary>
        Private Const RegexHourValueString As String = "^([0-1][0-9]|[2][0-3])([0-5][0-9])$"
        ''' <summary>
        ''' CreateCheckValuesConfig accepts a check line only when this pattern matches the whole
        ''' line. Its alternatives cover the S and N types with their comparison keywords, the
        ''' two-digit-year and four-digit-year date types, and HHmm.
        ''' </summary>
        Private Const RegexCheckString As String = "^(?:[A-Za-z0-9_]{1,}(-)[A-Za-z0-9_%]{1,}(-)(?:[0-9]{1,}|([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\]))(-)(\()(\[)[0-9]{1,}(\,)[0-9]{1,}(\,)(?:S(\])(\[)(?:UGUALE|DIVERSO|CONTIENE|NON_CONTIENE)(\])|N(\])(\[)(?:UGUALE|DIVERSO|COMPRESO)(\]))([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\])(\))(\[)(?:UGUALE(\])([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\])|VALORE(\])|DIVENTA(\])([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\]))|[A-Za-z0-9_]{1,}(-)[A-Za-z0-9_%]{1,}(-)(?:[0-9]{1,}|([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\]))(-)(\()(\[)[0-9]{1,}(\,)[0-9]{1,}(\,)(?:S|N)(\])(\))(\[)VALORE(\])|[A-Za-z0-9_]{1,}(-)[A-Za-z0-9_%]{1,}(-)(?:[0-9]{1,}|([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\]))(-)(\()(\[)[0-9]{1,}(\,)[0-9]{1,}(\,)(?:ddMMyy|dd/MM/yy)(\])(?:(\[)((?:yy_MAGGIORE|yy_MINORE))(\])(\[)[0-9]{2}(\])(\))(\[)(?:VALORE(\])|DIVENTA(\]))(\[)(?:ddMM([0-9]{2})yy|dd/MM/([0-9]{2})yy)(\])|(\))(\[)VALORE(\]))|[A-Za-z0-9_]{1,}(-)[A-Za-z0-9_%]{1,}(-)(?:[0-9]{1,}|([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\]))(-)(\()(\[)[0-9]{1,}(\,)[0-9]{1,}(\,)(?:ddMMyyyy|dd/MM/yyyy)(\])(\))(\[)(?:VALORE(\])|DIVENTA(\])(\[)(?:ddMMyy|dd/MM/yy)(\]))|[A-Za-z0-9_]{1,}(-)[A-Za-z0-9_%]{1,}(-)(?:[0-9]{1,}|([[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{2,}\]))(-)(\()(\[)[0-9]{1,}(\,)[0-9]{1,}(\,)HHmm(\])(\))(\[)VALORE(\]))$"
        ''' <summary>
        ''' A non-empty second field of a model value must begin with this prefix. The text after it
        ''' is the default, so "Default:ON" gives "ON".
        ''' </summary>
        Private Const DEFAULT_POS As String = "Default:"

#End Region

#Region "Variables"

        ''' <summary>
        ''' An empty string means there is no model. CloseFile clears it, so a later
        ''' CompareFileWithModel on the same instance treats the file as having no model.
        ''' </summary>
        Private ModelFileNameVar As String
        ''' <summary>
        ''' Loaded model shared by VerifyWithModelFile, CreateNewFileFromModel and
        ''' AddLostSectionsAndEntries. CompareFileWithModel replaces it on each run.
        ''' </summary>
        Protected ModelFileVar As TTConfigurationFile
        ''' <summary>
        ''' An empty or null value turns off recovery from the data file in
        ''' AddLostSectionsAndEntries.
        ''' </summary>
        Private ConfigDatFileNameVar As String
        ''' <summary>
        ''' Full paths of external text files. Each one is matched to a DOSFILESLIST entry by file
        ''' name only, ignoring case.
        ''' </summary>
        Private ConfigurationDosFileNameVar As Collections.Specialized.StringCollection
        Private FileStatusVar As enFileStatus
        ''' <summary>
        ''' Holds strModelDataValues items. VerifyWithModelFile adds every model entry, then removes
        ''' those present with a valid value.
        ''' </summary>
        Private SectionsAndEntriesLost As ArrayList
        ''' <summary>
        ''' Key is the section name. The value is an undeclared entry name, or an empty string for a
        ''' whole undeclared section. Several entries under one key are read back joined by commas.
        ''' </summary>
        Private SectionsAndEntriesNotAllowed As Collections.Specialized.NameValueCollection
        ''' <summary>
        ''' Created once per instance, on the first AddLostSectionsAndEntries call that needs it.
        ''' </summary>
        Private ConfigDatObject As DaldaRex
        ''' <summary>
        ''' Key is the upper-cased full path of a text file. The value is the whole text of that
        ''' file.
        ''' </summary>
        Private DosLines As Collections.Specialized.NameValueCollection
        ''' <summary>
        ''' Splits a text file into numbered fields, both for the count check in
        ''' AddLostSectionsAndEntries and for DosNumLine lookups. The default is CRLF.
        ''' </summary>
        Private DosSeparatorVar As String = vbCrLf
        ''' <summary>
        ''' Section/entry pairs handled by the last AddLostSectionsAndEntries run, whatever source
        ''' gave their value.
        ''' </summary>
        Private UpdatedSectionsAndEntriesVar As Collections.Specialized.NameValueCollection
        ''' <summary>
        ''' Section/entry pairs that RemoveNotAllowedSectionsAndEntries tried to delete. An empty
        ''' entry stands for a whole section.
        ''' </summary>
        Private RemovedSectionsAndEntriesVar As Collections.Specialized.NameValueCollection
        ''' <summary>
        ''' True lets differences be repaired and the file rewritten. False only reports them as
        ''' FILE_MUST_BE_RELOADED.
        ''' </summary>
        Private FileMustBeReloadFromModel As Boolean
        ''' <summary>
        ''' Passed to Utilities.CreatePathValue for PATH-typed values and defaults.
        ''' </summary>
        Private ModelUsesPathReplaceOnlyStartStringVar As Boolean = True

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Costruttore senza riferimento al modello
        ''' </summary>
        Public Sub New(ByVal FileName As String)
            ' With an empty model name, CompareFileWithModel only sets OK for a file that read
            ' cleanly, and nothing is repaired.
            MyBase.New(FileName)
            Me.FileMustBeReloadFromModel = False
            FileStatusVar = enFileStatus.NONE
            ModelFileNameVar = String.Empty
            ConfigDatFileNameVar = String.Empty
            ' The file type is forced to INI after base construction, so the base treats the file
            ' as sections and entries.
            MyBase.TypeFile = enTypeFile.INI
        End Sub

        ''' <summary>
        ''' Costruttore con riferimento al modello
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String)
            MyBase.New(FileName)
            ' Giving a model name turns on automatic repair.
            Me.FileMustBeReloadFromModel = True
            FileStatusVar = enFileStatus.NONE
            ModelFileNameVar = ModelFileName
            ConfigDatFileNameVar = String.Empty
            MyBase.TypeFile = enTypeFile.INI
        End Sub

        ''' <summary>
        ''' Costruttore con riferimento al modello
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal FileMustBeReload As Boolean)
            MyBase.New(FileName)
            ' An explicit flag. False means differences found against the model are only reported.
            Me.FileMustBeReloadFromModel = FileMustBeReload
            FileStatusVar = enFileStatus.NONE
            ModelFileNameVar = ModelFileName
            ConfigDatFileNameVar = String.Empty
            MyBase.TypeFile = enTypeFile.INI
        End Sub

        ''' <summary>
        ''' Costruttore con Nome file di Modello
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal ConfigDatFileName As String)
            ' Chains to the two-argument constructor, so repair is turned on here too.
            Me.New(FileName, ModelFileName)
            ConfigDatFileNameVar = ConfigDatFileName
        End Sub

        ''' <summary>
        ''' Costruttore con Nome file di Modello
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal ConfigDatFileName As String, ByVal ConfigurationDosFilesName As Collections.Specialized.StringCollection)
            Me.New(FileName, ModelFileName, ConfigDatFileName)
            ' Each path's file name is later compared with the names listed in DOSFILESLIST.
            ConfigurationDosFileNameVar = ConfigurationDosFilesName
        End Sub

        ''' <summary>
        ''' Costruttore con Nome file di Modello
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal ModelFileName As String, ByVal ConfigDatFileName As String, ByVal ConfigurationDosFileName As String)
            Me.New(FileName, ModelFileName, ConfigDatFileName)
            ' A single path is wrapped in a one-item collection, so AddLostSectionsAndEntries
            ' handles both overloads the same way.
            ConfigurationDosFileNameVar = New StringCollection
            ConfigurationDosFileNameVar.Add(ConfigurationDosFileName)
        End Sub

#End Region

#Region "New Methods"

        ''' <summary>
        ''' Legge il file di configurazione ed esegue i controlli con il modello.
        ''' </summary>
        Public Overloads Sub ReadFromFile()
            ' OtherChecks runs after loading and may rewrite the file on disk, so calling this
            ' overload can change the file.
            ReadFromFile(True)
            OtherChecks()
        End Sub

        Friend Sub ReadFromFileWithoutCheck()
            ' Loads without comparing to the model and without writing. This is the form used for
            ' the model file's own checks.
            ReadFromFile(False)
        End Sub

        ''' <summary>
        ''' Chiude il file
        ''' </summary>
        ''' <remarks>
        ''' Il file deve essere prima aperto con ReadFromFile
        ''' </remarks>
        Public Shadows Sub CloseFile()
            MyBase.CloseFile()
            ' Clearing the model name makes any later compare on this instance skip the model.
            ModelFileNameVar = String.Empty
        End Sub

        Public Shadows Sub WriteToFileAndClose()
            ' Writes before closing. Closing also clears the model name.
            WriteToFile()
            CloseFile()
        End Sub

        Public Overridable Overloads Sub WriteToFile()
            MyBase.WriteToFile()
        End Sub

        Public Shadows Sub RemoveSection(ByVal SectionName As String)
            ' A failed removal is recorded as a warning with entry position -1 instead of raising
            ' an exception.
            If Not Remove(SectionName) Then AddErrorToList(SectionName, String.Empty, -1, TTErrorClass.enErrorCode.ERR_REMOVING_SECTION, TTErrorClass.enErrorType.WARNING_TYPE)
        End Sub

        Public Shadows Function GetEntries(ByVal SectionName As String) As StringCollection
            Return MyBase.GetEntries(SectionName)
        End Function

        ''' <summary>
        ''' Nome file del modello.
        ''' </summary>
        Public ReadOnly Property ModelFileName() As String
            Get
                Return ModelFileNameVar
            End Get
        End Property

        ''' <summary>
        ''' Stato del file.
        ''' </summary>
        Public ReadOnly Property FileStatus() As enFileStatus
            Get
                Return FileStatusVar
            End Get
        End Property

        ''' <summary>
        ''' Indica se la funzione che crea il PATH usa solo il metodo PathReplaceOnlyStartString o sioe il PathRepplace 
        ''' </summary>
        Public Property ModelUsesPathReplaceOnlyStartString() As Boolean
            Get
                Return ModelUsesPathReplaceOnlyStartStringVar
            End Get
            Set(ByVal Value As Boolean)
                ModelUsesPathReplaceOnlyStartStringVar = Value
            End Set
        End Property

        Public Property DosEntrySeparator() As String
            Get
                Return DosSeparatorVar
            End Get
            Set(ByVal Value As String)
                DosSeparatorVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Sezioni aggiornate
        ''' </summary>
        Public ReadOnly Property UpdatedSectionsAndEnitres() As Collections.Specialized.NameValueCollection
            Get
                ' Nothing until AddLostSectionsAndEntries has processed at least one lost entry.
                Return UpdatedSectionsAndEntriesVar
            End Get
        End Property

        ''' <summary>
        ''' Sezione rimossa
        ''' </summary>
        Public Shadows ReadOnly Property RemovedSectionsAndEnitres() As Collections.Specialized.NameValueCollection
            Get
                ' Nothing until RemoveNotAllowedSectionsAndEntries has found something to delete.
                Return RemovedSectionsAndEntriesVar
            End Get
        End Property

#End Region

#Region "Private Methods"


        Private Sub VerifyWithModelFile()
            ' With no model name there is nothing to compare, so only an error is recorded.
            If ModelFileNameVar.Length = 0 Then
                AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                Exit Sub
            End If
            ' Reuses the model already loaded by CompareFileWithModel. A new model is loaded only
            ' when none exists or the current one is marked unused.
            If ModelFileVar Is Nothing Or ModelFileVar.isUnsedFile Then
                ModelFileVar = New TTConfigurationFile(ModelFileNameVar)
                If ModelFileVar.ContainsErrorsOrWarnings Then
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                    Exit Sub
                End If
                ModelFileVar.ReadFromFile()
                If ModelFileVar.ContainsErrorsOrWarnings Then
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                    Exit Sub
                End If
            End If
            Dim i As Integer
            ' Both result collections are created only when null and are not cleared here, so a
            ' second call on the same instance adds to the earlier results.
            If SectionsAndEntriesLost Is Nothing Then
                SectionsAndEntriesLost = New ArrayList
            End If
            If SectionsAndEntriesNotAllowed Is Nothing Then
                SectionsAndEntriesNotAllowed = New NameValueCollection
            End If
            'Check sections against model file
            Dim SectionsModel As Collections.Specialized.StringCollection = ModelFileVar.GetSections
            ' Model sections are removed from this list as they are matched, so what remains at
            ' the end are file sections the model does not declare.
            Dim Sections As StringCollection = GetSections
            For i = 0 To SectionsModel.Count - 1
                ' The reserved sections only drive value recovery and are never compared with the
                ' file.
                If Not String.Equals(SectionsModel.Item(i), CONFIGDAT) And Not String.Equals(SectionsModel.Item(i), CFGDOSFILE) And Not String.Equals(SectionsModel.Item(i), DOSFILESLIST) Then
                    Dim ModelValue As StringCollection = ModelFileVar.Item(SectionsModel.Item(i))
                    If ModelFileVar.ContainsErrorsOrWarnings Then
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                        Exit Sub
                    End If
                    Dim EntriesValue As New StringCollection
                    ' When the file has the section, its entry names are taken. Otherwise the list
                    ' stays empty and every model entry of that section stays lost.
                    If Sections.Contains(SectionsModel.Item(i)) Then
                        Sections.Remove(SectionsModel.Item(i))
                        EntriesValue = Item(SectionsModel.Item(i))
                    End If
                    Dim j As Integer
                    Dim TmpValue As strModelDataValues
                    For j = 0 To ModelValue.Count - 1
                        TmpValue = New strModelDataValues
                        ' A malformed model value aborts the whole check with an error, leaving
                        ' the result lists partly filled.
                        If Not CreateModelDataValues(SectionsModel.Item(i), ModelValue.Item(j), TmpValue) Then
                            AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                            Exit Sub
                        End If
                        ' Every model entry is first treated as lost. The loop below removes those
                        ' that exist and pass the checks.
                        SectionsAndEntriesLost.Add(TmpValue)
                        ' Removing matched names leaves in EntriesValue only the file entries the
                        ' model does not declare. The name comparison is case-sensitive.
                        If EntriesValue.Contains(ModelValue.Item(j)) Then
                            EntriesValue.Remove(ModelValue.Item(j))
                        End If
                    Next j
                    If EntriesValue.Count > 0 Then
                        For j = 0 To EntriesValue.Count - 1
                            ' Each undeclared entry is added under its section key, so one key can
                            ' carry several entries.
                            SectionsAndEntriesNotAllowed.Add(SectionsModel.Item(i), EntriesValue.Item(j))
                        Next j
                    End If
                End If
            Next i
            If Sections.Count > 0 Then
                For i = 0 To Sections.Count - 1
                    ' An empty entry name marks the whole section for removal.
                    SectionsAndEntriesNotAllowed.Add(Sections.Item(i), String.Empty)
                Next i
            End If
            'Verify Modify value with model file
            Dim k As Integer
            ' The index advances only when an entry stays in the list, because RemoveAt shifts
            ' later items down one place.
            i = 0
            While i < SectionsAndEntriesLost.Count
                Dim Value As strModelDataValues = CType(SectionsAndEntriesLost.Item(i), strModelDataValues)
                ' Entries that are still absent from the file stay lost.
                If Item(Value.SectionName).Contains(Value.EntryName) Then
                    'Verifico il valore TypeValue
                    Dim Equals As Boolean = True
                    Dim FileValue As String = Item(Value.SectionName, Value.EntryName)
                    ' A read error on the file stops the check, leaving the remaining items as
                    ' lost.
                    If ContainsErrorsOrWarnings Then
                        Exit Sub
                    End If
                    ' An empty value skips the type check and goes straight to the default and
                    ' allowed-values check.
                    If FileValue.Length > 0 Then
                        Select Case Value.TypeValue
                            Case "N"
                                For k = 0 To FileValue.Length - 1
                                    ' Only digits and '.' pass, so "12.5" is accepted and "-3" or
                                    ' "1,5" are rejected.
                                    If Not Char.IsDigit(FileValue.Chars(k)) And FileValue.Chars(k) <> "."c Then
                                        Equals = False
                                        Exit For
                                    End If
                                Next k
                            Case "S"
                            Case "ddMMyy"
                                ' The match must cover all six characters. A partial or failed
                                ' match has a different length.
                                If Regex.Match(FileValue, RegexDateValueString_1).Length <> 6 Then
                                    Equals = False
                                End If
                            Case "dd/MM/yy"
                                If Regex.Match(FileValue, RegexDateValueString_3).Length <> 8 Then
                                    Equals = False
                                End If
                            Case "ddMMyyyy"
                                If Regex.Match(FileValue, RegexDateValueString).Length <> 8 Then
                                    Equals = False
                                End If
                            Case "dd/MM/yyyy"
                                If Regex.Match(FileValue, RegexDateValueString_2).Length <> 10 Then
                                    Equals = False
                                End If
                            Case "HHmm"
                                If Regex.Match(FileValue, RegexHourValueString).Length <> 4 Then
                                    Equals = False
                                End If
                            Case "PATH"
                                ' PATH values are converted before comparison because
                                ' CreateModelDataValues converts PATH defaults the same way.
                                FileValue = Utilities.CreatePathValue(FileValue, ModelUsesPathReplaceOnlyStartString)
                        End Select
                    End If
                    ' The value is checked against the allowed values only when the type check
                    ' passed. AllPossibleValues accepts anything, otherwise the value must equal
                    ' the default or an alternative, ignoring case.
                    If Equals Then
                        If Not Value.AllPossibleValues Then
                            If Value.DefaultValue Is Nothing OrElse Not String.Equals(FileValue.ToUpper, Value.DefaultValue.ToUpper) Then
                                If Value.OtherValues.Count > 0 Then
                                    For k = 0 To Value.OtherValues.Count - 1
                                        If String.Equals(FileValue.ToUpper, Value.OtherValues.Item(k).ToUpper) Then
                                            Exit For
                                        End If
                                    Next k
                                    ' k reaches Count only when the loop ended without a match.
                                    ' With OtherValues {"A","B"} and file value "c", k becomes 2
                                    ' and the value is rejected.
                                    If k = Value.OtherValues.Count Then Equals = False
                                Else
                                    ' With no default match and no alternatives listed, only the
                                    ' default would have been accepted.
                                    Equals = False
                                End If
                            End If
                        End If
                    End If
                    If Equals Then
                        ' A valid entry leaves the lost list, and i stays put because the next
                        ' item has shifted into this position.
                        SectionsAndEntriesLost.RemoveAt(i)
                    Else
                        i += 1
                    End If
                Else
                    i += 1
                End If
            End While
        End Sub

        ''' <summary>
        ''' Fills TmpValue from one model value and returns False when its shape is not recognised.
        ''' Callers treat False as a broken model.
        ''' </summary>
        Private Function CreateModelDataValues(ByVal SectionName As String, ByVal EntryName As String, ByRef TmpValue As strModelDataValues) As Boolean
            Dim FieldValue As String
            Dim StrArray As String()
            Dim Separator(0) As Char
            TmpValue.SectionName = SectionName
            TmpValue.EntryName = EntryName
            TmpValue.OtherValues = New StringCollection
            ' Read errors on the model are reported against the model's file name.
            FieldValue = ModelFileVar.Item(SectionName, EntryName)
            If ModelFileVar.ContainsErrorsOrWarnings Then
                AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileVar.FileName))
                Return False
            End If
            Separator(0) = ";"c
            ' For example "S;Default:ON;ON;OFF;" splits into "S", "Default:ON", "ON", "OFF" and
            ' "".
            StrArray = FieldValue.Split(Separator)
            'SE.NON.TROVO PIU' DI UN ; DOPO IL TIPO ALLORA PER IL FIELD UNA AMBIGUITA
            If StrArray.Length > 1 Then TmpValue.TypeValue = StrArray(0) Else Return False
            If StrArray.Length = 3 Then
                'AMBIGUOUS FIELD
                If StrArray(1).Length = 0 AndAlso StrArray(2).Length = 0 Then
                    TmpValue.AllPossibleValues = True
                    TmpValue.DefaultValue = String.Empty
                    Return True
                End If
            End If
            'VERIFICO; SUCCESSIVI.AL.TIPO
            If StrArray(1).Length = 0 Then
                ' An empty second field gives an empty default, so an empty file value matches it.
                TmpValue.DefaultValue = String.Empty
            Else
                ' The prefix test is case-sensitive. Any other non-empty text in this field
                ' rejects the model value.
                If StrArray(1).StartsWith(DEFAULT_POS) Then
                    TmpValue.DefaultValue = StrArray(1).Substring(DEFAULT_POS.Length)
                    If TmpValue.TypeValue = "PATH" Then TmpValue.DefaultValue = Utilities.CreatePathValue(TmpValue.DefaultValue, ModelUsesPathReplaceOnlyStartString)
                Else
                    Return False
                End If
            End If
            ' With only two fields, AllPossibleValues stays False and OtherValues stays empty, so
            ' "N;Default:5" accepts only "5".
            If StrArray.Length > 2 Then
                If String.Equals(StrArray(2), ALL_OTHER_VALUES) Then
                    'ALL OTHER
                    TmpValue.AllPossibleValues = True
                Else
                    TmpValue.AllPossibleValues = False
                    Dim i As Integer
                    '.ALTRO
                    For i = 2 To StrArray.Length - 2
                        TmpValue.OtherValues.Add(StrArray(i))
                    Next i
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Rebuilds entries from the model. Every declared entry gets a recovered value or its
        ''' default, and existing file entries are not removed here.
        ''' </summary>
        Protected Sub CreateNewFileFromModel()
            ' The model is loaded only when a model name is set and no usable model is already
            ' held.
            If ModelFileNameVar.Length > 0 And (ModelFileVar Is Nothing OrElse ModelFileVar.isUnsedFile) Then
                ModelFileVar = New TTConfigurationFile(ModelFileNameVar)
                If ModelFileVar.ContainsErrorsOrWarnings Then
                    ' A model that cannot be opened or read is reported as a warning and closed
                    ' before returning.
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.WARNING_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                    ModelFileVar.CloseFile()
                    Exit Sub
                End If
                ModelFileVar.ReadFromFile()
                If ModelFileVar.ContainsErrorsOrWarnings Then
                    AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.WARNING_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                    ModelFileVar.CloseFile()
                    Exit Sub
                End If
            End If
            ' A fresh list is used because every model entry must be written, whatever the file
            ' currently holds.
            SectionsAndEntriesLost = New ArrayList 'Tutti sono lost
            Dim SectionsModel As Collections.Specialized.StringCollection = ModelFileVar.GetSections
            Dim i As Integer
            For i = 0 To SectionsModel.Count - 1
                If Not String.Equals(SectionsModel.Item(i), CONFIGDAT) And Not String.Equals(SectionsModel.Item(i), CFGDOSFILE) And Not String.Equals(SectionsModel.Item(i), DOSFILESLIST) Then
                    Dim ModelValue As StringCollection = ModelFileVar.Item(SectionsModel.Item(i))
                    Dim j As Integer
                    Dim TmpValue As strModelDataValues
                    For j = 0 To ModelValue.Count - 1
                        TmpValue = New strModelDataValues
                        If CreateModelDataValues(SectionsModel.Item(i), ModelValue.Item(j), TmpValue) Then
                            SectionsAndEntriesLost.Add(TmpValue)
                        Else
                            ' A malformed model value stops the rebuild before any value is
                            ' written.
                            AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                            Exit Sub
                        End If
                    Next j
                End If
            Next i
            ' The values come from the data file, the text files or the model defaults, as decided
            ' in AddLostSectionsAndEntries.
            AddLostSectionsAndEntries()
        End Sub

        Protected Sub RemoveNotAllowedSectionsAndEntries()
            ' With nothing to remove, RemovedSectionsAndEntriesVar keeps whatever it held before.
            If SectionsAndEntriesNotAllowed.Count = 0 Then Exit Sub
            RemovedSectionsAndEntriesVar = New NameValueCollection
            Dim TmpNotAllowedSectionsAndEntries As String
            Dim TmpNotAllowedSection As String
            Dim NotAllowedEntries(0) As Char
            Dim StringsArray() As String
            Dim i As Integer
            Dim j As Integer
            For i = 0 To SectionsAndEntriesNotAllowed.Count - 1
                TmpNotAllowedSection = SectionsAndEntriesNotAllowed.GetKey(i)
                ' Item(i) returns every value stored under the key joined by commas, so key "Net"
                ' with entries "A" and "B" gives "A,B", which is split back here.
                TmpNotAllowedSectionsAndEntries = SectionsAndEntriesNotAllowed.Item(i)
                NotAllowedEntries(0) = ","c
                StringsArray = TmpNotAllowedSectionsAndEntries.Split(NotAllowedEntries)
                For j = 0 To StringsArray.Length - 1
                    ' Each item is recorded before the removal is tried, so a removal that fails
                    ' is still listed.
                    RemovedSectionsAndEntriesVar.Add(TmpNotAllowedSection, StringsArray(j))
                    If StringsArray(j).Length = 0 Then
                        ' The empty string stored by VerifyWithModelFile for an undeclared section
                        ' deletes the whole section.
                        RemoveSection(TmpNotAllowedSection)
                    Else
                        RemoveEntry(TmpNotAllowedSection, StringsArray(j))
                    End If
                Next j
            Next i
        End Sub

        ''' <summary>
        ''' Parses a line such as "Net-Port-12-([0,4,N][UGUALE][8080])[VALORE]". Split on '-' this
        ''' gives the section "Net", the entry "Port", the source "12", and a check part giving
        ''' StartIndex 0, NumChars 4, type N, CompareOperation UGUALE, CompareValue "8080" and
        ''' Operation VALORE.
        ''' </summary>
        Private Function CreateCheckValuesConfig(ByVal line As String, ByRef Value As strConfigDatValues) As Boolean
            ' The pattern must match the whole line, so any extra text rejects it.
            If Regex.Match(line, RegexCheckString).Length <> line.Length Then
                Return False
            Else
                Dim NotAllowedEntries(0) As Char
                NotAllowedEntries(0) = "-"c
                Dim IniValue As String
                Dim StringsArray() As String
                StringsArray = line.Split(NotAllowedEntries)
                ' Exactly four parts are required, so none of the values may contain a '-'.
                If StringsArray.Length <> 4 Then
                    Return False
                Else
                    Value.SectionName = StringsArray(0)
                    Value.EntryName = StringsArray(1)
                    ' A bracketed source names a text file. "[f.txt,NET,Port]" searches by section
                    ' and entry, while "[f.txt,3]" takes field 3 of the split file.
                    If StringsArray(2).StartsWith("[") Then
                        StringsArray(2) = StringsArray(2).Substring(1, StringsArray(2).Length - 2)
                        NotAllowedEntries(0) = ","c
                        Dim DosFields() As String
                        DosFields = StringsArray(2).Split(NotAllowedEntries)
                        If DosFields.Length > 1 Then Value.DosFileName = DosFields(0)
                        If DosFields.Length = 3 Then
                            Value.DosSectionName = DosFields(1)
                            Value.DosEntryName = DosFields(2)
                            Value.DosNumLine = -1
                        ElseIf DosFields.Length = 2 Then
                            Value.DosSectionName = String.Empty
                            Value.DosEntryName = String.Empty
                            Try
                                Value.DosNumLine = Convert.ToInt32(DosFields(1))
                            Catch ex As SystemException
                                Return False
                            End Try
                        End If
                    Else
                        Try
                            ' A plain number is the Index for the data file. DosFileName then
                            ' stays Nothing, which later selects the data-file path.
                            Value.Index = Convert.ToInt32(StringsArray(2))
                        Catch ex As SystemException
                            Return False
                        End Try
                    End If
                    ' Drops the opening '(' so the text before ')' is the bracketed check group.
                    StringsArray(3) = StringsArray(3).Substring(1)
                    Dim IndexPdx As Integer = StringsArray(3).IndexOf(")"c)
                    If IndexPdx = -1 Then Return False
                    IniValue = StringsArray(3).Substring(0, IndexPdx)
                    NotAllowedEntries(0) = "]"c
                    Dim TmpCheckArray() As String
                    TmpCheckArray = IniValue.Split(NotAllowedEntries)
                    ' The first bracket group holds StartIndex, NumChars and the type code,
                    ' separated by commas.
                    TmpCheckArray(0) = TmpCheckArray(0).Substring(1)
                    NotAllowedEntries(0) = ","c
                    Dim CheckFields() As String
                    CheckFields = TmpCheckArray(0).Split(NotAllowedEntries)
                    'StartIndex.NumChar.ValueType
                    If CheckFields.Length <> 3 Then
                        Return False
                    End If
                    Try
                        Value.StartIndex = Convert.ToInt32(CheckFields(0))
                        Value.NumChars = Convert.ToInt32(CheckFields(1))
                    Catch ex As SystemException
                        Return False
                    End Try
                    Value.TypeValue = CheckFields(2)
                    ' A comparison is present only when the split gives more than two pieces, for
                    ' example "[0,4,N" then "[UGUALE" then "[8080".
                    If TmpCheckArray.Length > 2 Then
                        'COMPARE STEP
                        Value.CompareOperation = CheckOperation(TmpCheckArray(1).Substring(1))
                        Value.CompareValue = TmpCheckArray(2).Substring(1)
                    Else
                        Value.CompareOperation = enOperationType.NONE
                        Value.CompareValue = String.Empty
                    End If
                    ' The text after ')' holds the operation bracket and an optional value
                    ' bracket, for example "[DIVENTA][ddMM20yy]".
                    IniValue = StringsArray(3).Substring(IndexPdx + 1, StringsArray(3).Length - IndexPdx - 1)
                    NotAllowedEntries(0) = "]"c
                    TmpCheckArray = IniValue.Split(NotAllowedEntries)
                    If TmpCheckArray.Length > 0 And TmpCheckArray(0).Length > 0 Then
                        Value.Operation = CheckOperation(TmpCheckArray(0).Substring(1))
                    Else
                        Value.Operation = enOperationType.NONE
                    End If
                    If TmpCheckArray.Length > 1 And TmpCheckArray(1).Length > 0 Then
                        ' The value is the fixed text written by UGUALE, or the target pattern
                        ' used by DIVENTA.
                        Value.Value = TmpCheckArray(1).Substring(1)
                    Else
                        Value.Value = String.Empty
                    End If
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' The match is exact and case-sensitive. Unknown text gives NONE, which as a comparison
        ''' always passes and as an operation makes CheckAndEvaluateDosValue return False.
        ''' </summary>
        Private Function CheckOperation(ByVal line As String) As enOperationType
            Select Case line
                Case "UGUALE"
                    Return enOperationType.UGUALE
                Case "DIVERSO"
                    Return enOperationType.DIVERSO
                Case "COMPRESO"
                    Return enOperationType.COMPRESO
                Case "CONTIENE"
                    Return enOperationType.CONTIENE
                Case "NON_CONTIENE"
                    Return enOperationType.NON_CONTIENE
                Case "VALORE"
                    Return enOperationType.VALORE
                Case "yy_MAGGIORE"
                    Return enOperationType.yy_MAGGIORE
                Case "yy_MINORE"
                    Return enOperationType.yy_MINORE
                Case "DIVENTA"
                    Return enOperationType.DIVENTA
                Case Else
                    Return enOperationType.NONE
            End Select
        End Function

        ''' <summary>
        ''' Writes a value for every item in SectionsAndEntriesLost. It tries a data-file check
        ''' first and a text-file check second, and uses the model default when neither gives an
        ''' accepted value.
        ''' </summary>
        Protected Sub AddLostSectionsAndEntries()
            ' With nothing lost, the file is unchanged and UpdatedSectionsAndEntriesVar keeps its
            ' earlier content.
            If SectionsAndEntriesLost.Count = 0 Then Exit Sub
            Dim ConfigDatValuesArray As New ArrayList
            Dim ConfigDosValuesArray As New ArrayList
            Dim IniValDosSeparator(0) As Char
            IniValDosSeparator(0) = "-"c
            Dim UpdateSectionAndEntry As Boolean = False
            Dim UseConfigDatFile As Boolean = False
            Dim UseConfigDosFile As Boolean = False
            ' Each source is used only when the model has its reserved section and the matching
            ' file name or names were given to the constructor.
            If ModelFileVar.ContainsKey(CONFIGDAT) Then UseConfigDatFile = True
            If ModelFileVar.ContainsKey(CFGDOSFILE) Then UseConfigDosFile = True
            If ConfigDatFileNameVar Is Nothing OrElse ConfigDatFileNameVar.Length = 0 Then
                UseConfigDatFile = False
            End If
            If ConfigurationDosFileNameVar Is Nothing OrElse ConfigurationDosFileNameVar.Count = 0 Then
                UseConfigDosFile = False
            End If
            If UseConfigDatFile AndAlso ConfigDatFileNameVar.Length > 0 AndAlso ConfigDatObject Is Nothing Then
                ConfigDatObject = New DaldaRex(ConfigDatFileNameVar)
                ' A DaldaRex that reports an error turns off the data-file source for this call.
                If ConfigDatObject.ErrorCode <> DaldaRex.enErrorCode.OK Then UseConfigDatFile = False
            End If
            If UseConfigDatFile Then
                'Leggo i valori dal Config_Dat
                Dim SectionsModel As StringCollection = ModelFileVar(CONFIGDAT)
                Dim i As Integer
                Dim TmpModelValue As String
                For i = 0 To SectionsModel.Count - 1
                    TmpModelValue = ModelFileVar(CONFIGDAT, SectionsModel.Item(i))
                    If Not ModelFileVar.ContainsErrorsOrWarnings Then
                        Dim TmpValue As New strConfigDatValues
                        ' Check lines that fail to parse are silently dropped.
                        If CreateCheckValuesConfig(TmpModelValue, TmpValue) Then
                            ConfigDatValuesArray.Add(TmpValue)
                        End If
                    Else
                        UseConfigDatFile = True
                        Exit For
                    End If
                Next i
            End If
            If UseConfigDosFile AndAlso ConfigurationDosFileNameVar Is Nothing AndAlso (ConfigurationDosFileNameVar IsNot Nothing AndAlso ConfigurationDosFileNameVar.Count = 0) Then
                UseConfigDosFile = False
            End If
            If UseConfigDosFile Then
                'Leggo i valori dal Config_Dos 
                Dim SectionsModel As StringCollection = ModelFileVar(CFGDOSFILE)
                Dim i As Integer
                Dim TmpModelValue As String
                'Prendo tutte le sezioni e le inserisco nel Dos
                For i = 0 To SectionsModel.Count - 1
                    TmpModelValue = ModelFileVar(CFGDOSFILE, SectionsModel.Item(i))
                    If Not ModelFileVar.ContainsErrorsOrWarnings Then
                        Dim TmpValue As New strConfigDatValues
                        If CreateCheckValuesConfig(TmpModelValue, TmpValue) Then
                            ConfigDosValuesArray.Add(TmpValue)
                        End If
                    End If
                Next i

                'Apro tutte le linee per trovare un settore o il valore
                SectionsModel = ModelFileVar.Item(DOSFILESLIST)
                If Not ModelFileVar.ContainsErrorsOrWarnings Then
                    DosLines = New NameValueCollection
                    For i = 0 To SectionsModel.Count - 1
                        Dim StringArray() As String
                        Dim FileName As String = ModelFileVar.Item(DOSFILESLIST, SectionsModel.Item(i))
                        IniValDosSeparator(0) = ";"c
                        StringArray = FileName.Split(IniValDosSeparator)
                        FileName = StringArray(0)
                        Dim TotalLines As Integer = -1
                        If StringArray.Length > 1 Then
                            Try
                                If StringArray(1).Length > 0 Then
                                    TotalLines = Convert.ToInt32(StringArray(1))
                                End If
                            Catch ex As SystemException
                                TotalLines = -2
                            End Try
                        End If
                        If ModelFileVar.ContainsErrorsOrWarnings Then
                            UseConfigDosFile = False
                            Exit For
                        End If
                        If TotalLines <> -2 Then
                            Dim j As Integer
                            For j = 0 To ConfigurationDosFileNameVar.Count - 1
                                ' Only the file name is compared, ignoring case. The first
                                ' matching path is read and the search stops there.
                                If String.Equals(IO.Path.GetFileName(ConfigurationDosFileNameVar.Item(j)).ToUpper, FileName.ToUpper) Then
                                    ' When the listed file does not exist on disk, no text is
                                    ' loaded for this DOSFILESLIST entry.
                                    If Not System.IO.File.Exists(ConfigurationDosFileNameVar.Item(j)) Then
                                        Exit For
                                    End If
                                    Dim FileReader As System.IO.StreamReader = Nothing
                                    Try
                                        Dim TmpValue As String
                                        FileReader = New MyStreamReader(ConfigurationDosFileNameVar.Item(j))
                                        TmpValue = FileReader.ReadToEnd
                                        ' With no expected count, the whole text is stored under
                                        ' the upper-cased full path.
                                        If TotalLines = -1 Then
                                            DosLines.Add(ConfigurationDosFileNameVar.Item(j).ToUpper, TmpValue)
                                        Else
                                            Dim FileArray() As String
                                            Dim StringSplit(0) As String
                                            StringSplit(0) = DosSeparatorVar
                                            FileArray = TmpValue.Split(StringSplit, StringSplitOptions.None)
                                            ' The text is stored only when splitting by
                                            ' DosSeparatorVar gives exactly the expected count.
                                            ' "a", "b" and "c" joined by CRLF give 3 pieces, and a
                                            ' trailing CRLF adds a fourth, empty piece.
                                            If FileArray.Length = TotalLines Then
                                                If FileArray(FileArray.Length - 1).EndsWith(vbCrLf) Then
                                                    FileArray(FileArray.Length - 1) = FileArray(FileArray.Length - 1).Replace(vbCrLf, String.Empty)
                                                End If
                                                DosLines.Add(ConfigurationDosFileNameVar.Item(j).ToUpper, TmpValue)
                                            End If
                                        End If
                                        Exit For
                                    Catch ex As System.IO.IOException
                                        ' A read failure skips this file. Any check that needs it
                                        ' later returns False and falls back.
                                        Exit For 'NON PUO LEGGERE
                                    Finally
                                        If FileReader IsNot Nothing Then
                                            FileReader.Close()
                                        End If
                                    End Try
                                End If
                            Next j
                        End If
                    Next i
                Else
                    UseConfigDosFile = False
                End If
            End If

            'Scrivo i valori nel file
            UpdatedSectionsAndEntriesVar = New NameValueCollection
            Dim k As Integer
            For k = 0 To SectionsAndEntriesLost.Count - 1
                UpdateSectionAndEntry = False
                Dim Value As strModelDataValues = CType(SectionsAndEntriesLost.Item(k), strModelDataValues)
                UpdatedSectionsAndEntriesVar.Add(Value.SectionName, Value.EntryName)
                If UseConfigDatFile Then
                    Dim i As Integer = 0
                    ' Looks for data-file checks with the same section and entry names, compared
                    ' case-sensitively.
                    While i < ConfigDatValuesArray.Count And ConfigDatValuesArray.Count > 0
                        Dim ConfigDatValue As strConfigDatValues = CType(ConfigDatValuesArray.Item(i), strConfigDatValues)
                        If String.Equals(Value.SectionName, ConfigDatValue.SectionName) And String.Equals(Value.EntryName, ConfigDatValue.EntryName) Then
                            Dim strUpdateValue As String = Nothing
                            UpdateSectionAndEntry = CheckAndEvaluateDosValue(ConfigDatValue, strUpdateValue)
                            ' A matched check is removed after one evaluation, so it cannot serve
                            ' a second lost entry.
                            ConfigDatValuesArray.RemoveAt(i)
                            If UpdateSectionAndEntry Then
                                ' The recovered value is accepted when any value is allowed, when
                                ' it equals the default ignoring case, or when no alternatives are
                                ' listed. Otherwise it must equal an alternative, and a rejected
                                ' value lets the next matching check be tried.
                                If Value.AllPossibleValues Or String.Equals(strUpdateValue.ToUpper, Value.DefaultValue.ToUpper) Or Value.OtherValues.Count = 0 Then
                                    Item(ConfigDatValue.SectionName, ConfigDatValue.EntryName) = strUpdateValue
                                    Exit While
                                Else
                                    Dim j As Integer
                                    For j = 0 To Value.OtherValues.Count - 1
                                        If String.Equals(strUpdateValue.ToUpper, Value.OtherValues.Item(j).ToUpper) Then
                                            Item(ConfigDatValue.SectionName, ConfigDatValue.EntryName) = strUpdateValue
                                            ' Leaves both loops once the value is written.
                                            ' UpdateSectionAndEntry stays True, so the text-file
                                            ' and default steps are skipped.
                                            GoTo Bye1
                                        End If
                                    Next j
                                    UpdateSectionAndEntry = False
                                End If
                            End If
                        Else
                            i += 1
                        End If
                    End While
                End If
Bye1:
                ' Text-file checks are consulted only when the data file gave no accepted value.
                If UpdateSectionAndEntry = False And UseConfigDosFile Then
                    Dim i As Integer = 0
                    While i < ConfigDosValuesArray.Count And ConfigDosValuesArray.Count > 0
                        Dim ConfigDosValue As strConfigDatValues = CType(ConfigDosValuesArray.Item(i), strConfigDatValues)
                        If String.Equals(Value.SectionName, ConfigDosValue.SectionName) And String.Equals(Value.EntryName, ConfigDosValue.EntryName) Then
                            Dim strUpdateValue As String = Nothing
                            UpdateSectionAndEntry = CheckAndEvaluateDosValue(ConfigDosValue, strUpdateValue)
                            ConfigDosValuesArray.RemoveAt(i)
                            If UpdateSectionAndEntry Then
                                ' Here the value must equal the default exactly, including case,
                                ' while alternatives are still compared ignoring case.
                                If Value.AllPossibleValues Or String.Equals(strUpdateValue, Value.DefaultValue) Or Value.OtherValues.Count = 0 Then
                                    Item(ConfigDosValue.SectionName, ConfigDosValue.EntryName) = strUpdateValue
                                    Exit While
                                Else
                                    Dim j As Integer
                                    For j = 0 To Value.OtherValues.Count - 1
                                        If String.Equals(strUpdateValue.ToUpper, Value.OtherValues.Item(j).ToUpper) Then
                                            Item(ConfigDosValue.SectionName, ConfigDosValue.EntryName) = strUpdateValue
                                            GoTo Bye2
                                        End If
                                    Next j
                                    UpdateSectionAndEntry = False
                                    i += 1
                                End If
                            End If
                        Else
                            i += 1
                        End If
                    End While
                End If
Bye2:
                If UpdateSectionAndEntry = False Then
                    ' When neither source gave an accepted value, the model default is written,
                    ' which may be an empty string.
                    Item(Value.SectionName, Value.EntryName) = Value.DefaultValue
                End If
            Next k
        End Sub

        ''' <summary>
        ''' Extracts a raw value, cuts it by StartIndex and NumChars, tests it against the type and
        ''' comparison, and on success sets NewValue and returns True. On False, NewValue is left as
        ''' the caller passed it.
        ''' </summary>
        Private Function CheckAndEvaluateDosValue(ByVal TmpValue As strConfigDatValues, ByRef NewValue As String) As Boolean
            Dim FileValue As String = String.Empty
            If TmpValue.DosFileName IsNot Nothing AndAlso TmpValue.DosFileName.Length > 0 Then
                ' No text file was loaded, so a text-file check cannot be answered.
                If DosLines Is Nothing Then
                    Return False
                End If
                Dim i As Integer
                For i = 0 To DosLines.Count - 1
                    If String.Equals(IO.Path.GetFileName(DosLines.GetKey(i)).ToUpper, TmpValue.DosFileName.ToUpper) Then
                        Exit For
                    End If
                Next i
                ' i equals Count only when no loaded file has the requested name.
                If i = DosLines.Count Then Return False
                Dim DosString As String = DosLines.Item(i)
                Dim StartIndex As Integer
                Dim EndIndex As Integer
                ' Name lookup is a plain text search, not INI parsing. In "[NET]" CRLF "Port=8080"
                ' CRLF, the section "[NET]" and the entry "Port" give the text after the next '='
                ' up to the CRLF, which is "8080".
                If TmpValue.DosNumLine = -1 Then
                    StartIndex = 0
                    If TmpValue.DosSectionName.Length <> 0 Then
                        StartIndex = DosString.IndexOf(TmpValue.DosSectionName)
                        If StartIndex = -1 Then
                            Return False
                        End If
                    End If
                    ' The entry is searched from the section's position onward, so the first
                    ' occurrence after it is used, even one inside a later section.
                    StartIndex = DosString.IndexOf(TmpValue.DosEntryName, StartIndex)
                    If StartIndex = -1 Then
                        Return False
                    End If
                    StartIndex = DosString.IndexOf("="c, StartIndex)
                    If StartIndex = -1 Then
                        Return False
                    End If
                    EndIndex = DosString.IndexOf(vbCrLf, StartIndex)
                    If EndIndex = -1 Then
                        EndIndex = DosString.Length
                    End If
                    FileValue = DosString.Substring(StartIndex + 1, EndIndex - StartIndex - 1)
                Else
                    Dim DosFields() As String
                    Dim DosSeparatorField(0) As String
                    DosSeparatorField(0) = DosSeparatorVar
                    ' Empty pieces are dropped, so blank fields do not count. "A" CRLF CRLF "B"
                    ' gives "A" and "B", and DosNumLine 1 returns "B".
                    DosFields = DosString.Split(DosSeparatorField, StringSplitOptions.RemoveEmptyEntries)
                    If DosFields.Length > TmpValue.DosNumLine Then
                        If TmpValue.DosNumLine = DosFields.Length - 1 AndAlso DosFields(DosFields.Length - 1).EndsWith(vbCrLf) Then
                            FileValue = DosFields(TmpValue.DosNumLine).Replace(vbCrLf, String.Empty)
                        Else
                            FileValue = DosFields(TmpValue.DosNumLine)
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                ' The data-file path reads the value at Index.
                FileValue = ConfigDatObject.Datif(TmpValue.Index)
            End If
            ' With "ABCDEFG" and StartIndex 2, NumChars 3 gives "CDE" and NumChars 250 gives
            ' "CDEFG". NumChars 10 leaves the value whole because the range does not fit.
            If TmpValue.NumChars = 250 And FileValue.Length > TmpValue.StartIndex Then
                FileValue = FileValue.Substring(TmpValue.StartIndex)
            ElseIf FileValue.Length > TmpValue.StartIndex And FileValue.Length >= (TmpValue.StartIndex + TmpValue.NumChars) Then
                FileValue = FileValue.Substring(TmpValue.StartIndex, TmpValue.NumChars)
            End If
            Dim ConditionOk As Boolean = False
            Select Case TmpValue.TypeValue
                ' String comparisons are case-sensitive. NONE passes any value.
                Case "S"
                    Select Case TmpValue.CompareOperation
                        Case enOperationType.UGUALE
                            If String.Equals(FileValue, TmpValue.CompareValue) Then
                                ConditionOk = True
                            End If
                        Case enOperationType.DIVERSO
                            If Not String.Equals(FileValue, TmpValue.CompareValue) Then
                                ConditionOk = True
                            End If
                        Case enOperationType.CONTIENE
                            If FileValue.IndexOf(TmpValue.CompareValue) > -1 Then
                                ConditionOk = True
                            End If
                        Case enOperationType.NON_CONTIENE
                            If FileValue.IndexOf(TmpValue.CompareValue) = -1 Then
                                ConditionOk = True
                            End If
                        Case enOperationType.NONE
                            ConditionOk = True
                    End Select
                    If ConditionOk Then
                        ' Only VALORE and UGUALE produce a result. Any other operation falls
                        ' through to False.
                        Select Case TmpValue.Operation
                            Case enOperationType.VALORE
                                NewValue = FileValue
                                Return True
                            Case enOperationType.UGUALE
                                NewValue = TmpValue.Value
                                Return True
                        End Select
                    End If
                Case "N"
                    Dim ValueNumber As Integer
                    Try
                        ' The value must parse as an Int32 even when there is no comparison, so
                        ' "0042" passes and "4.2" fails.
                        ValueNumber = Convert.ToInt32(FileValue)
                    Catch ex As SystemException
                        Return False
                    End Try
                    Select Case TmpValue.CompareOperation
                        Case enOperationType.NONE
                            ConditionOk = True
                        Case enOperationType.UGUALE
                            ' UGUALE and DIVERSO compare the text, not the number, so "0042" is
                            ' not equal to "42".
                            If String.Equals(FileValue, TmpValue.CompareValue) Then
                                ConditionOk = True
                            End If
                        Case enOperationType.DIVERSO
                            If Not String.Equals(FileValue, TmpValue.CompareValue) Then
                                ConditionOk = True
                            End If
                        Case enOperationType.COMPRESO
                            ' "10<>20" is an inclusive range, so 10 and 20 both pass. A bound that
                            ' is not a number leaves the condition false.
                            Dim RangeValue As String() = TmpValue.CompareValue.Split(New String() {"<>"}, StringSplitOptions.None)
                            If RangeValue.Length = 2 Then
                                Dim RangeNumber As Integer
                                Try
                                    RangeNumber = Convert.ToInt32(RangeValue(0))
                                    If ValueNumber >= RangeNumber And ValueNumber <= Convert.ToInt32(RangeValue(1)) Then
                                        ConditionOk = True
                                    End If
                                Catch ex As SystemException
                                    ConditionOk = False
                                End Try
                            End If
                    End Select
                    If ConditionOk Then
                        Select Case TmpValue.Operation
                            Case enOperationType.VALORE
                                ' Numeric results are trimmed, unlike string results.
                                NewValue = FileValue.Trim
                                Return True
                            Case enOperationType.UGUALE
                                NewValue = TmpValue.Value.Trim
                                Return True
                        End Select
                    End If
                Case "ddMMyy", "dd/MM/yy"
                    Dim DateRegex As String
                    If String.Equals(TmpValue.TypeValue, "ddMMyy") Then
                        DateRegex = RegexDateValueString_1
                    Else
                        DateRegex = RegexDateValueString_3
                    End If
                    ' The match length must equal the format length, 6 for ddMMyy and 8 for
                    ' dd/MM/yy.
                    If Regex.Match(FileValue, DateRegex).Length = TmpValue.TypeValue.Length Then
                        Select Case TmpValue.CompareOperation
                            Case enOperationType.NONE
                                ConditionOk = True
                            Case enOperationType.yy_MAGGIORE
                                Dim ValueNumber As Integer
                                Try
                                    ' The last two characters are the year. "311299" with
                                    ' CompareValue "50" passes yy_MAGGIORE because 99 > 50. A
                                    ' parse failure counts as passing.
                                    ValueNumber = Convert.ToInt32(FileValue.Substring(FileValue.Length - 2, 2))
                                    If ValueNumber > Convert.ToInt32(TmpValue.CompareValue) Then
                                        ConditionOk = True
                                    End If
                                Catch ex As FormatException
                                    ConditionOk = True
                                Catch ex As OverflowException
                                    ConditionOk = True
                                End Try
                            Case enOperationType.yy_MINORE
                                Dim ValueNumber As Integer
                                Try
                                    ValueNumber = Convert.ToInt32(FileValue.Substring(FileValue.Length - 2, 2))
                                    If ValueNumber < Convert.ToInt32(TmpValue.CompareValue) Then
                                        ConditionOk = True
                                    End If
                                Catch ex As FormatException
                                    ConditionOk = True
                                Catch ex As OverflowException
                                    ConditionOk = True
                                End Try
                        End Select
                    End If
                    If ConditionOk Then
                        Select Case TmpValue.Operation
                            Case enOperationType.VALORE
                                NewValue = FileValue
                                Return True
                            ' Walks the format and the target pattern together. It inserts the
                            ' target's extra characters and drops format separators the target
                            ' lacks. With ddMMyy, target "ddMM20yy" and "311299", the four day and
                            ' month characters match, then '2' and '0' are inserted before the
                            ' year, giving "31122099".
                            Case enOperationType.DIVENTA
                                'Sostituisco ogni gg,mm,yy il valore che mi serve
                                Dim FileIndex As Integer = 0
                                Dim NewValueIndex As Integer = 0
                                Dim i As Integer = 0
                                Do
                                    If TmpValue.TypeValue.Chars(FileIndex) = TmpValue.Value.Chars(NewValueIndex) Then
                                        FileIndex += 1
                                        NewValueIndex += 1
                                        i += 1
                                    Else
                                        If TmpValue.TypeValue.Chars(FileIndex) <> "d" And TmpValue.TypeValue.Chars(FileIndex) <> "M" And _
                                        TmpValue.TypeValue.Chars(FileIndex) <> "y" And Not Char.IsDigit(TmpValue.TypeValue.Chars(FileIndex)) Then
                                            ' A separator in the format that the target lacks is
                                            ' removed from the value, and only the format position
                                            ' moves on.
                                            FileValue = FileValue.Remove(i, 1)
                                            FileIndex += 1
                                        Else
                                            ' A target character with no match in the format is
                                            ' inserted into the value, for example the century
                                            ' digits.
                                            FileValue = FileValue.Insert(i, TmpValue.Value.Chars(NewValueIndex))
                                            i += 1
                                            NewValueIndex += 1
                                        End If
                                    End If

                                Loop While FileIndex < TmpValue.TypeValue.Length And NewValueIndex < TmpValue.Value.Length
                                NewValue = FileValue
                                Return True
                        End Select
                    End If
                Case "ddMMyyyy", "dd/MM/yyyy"
                    Dim DateRegex As String
                    If String.Equals(TmpValue.TypeValue, "ddMMyyyy") Then
                        DateRegex = RegexDateValueString
                    Else
                        DateRegex = RegexDateValueString_2
                    End If
                    ' Four-digit-year dates accept only NONE as a comparison. Any other comparison
                    ' leaves the condition false.
                    If Regex.Match(FileValue, DateRegex).Length = TmpValue.TypeValue.Length Then
                        Select Case TmpValue.CompareOperation
                            Case enOperationType.NONE
                                ConditionOk = True
                        End Select
                    End If
                    If ConditionOk Then
                        Select Case TmpValue.Operation
                            Case enOperationType.VALORE
                                NewValue = FileValue
                                Return True
                            Case enOperationType.DIVENTA
                                'Sostituisco ogni gg,mm,yy il valore che mi serve
                                Dim FileIndex As Integer = 0
                                Dim NewValueIndex As Integer = 0
                                Dim i As Integer = 0
                                ' Uses the same walk as the two-digit case. "dd/MM/yy" with target
                                ' "dd/MM/20yy" turns "31/12/99" into "31/12/2099".
                                Do
                                    If TmpValue.TypeValue.Chars(FileIndex) = TmpValue.Value.Chars(NewValueIndex) Then
                                        FileIndex += 1
                                        NewValueIndex += 1
                                        i += 1
                                    ElseIf TmpValue.TypeValue.Chars(FileIndex) <> "d" And TmpValue.TypeValue.Chars(FileIndex) <> "M" And _
                                    TmpValue.TypeValue.Chars(FileIndex) <> "y" And Not Char.IsDigit(TmpValue.TypeValue.Chars(FileIndex)) Then
                                        FileValue = FileValue.Remove(i, 1)
                                        FileIndex += 1
                                    Else
                                        FileValue = FileValue.Insert(i, TmpValue.Value.Chars(NewValueIndex))
                                        i += 1
                                        NewValueIndex += 1
                                    End If
                                Loop While FileIndex < TmpValue.TypeValue.Length And NewValueIndex < TmpValue.Value.Length
                                NewValue = FileValue
                                Return True
                        End Select
                    End If
                Case "HHmm"
                    ' Time values take no comparison or operation. A valid four-digit time is
                    ' copied as it is.
                    If Regex.Match(FileValue, RegexHourValueString).Length = 4 Then
                        NewValue = FileValue
                        Return True
                    End If
            End Select
            ' Reached for unknown types, failed comparisons and operations that produce nothing.
            ' The caller then tries another check or the default.
            Return False
        End Function

        ''' <summary>
        ''' Acts on the status set by CompareFileWithModel. OK, NONE and FILE_MUST_BE_RELOADED
        ''' change nothing.
        ''' </summary>
        Protected Overridable Sub SelectRightOperations()
            Select Case FileStatusVar
                Case enFileStatus.RELOAD_FILE
                    ' Read errors on the file caused RELOAD_FILE, so they are cleared and only the
                    ' rebuild's own errors decide the outcome.
                    ErrorsList.Clear()
                    CreateNewFileFromModel()
                    If ContainsErrorsOrWarnings Then
                        FileStatusVar = enFileStatus.NO_RELOAD_FILE
                        Exit Sub
                    End If
                    ' The file is written only when the rebuild added no error or warning.
                    WriteToFile()
                Case enFileStatus.SECTIONS_OR_ENTRIES_UPDATED
                    ' Lost entries are filled before undeclared ones are removed. On an error the
                    ' in-memory changes remain but are not written.
                    AddLostSectionsAndEntries()
                    If ContainsErrorsOrWarnings Then
                        FileStatusVar = enFileStatus.SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED
                        Exit Sub
                    End If
                    RemoveNotAllowedSectionsAndEntries()
                    If ContainsErrorsOrWarnings Then
                        FileStatusVar = enFileStatus.SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED
                        Exit Sub
                    End If
                    WriteToFile()
                Case enFileStatus.FILE_MUST_BE_RELOADED
            End Select
        End Sub

        Protected Overridable Sub OtherChecks()
            ' The status must be set before SelectRightOperations reads it. The model is closed
            ' only after both steps are done.
            CompareFileWithModel()
            SelectRightOperations()
            If ModelFileVar IsNot Nothing Then
                ModelFileVar.CloseFile()
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Confronta il file con il modello
        ''' </summary>
        Protected Sub CompareFileWithModel()
            ' A file that read cleanly is compared with the model. A file with read errors can
            ' only be flagged for reload.
            If Not ContainsErrorsOrWarnings Then
                'SE ESISTE IL MODELLO CONFRONTO IL FILE PER VEDERE SE CI SONO DIFFERENZE
                If ModelFileNameVar.Length > 0 Then
                    ' A new model instance is created on each call, and VerifyWithModelFile then
                    ' reuses it.
                    ModelFileVar = New TTConfigurationFile(ModelFileNameVar)
                    If ModelFileVar.ContainsErrorsOrWarnings Then
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.WARNING_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                        ModelFileVar.CloseFile()
                        Exit Sub
                    End If
                    ModelFileVar.ReadFromFile()
                    If ModelFileVar.ContainsErrorsOrWarnings Then
                        AddErrorToList(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, TTErrorClass.enErrorType.WARNING_TYPE, System.IO.Path.GetFullPath(ModelFileNameVar))
                        ModelFileVar.CloseFile()
                        Exit Sub
                    End If
                    ' Errors or warnings recorded here leave FileStatusVar unchanged.
                    VerifyWithModelFile()
                    If ContainsErrorsOrWarnings Then
                        ModelFileVar.CloseFile()
                        Exit Sub
                    End If
                    ' Any lost or undeclared item gives SECTIONS_OR_ENTRIES_UPDATED when repair is
                    ' allowed, or FILE_MUST_BE_RELOADED when it is not.
                    If SectionsAndEntriesLost.Count > 0 Or SectionsAndEntriesNotAllowed.Count > 0 Then
                        If FileMustBeReloadFromModel Then
                            FileStatusVar = enFileStatus.SECTIONS_OR_ENTRIES_UPDATED
                        Else
                            FileStatusVar = enFileStatus.FILE_MUST_BE_RELOADED
                        End If
                    Else
                        FileStatusVar = enFileStatus.OK
                    End If
                Else
                    FileStatusVar = enFileStatus.OK
                End If
            Else
                ' A file with read errors and no model name keeps its current status.
                If ModelFileNameVar.Length > 0 Then
                    If FileMustBeReloadFromModel Then
                        FileStatusVar = enFileStatus.RELOAD_FILE
                    Else
                        FileStatusVar = enFileStatus.FILE_MUST_BE_RELOADED
                    End If
                End If
            End If
        End Sub

        Protected Sub SetStateFile(ByVal NewStateFile As enFileStatus)
            ' Lets subclasses set the status directly, which changes what SelectRightOperations
            ' does next.
            FileStatusVar = NewStateFile
        End Sub


#End Region

    End Class


End Namespace
