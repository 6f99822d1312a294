Imports System.IO

Namespace CyreZo
    ''' <summary>
    ''' Classe genere dei file acc e pre.
    ''' Contiene tuta la logica comune ai file acc e pre
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> _
    Public Class TTCommonAccPre

#Region " Static Fields "

        ''' <summary>
        ''' Indica la path dove si trovano i file control.def delle certificazioni successive al 2002
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property CheckFileDirAc2 As String

        ''' <summary>
        ''' Indica la path dove si trovano i file control.def delle certificazioni precedenti al 2002
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property CheckFileDirAcc As String

        ''' <summary>
        ''' Initializes the name of the MCTC ini file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property MctcIniFileName As String = "c:\mctc\mctc.ini"

        ''' <summary>
        ''' Gets or sets the file compare acc ac2 path.
        ''' </summary>
        ''' <value>The file compare acc ac2 path.</value>
        ''' <remarks></remarks>
        Public Shared Property FileCompareAccAc2Path As String
            Get
                Return FileCompareAccAc2PathVar
            End Get
            Set(value As String)
                ' Nothing is ignored and the current comparison file stays open.
                If value Is Nothing Then
                    Return
                End If
                ' A single shared comparison file serves every instance, so the previous one is
                ' closed before being replaced.
                If FileCompareAccAc2 IsNot Nothing Then
                    FileCompareAccAc2.CloseFile()
                End If
                FileCompareAccAc2 = New TTConfigurationFile(value)

                FileCompareAccAc2.ReadFromFileWithoutCheck()
                ' The path is stored only after the read returns. The getter reports this stored
                ' value, and it decides whether ReadFromFile opens the default file.
                FileCompareAccAc2PathVar = value
            End Set
        End Property


        ''' <summary>
        ''' The file compare acc ac2 path var
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared FileCompareAccAc2PathVar As String

        ''' <summary>
        ''' The file compare acc ac2
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared FileCompareAccAc2 As TTConfigurationFile

        ''' <summary>
        ''' File Extension
        ''' </summary>
        ''' <remarks></remarks>
        Const ACC As String = ".acc"

        ''' <summary>
        ''' File Extension
        ''' </summary>
        ''' <remarks></remarks>
        Const AC2 As String = ".ac2"

        ''' <summary>
        ''' File Extension
        ''' </summary>
        ''' <remarks></remarks>
        Const PRE As String = ".pre"

        ''' <summary>
        ''' File Extension
        ''' </summary>
        ''' <remarks></remarks>
        Const PR2 As String = ".pr2"

#End Region

        ''' <summary>
        ''' The file name var
        ''' </summary>
        ''' <remarks></remarks>
        Private FileNameVar As String

        ''' <summary>
        ''' The acc1 file
        ''' </summary>
        ''' <remarks></remarks>
        Private TTAcc1 As TTAc1File

        ''' <summary>
        ''' The acc2 file
        ''' </summary>
        ''' <remarks></remarks>
        Private TTAcc2 As TTAc2File

        ''' <summary>
        ''' The pre1 file
        ''' </summary>
        ''' <remarks></remarks>
        Private TTPre1 As TTPr1File

        ''' <summary>
        ''' The pre2 file
        ''' </summary>
        ''' <remarks></remarks>
        Private TTPre2 As TTPr2File

        ''' <summary>
        ''' PRIDALIN acc alias
        ''' </summary>
        ''' <remarks></remarks>
        Private TTAccAlias As TTAc1File

        ''' <summary>
        ''' PRIDALIN pre alias
        ''' </summary>
        ''' <remarks></remarks>
        Private TTPreAlias As TTPr1File

        ''' <summary>
        ''' The Errors Object Var
        ''' </summary>
        ''' <remarks></remarks>
        Private ErrorObjectVar As TTListErrors

        ''' <summary>
        ''' The Test Result
        ''' </summary>
        ''' <remarks></remarks>
        Private TestResultVar As TTResultFile.enResultValues

        ''' <summary>
        ''' Indicates if the MCTC1 alias file exists
        ''' </summary>
        ''' <remarks></remarks>
        Public Mctc1AliasExists As Boolean = False

        ''' <summary>
        ''' Indicates if file alias contains errors or warnings
        ''' </summary>
        ''' <remarks></remarks>
        Private AliasContainsErrorOrWarningsVar As Boolean

        ''' <summary>
        ''' Contains the filename of the MCTC1 alias file
        ''' </summary>
        ''' <remarks></remarks>
        Private AliasFileNameVar As String

        ''' <summary>
        ''' Definisce se il file è un PRE o ACC.
        ''' </summary>
        ''' <remarks></remarks>
        Private MCTCTypeVar As enMCTCType

#Region " Properties "

        ''' <summary>
        ''' Enumeratore che determina il tipo di elemento
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum enMCTCType
            ''' <summary>
            ''' NONE is the type when the extension is none of .acc, .ac2, .pre, .pr2.
            ''' </summary>
            NONE
            ACC_MCTC_1
            ACC_MCTC_2
            PRE_MCTC_1
            PRE_MCTC_2
        End Enum

        ''' <summary>
        ''' Indicates if file alias contains errors or warnings
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property AliasContainsErrorOrWarnings As Boolean
            Get
                Return AliasContainsErrorOrWarningsVar
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="System.String"/> with the specified sec.
        ''' </summary>
        ''' <value>The sec.</value>
        ''' <remarks></remarks>
        Default Public Property Entry(sec As String, ent As String) As String
            Get
                ' For NONE the getter returns an empty string and the setter discards the value.
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        Return TTPre1(sec, ent)
                    Case enMCTCType.PRE_MCTC_2
                        Return TTPre2(sec, ent)
                    Case enMCTCType.ACC_MCTC_1
                        Return TTAcc1(sec, ent)
                    Case enMCTCType.ACC_MCTC_2
                        Return TTAcc2(sec, ent)
                End Select

                Return String.Empty
            End Get
            Set(value As String)
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        TTPre1(sec, ent) = value
                    Case enMCTCType.PRE_MCTC_2
                        TTPre2(sec, ent) = value
                    Case enMCTCType.ACC_MCTC_1
                        TTAcc1(sec, ent) = value
                    Case enMCTCType.ACC_MCTC_2
                        TTAcc2(sec, ent) = value
                End Select
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the <see cref="System.String"/> with the specified sec.
        ''' </summary>
        ''' <value>The sec.</value>
        ''' <remarks></remarks>
        Default Public Property Entry(sec As Integer, ent As Integer) As String
            Get
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        ' The numbers use the general format, e.g. 3 becomes "3", so this reaches
                        ' the same entry as Entry("3", "3").
                        Return TTPre1(sec.ToString(""), ent.ToString(""))
                    Case enMCTCType.PRE_MCTC_2
                        Return TTPre2(sec.ToString(""), ent.ToString(""))
                    Case enMCTCType.ACC_MCTC_1
                        Return TTAcc1(sec.ToString(""), ent.ToString(""))
                    Case enMCTCType.ACC_MCTC_2
                        Return TTAcc2(sec.ToString(""), ent.ToString(""))
                End Select

                Return String.Empty
            End Get
            Set(value As String)
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        TTPre1(sec.ToString(""), ent.ToString("")) = value
                    Case enMCTCType.PRE_MCTC_2
                        TTPre2(sec.ToString(""), ent.ToString("")) = value
                    Case enMCTCType.ACC_MCTC_1
                        TTAcc1(sec.ToString(""), ent.ToString("")) = value
                    Case enMCTCType.ACC_MCTC_2
                        TTAcc2(sec.ToString(""), ent.ToString("")) = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Ritorna se il file consente l'inversione della benzina o no.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CanInvertFuels As Boolean
            Get
                ' For NONE no case matches and the default False is returned.
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        Return TTPre1.CanInvertFuels
                    Case enMCTCType.PRE_MCTC_2
                        Return TTPre2.CanInvertFuels
                    Case enMCTCType.ACC_MCTC_1
                        Return TTAcc1.CanInvertFuels
                    Case enMCTCType.ACC_MCTC_2
                        Return TTAcc2.CanInvertFuels
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of errors.
        ''' </summary>
        ''' <value>The list of errors.</value>
        ''' <remarks></remarks>
        Public Property ErrorsList() As TTListErrors
            Get
                Return ErrorObjectVar
            End Get
            Friend Set(value As TTListErrors)
                ErrorObjectVar = value
            End Set
        End Property

        ''' <summary>
        ''' Indica il nome del file.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property FileName() As String
            Get
                Return FileNameVar
            End Get
            Set(ByVal Value As String)
                ' Whatever is assigned is replaced by the inner file's name when a type is
                ' recognized. The given value survives only for NONE.
                FileNameVar = Value

                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        FileNameVar = TTPre1.FileName
                    Case enMCTCType.PRE_MCTC_2
                        FileNameVar = TTPre2.FileName
                    Case enMCTCType.ACC_MCTC_1
                        FileNameVar = TTAcc1.FileName
                    Case enMCTCType.ACC_MCTC_2
                        FileNameVar = TTAcc2.FileName
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Gets the name of the alias file.
        ''' </summary>
        ''' <value>The name of the alias file.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property AliasFileName() As String
            Get
                ' For the new formats this reads the twin object, which is Nothing unless
                ' Mctc1AliasExists is True. For the old formats the last stored value, initially
                ' Nothing, is returned.
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_2
                        AliasFileNameVar = TTPreAlias.FileName
                    Case enMCTCType.ACC_MCTC_2
                        AliasFileNameVar = TTAccAlias.FileName
                End Select

                Return AliasFileNameVar
            End Get
        End Property

        ''' <summary>
        ''' Indica il tipo di veicolo.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property VehicleType() As TTVehicle.enVehicleType
            Get
                ' For NONE the default enum value is returned.
                Select Case MCTCTypeVar
                    Case enMCTCType.PRE_MCTC_1
                        Return TTPre1.VehicleType
                    Case enMCTCType.PRE_MCTC_2
                        Return TTPre2.VehicleType
                    Case enMCTCType.ACC_MCTC_1
                        Return TTAcc1.VehicleType
                    Case enMCTCType.ACC_MCTC_2
                        Return TTAcc2.VehicleType
                End Select
            End Get

        End Property

        ''' <summary>
        ''' Ritorna l'esito del file
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TestResult() As TTResultFile.enResultValues
            Get
                ' Only a non-NONE outcome is cached. Once cached, later changes made through Entry
                ' do not alter it. NONE is recalculated on each read.
                If TestResultVar = TTResultFile.enResultValues.NONE Then
                    TestResultVar = CalculateResult()
                End If
                Return TestResultVar
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of the MCTC MCTC element.
        ''' </summary>
        ''' <value>The type of the MCTC file.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property MCTCType() As enMCTCType
            Get
                Return MCTCTypeVar
            End Get
        End Property

        ''' <summary>
        ''' Calculates the pre acc result.
        ''' </summary>
        ''' <returns>TTResultFile.enResultValues</returns>
        ''' <remarks></remarks>
        Private Function CalculateResult() As TTResultFile.enResultValues

            ' Starts as REGULAR but is kept only if at least one "R" is found, which is checked
            ' after the loop.
            Dim ResultWork As TTResultFile.enResultValues = TTResultFile.enResultValues.REGULAR
            Dim RCounter As Integer = 0
            Dim SectionName As String
            Dim NameValueCollectionWork As New Specialized.NameValueCollection
            Dim strEntry As String
            Dim SectionElement As New Specialized.StringCollection
            ' Preparation files have no outcome. Because TestResult caches only non-NONE values,
            ' this runs on every read for them.
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    Return TTResultFile.enResultValues.NONE
                Case enMCTCType.PRE_MCTC_2
                    Return TTResultFile.enResultValues.NONE
                Case enMCTCType.ACC_MCTC_1
                    SectionElement = TTAcc1.GetSections
                Case enMCTCType.ACC_MCTC_2
                    SectionElement = TTAcc2.GetSections
            End Select

            'scandisce tutte le sezioni che contengono 'VIS', sia nel tipo1 che nel tipo2
            For Each SectionName In SectionElement
                ' Section names match the "VIS" prefix case-insensitively. Entry values below are
                ' compared exactly and case-sensitively, so "i" or "r" count as none of the
                ' outcomes.
                If SectionName.ToUpper.StartsWith("VIS") Then
                    NameValueCollectionWork = New Specialized.NameValueCollection
                    Select Case MCTCTypeVar
                        Case enMCTCType.ACC_MCTC_1
                            NameValueCollectionWork = TTAcc1.GetEntriesAndValues(SectionName)
                        Case enMCTCType.ACC_MCTC_2
                            NameValueCollectionWork = TTAcc2.GetEntriesAndValues(SectionName)
                    End Select

                    'scabdisce tutti i valori degli elementi
                    For Each strEntry In NameValueCollectionWork.AllKeys
                        'determina se vi è una sola 'I' allora la prova è irregolare
                        If NameValueCollectionWork(strEntry) = "I" Then
                            ' "I" wins over everything: it ends this loop, and the check after the
                            ' loop ends the section scan, so no later section can change it.
                            ResultWork = TTResultFile.enResultValues.IRREGULAR
                            Exit For
                            'verifica se vi è un '#I' allora risultato manuale irregolare
                        ElseIf NameValueCollectionWork(strEntry) = "#I" Then
                            ' "#I" ends only the current section. Later VIS sections are still
                            ' scanned and can replace it. For example, "#I" in VIS1 followed by
                            ' "R" and "#R" in VIS2 ends as MANUAL_REGULAR.
                            ResultWork = TTResultFile.enResultValues.MANUAL_IRREGULAR
                            Exit For
                        ElseIf (NameValueCollectionWork(strEntry) = String.Empty AndAlso strEntry <> "OraFineControlli") Then
                            ' An empty value means a check not yet filled in. Only the
                            ' OraFineControlli entry may stay empty without this effect. Like
                            ' "#I", it ends only the current section and can be replaced by a
                            ' later one.
                            ResultWork = TTResultFile.enResultValues.NONE
                            Exit For
                        ElseIf NameValueCollectionWork(strEntry) = "#R" Then
                            'determina se la prova è stata contrassegnata come manuale e regolare 
                            'in tal caso i risultati sono solo due (irregolare e non dichiarato), 
                            'altrimenti i risultati possibili sono tre (irregolare, regolare o non dichiarato). 
                            ResultWork = TTResultFile.enResultValues.MANUAL_REGULAR
                        ElseIf NameValueCollectionWork(strEntry) = "R" Then
                            'Determina se vi è una vis regolare al fine di reinpostare il risultato
                            RCounter += 1

                        End If

                    Next
                    If ResultWork = TTResultFile.enResultValues.IRREGULAR Then
                        Exit For
                    End If
                End If
            Next


            'Dobbiamo scindere tra quali risultati non dichiarati ve ne sono almeno una a regolare e una a irregolare (# escluso)
            If ResultWork = TTResultFile.enResultValues.MANUAL_REGULAR OrElse _
               ResultWork = TTResultFile.enResultValues.REGULAR Then

                ' A regular outcome needs at least one plain "R". For example, entries "#R", "#R"
                ' give MANUAL_REGULAR with RCounter 0, which becomes NONE. Entries "R", "#R" stay
                ' MANUAL_REGULAR. With no VIS section at all, REGULAR becomes NONE.
                If RCounter = 0 Then
                    ResultWork = TTResultFile.enResultValues.NONE
                End If

            End If

            'Il controllo mctc2 viene preso dal mctc1
            If MCTCTypeVar = enMCTCType.ACC_MCTC_2 AndAlso ResultWork = TTResultFile.enResultValues.REGULAR Then
                ' For an .ac2 whose plain outcome is REGULAR, the old-format twin decides. It is
                ' opened as a separate object from disk, so unsaved changes in TTAccAlias are not
                ' seen. Its .acc extension makes it ACC_MCTC_1, and it is read, evaluated by these
                ' same rules and closed. Irregular, manual or NONE outcomes of the .ac2 are
                ' returned unchanged, and without a twin REGULAR stands.
                If Mctc1AliasExists Then
                    Dim TTAccAliasWork As New TTCommonAccPre(TTAccAlias.FileName)
                    TTAccAliasWork.ReadFromFile(True)
                    Dim ResultMctc1 As TTResultFile.enResultValues = TTAccAliasWork.TestResult
                    TTAccAliasWork.CloseFile()
                    Return ResultMctc1
                End If
            End If

            Return ResultWork

        End Function

#End Region

#Region " Methods "

        ''' <summary>
        ''' Costruttore del file prova pre o acc.
        ''' </summary>
        ''' <param name="FileName" type="string">
        ''' <para>
        ''' Nome del file pre o acc.
        ''' </para>
        ''' </param>
        ''' <param name="NumberLane" type="string">
        ''' <para>
        ''' Lane su cui è stata espleta la prova pre o acc.
        ''' </para>
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        Public Sub New(ByVal FileName As String, ByVal NumberLane As String)

            'Imposta il tipo di file
            SelectRigthFileType(FileName)

            'Instaziazione oggetto ini file in base al tipo di file
            Select Case MCTCTypeVar
                ' CheckFileDirAcc, CheckFileDirAc2 and MctcIniFileName are read here, so they must
                ' be set before any instance is built.
                Case enMCTCType.PRE_MCTC_1
                    TTPre1 = New TTPr1File(FileName, CheckFileDirAcc, NumberLane)
                Case enMCTCType.PRE_MCTC_2
                    TTPre2 = New TTPr2File(FileName, CheckFileDirAc2, NumberLane, MctcIniFileName)
                    ' The twin is first looked for under the same path with the old extension.
                    ' Failing that, the third character of the name is replaced by "9", e.g.
                    ' "AB123.pr2" becomes "AB923.pre". Mctc1AliasExists becomes True only if one
                    ' of these files exists now, and all twin handling depends on it.
                    If File.Exists(TwinName(FileName, PRE)) Then
                        Mctc1AliasExists = True
                        TTPreAlias = New TTPr1File(TwinName(FileName, PRE), CheckFileDirAcc, NumberLane)
                    Else

                        ' The file name must have at least 3 characters, otherwise Substring
                        ' throws ArgumentOutOfRangeException.
                        Dim AlternateFileName As String = _
                        Path.GetFileName(FileName).Substring(0, 2) & "9" & Path.GetFileName(FileName).Substring(3)

                        AlternateFileName = Path.Combine(Path.GetDirectoryName(FileName), AlternateFileName)

                        If File.Exists(TwinName(AlternateFileName, PRE)) Then
                            Mctc1AliasExists = True
                            TTPreAlias = New TTPr1File(TwinName(AlternateFileName, PRE), CheckFileDirAcc, NumberLane)
                        End If
                    End If
                Case enMCTCType.ACC_MCTC_1
                    TTAcc1 = New TTAc1File(FileName, CheckFileDirAcc, NumberLane)
                Case enMCTCType.ACC_MCTC_2
                    TTAcc2 = New TTAc2File(FileName, CheckFileDirAc2, NumberLane, MctcIniFileName)

                    If File.Exists(TwinName(FileName, ACC)) Then
                        Mctc1AliasExists = True
                        TTAccAlias = New TTAc1File(TwinName(FileName, ACC), CheckFileDirAcc, NumberLane)
                    Else

                        Dim AlternateFileName As String = _
                        Path.GetFileName(FileName).Substring(0, 2) & "9" & Path.GetFileName(FileName).Substring(3)

                        AlternateFileName = Path.Combine(Path.GetDirectoryName(FileName), AlternateFileName)

                        If File.Exists(TwinName(AlternateFileName, ACC)) Then
                            Mctc1AliasExists = True
                            TTAccAlias = New TTAc1File(TwinName(AlternateFileName, ACC), CheckFileDirAcc, NumberLane)
                        End If

                    End If
            End Select

            ' The setter stores this value and then overwrites it with the inner file's name. So
            ' FileName ends up as the opened file's path and stays empty only for NONE.
            Me.FileName = String.Empty
        End Sub

        ''' <summary>
        ''' Same lookup as the lane constructor but without a lane number. CalculateResult uses it
        ''' to open the twin.
        ''' </summary>
        Public Sub New(ByVal FileName As String)

            'Imposta il tipo di file
            SelectRigthFileType(FileName)

            'Instaziazione oggetto ini file in base al tipo di file
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    TTPre1 = New TTPr1File(FileName, CheckFileDirAcc)

                Case enMCTCType.PRE_MCTC_2
                    TTPre2 = New TTPr2File(FileName, CheckFileDirAc2, MctcIniFileName)

                    If File.Exists(TwinName(FileName, PRE)) Then
                        Mctc1AliasExists = True
                        TTPreAlias = New TTPr1File(TwinName(FileName, PRE), CheckFileDirAcc)
                    Else

                        Dim AlternateFileName As String = _
Path.GetFileName(FileName).Substring(0, 2) & "9" & Path.GetFileName(FileName).Substring(3)

                        AlternateFileName = Path.Combine(Path.GetDirectoryName(FileName), AlternateFileName)

                        If File.Exists(TwinName(AlternateFileName, PRE)) Then
                            Mctc1AliasExists = True
                            TTPreAlias = New TTPr1File(TwinName(AlternateFileName, PRE), CheckFileDirAcc)
                        End If
                    End If
                Case enMCTCType.ACC_MCTC_1
                    TTAcc1 = New TTAc1File(FileName, CheckFileDirAcc)

                Case enMCTCType.ACC_MCTC_2
                    TTAcc2 = New TTAc2File(FileName, CheckFileDirAc2, MctcIniFileName)

                    If File.Exists(TwinName(FileName, ACC)) Then
                        Mctc1AliasExists = True
                        TTAccAlias = New TTAc1File(TwinName(FileName, ACC), CheckFileDirAcc)
                    Else

                        Dim AlternateFileName As String = _
Path.GetFileName(FileName).Substring(0, 2) & "9" & Path.GetFileName(FileName).Substring(3)

                        AlternateFileName = Path.Combine(Path.GetDirectoryName(FileName), AlternateFileName)

                        If File.Exists(TwinName(AlternateFileName, ACC)) Then
                            Mctc1AliasExists = True
                            TTAccAlias = New TTAc1File(TwinName(AlternateFileName, ACC), CheckFileDirAcc)
                        End If

                    End If
            End Select

            Me.FileName = String.Empty

        End Sub


        ''' <summary>
        ''' The twin's name with this extension: the lower-case one this code writes when it
        ''' exists, else the upper-case one a workshop hands in.
        ''' </summary>
        Friend Shared Function TwinName(ByVal FileName As String, ByVal Extension As String) As String
            Dim LowerName As String = Path.ChangeExtension(FileName, Extension.ToLower())
            If File.Exists(LowerName) Then Return LowerName
            Return Path.ChangeExtension(FileName, Extension.ToUpper())
        End Function

        ''' <summary>
        ''' Seleziona il tipo di file ovvero PR1, PR2, AC1 e AC2.
        ''' </summary>
        ''' <param name="FileName"></param>
        ''' <remarks></remarks>
        Private Sub SelectRigthFileType(ByVal FileName As String)
            ' The extension is compared case-insensitively. Any other extension leaves the type
            ' NONE, so no file object is created and members fall through to their defaults (empty
            ' string, False, Nothing).
            Dim strWork As String = Path.GetExtension(FileName)

            If String.Equals(strWork, ACC, StringComparison.OrdinalIgnoreCase) Then
                MCTCTypeVar = enMCTCType.ACC_MCTC_1
            ElseIf String.Equals(strWork, AC2, StringComparison.OrdinalIgnoreCase) Then
                MCTCTypeVar = enMCTCType.ACC_MCTC_2
            ElseIf String.Equals(strWork, PRE, StringComparison.OrdinalIgnoreCase) Then
                MCTCTypeVar = enMCTCType.PRE_MCTC_1
            ElseIf String.Equals(strWork, PR2, StringComparison.OrdinalIgnoreCase) Then
                MCTCTypeVar = enMCTCType.PRE_MCTC_2
            End If
        End Sub

        ''' <summary>
        ''' Legge il file prova di tipo PRE o ACC.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub ReadFromFile(Optional ByVal CompareWithAcc As Boolean = True)
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    TTPre1.ReadFromFile()
                Case enMCTCType.PRE_MCTC_2
                    TTPre2.ReadFromFile()
                    ' If the new-format file itself has errors or warnings, the twin is neither
                    ' read nor compared.
                    If TTPre2.ContainsErrorsOrWarnings Then Exit Sub
                    If Mctc1AliasExists Then
                        TTPreAlias.ReadFromFile()
                        If CompareWithAcc Then
                            ' The default comparison file is opened lazily with a relative path,
                            ' resolved against the process working directory. It stays open for
                            ' later reads until FileCompareAccAc2_CloseFile clears the path.
                            If FileCompareAccAc2Path Is Nothing Then
                                FileCompareAccAc2Path = "Txt\CompareAccAc2.txt"
                            End If
                            TTPre2.CompareAccAc2Files(FileCompareAccAc2, TTPreAlias)
                        End If
                    End If

                Case enMCTCType.ACC_MCTC_1
                    TTAcc1.ReadFromFile()
                Case enMCTCType.ACC_MCTC_2
                    TTAcc2.ReadFromFile()
                    If TTAcc2.ContainsErrorsOrWarnings Then Exit Sub
                    If Mctc1AliasExists Then
                        TTAccAlias.ReadFromFile()
                        If CompareWithAcc Then
                            If FileCompareAccAc2Path Is Nothing Then
                                FileCompareAccAc2Path = "Txt\CompareAccAc2.txt"
                            End If
                            TTAcc2.CompareAccAc2Files(FileCompareAccAc2, TTAccAlias)
                        End If
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' Returns if the file is read successfully or not.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainsErrorsOrWarnings() As Boolean

            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    If TTPre1.ContainsErrorsOrWarnings() Then
                        ErrorsList = TTPre1.ErrorsList
                        Return True
                    End If
                Case enMCTCType.PRE_MCTC_2
                    ' The twin is checked first, so its errors take precedence and set
                    ' AliasContainsErrorOrWarnings. That flag is never reset to False. ErrorsList
                    ' is replaced only when something is found and otherwise keeps its previous
                    ' value.
                    If Mctc1AliasExists Then
                        If TTPreAlias.ContainsErrorsOrWarnings() Then
                            AliasContainsErrorOrWarningsVar = True
                            ErrorsList = TTPreAlias.ErrorsList
                            Return True
                        End If
                    End If
                    If TTPre2.ContainsErrorsOrWarnings() Then
                        ErrorsList = TTPre2.ErrorsList
                        Return True
                    End If
                Case enMCTCType.ACC_MCTC_1
                    If TTAcc1.ContainsErrorsOrWarnings() Then
                        ErrorsList = TTAcc1.ErrorsList
                        Return True
                    End If
                Case enMCTCType.ACC_MCTC_2
                    If Mctc1AliasExists Then
                        If TTAccAlias.ContainsErrorsOrWarnings() Then
                            AliasContainsErrorOrWarningsVar = True
                            ErrorsList = TTAccAlias.ErrorsList
                            Return True
                        End If
                    End If
                    If TTAcc2.ContainsErrorsOrWarnings() Then
                        ErrorsList = TTAcc2.ErrorsList
                        Return True
                    End If

            End Select

            Return False
        End Function

        ''' <summary>
        ''' Chiude il file
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub CloseFile()

            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    TTPre1.CloseFile()
                Case enMCTCType.PRE_MCTC_2

                    TTPre2.CloseFile()
                    If Mctc1AliasExists Then
                        TTPreAlias.CloseFile()
                    End If
                Case enMCTCType.ACC_MCTC_1
                    TTAcc1.CloseFile()
                Case enMCTCType.ACC_MCTC_2
                    TTAcc2.CloseFile()
                    If Mctc1AliasExists Then
                        TTAccAlias.CloseFile()
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Writes to file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub WriteToFile()

            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    TTPre1.WriteToFile()
                Case enMCTCType.PRE_MCTC_2
                    ' The twin is written together with the new-format file so both formats stay
                    ' in step.
                    TTPre2.WriteToFile()
                    If Mctc1AliasExists Then
                        TTPreAlias.WriteToFile()
                    End If
                Case enMCTCType.ACC_MCTC_1
                    TTAcc1.WriteToFile()
                Case enMCTCType.ACC_MCTC_2
                    TTAcc2.WriteToFile()
                    If Mctc1AliasExists Then
                        TTAccAlias.WriteToFile()
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Writes to file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub WriteToFileAndClose()

            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    TTPre1.WriteToFileAndClose()
                Case enMCTCType.PRE_MCTC_2
                    TTPre2.WriteToFileAndClose()
                    If Mctc1AliasExists Then
                        TTPreAlias.WriteToFileAndClose()
                    End If
                Case enMCTCType.ACC_MCTC_1
                    TTAcc1.WriteToFileAndClose()
                Case enMCTCType.ACC_MCTC_2
                    TTAcc2.WriteToFileAndClose()
                    If Mctc1AliasExists Then
                        TTAccAlias.WriteToFileAndClose()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Writes out come into alias.
        ''' </summary>
        ''' <param name="SectionName">Name of the section.</param>
        ''' <param name="EntryName">Name of the entry.</param>
        ''' <remarks></remarks>
        Public Sub WriteOutComeIntoAlias(ByVal SectionName As String, ByVal EntryName As String)
            ' Only new-format acceptance files pass an outcome to a twin.
            If Not MCTCType = enMCTCType.ACC_MCTC_2 Then
                Return
            End If
            If MCTCType = enMCTCType.ACC_MCTC_2 Then
                If Mctc1AliasExists Then
                    ' The value is copied only into an entry the twin already has. Missing
                    ' sections or entries are never created in it.
                    If TTAccAlias.ContainsKey(SectionName) AndAlso TTAccAlias(SectionName).Contains(EntryName) Then
                        TTAccAlias(SectionName, EntryName) = Entry(SectionName, EntryName)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes the file.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub DeleteFile()

            ' Only acceptance files are deleted; for preparation types nothing happens.
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1

                Case enMCTCType.PRE_MCTC_2

                Case enMCTCType.ACC_MCTC_1
                    TTAcc1.DeleteFile()
                Case enMCTCType.ACC_MCTC_2
                    TTAcc2.DeleteFile()
                    If Mctc1AliasExists Then
                        TTAccAlias.DeleteFile()
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Converts the pre into acc.
        ''' </summary>
        ''' <param name="DestDir">The dest dir.</param>
        ''' <param name="ExaminerName">Name of the examiner.</param>
        ''' <returns>The string converted.</returns>
        ''' <remarks></remarks>
        Public Function ConvertPreIntoAcc( _
        ByVal DestDir As String, _
        ByVal ExaminerName As String _
        ) As String

            Dim AccNomeFile As String
            Dim strWorkNomeFile As String = String.Empty

            AccNomeFile = String.Empty

            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    strWorkNomeFile = Path.GetFileName(TTPre1.FileName)
                    AccNomeFile = Path.Combine(DestDir, strWorkNomeFile)
                    AccNomeFile = Path.ChangeExtension(AccNomeFile, ACC)
                    TTPre1.ConvertPreIntoAcc(AccNomeFile)
                    Return AccNomeFile

                Case enMCTCType.PRE_MCTC_2
                    strWorkNomeFile = Path.GetFileName(TTPre2.FileName)
                    AccNomeFile = Path.Combine(DestDir, strWorkNomeFile)
                    ' The new-format result gets .ac2 in DestDir and keeps the base name of the
                    ' .pr2 file.
                    AccNomeFile = Path.ChangeExtension(AccNomeFile, AC2)


                    ' The same variable is handed to both conversions, the new format first.
                    Dim strWorkPreSendStart As String = String.Empty
                    TTPre2.ConvertPreIntoAcc(AccNomeFile, ExaminerName, strWorkPreSendStart)

                    If Mctc1AliasExists Then
                        strWorkNomeFile = Path.GetFileName(TTPreAlias.FileName)
                        Dim accNomeFileMCTC As String = Path.Combine(DestDir, strWorkNomeFile)
                        ' The twin becomes a .acc in the same DestDir with its own base name,
                        ' which may be the "9" variant.
                        accNomeFileMCTC = Path.ChangeExtension(accNomeFileMCTC, ACC)
                        TTPreAlias.ConvertPreIntoAcc(accNomeFileMCTC, ExaminerName, strWorkPreSendStart)
                    End If
                    Return AccNomeFile

                ' Acceptance files need no conversion, so their current name is returned.
                Case enMCTCType.ACC_MCTC_1
                    Return TTAcc1.FileName
                Case enMCTCType.ACC_MCTC_2
                    Return TTAcc2.FileName
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Determines whether [is fuel acceptable].
        ''' </summary>
        ''' <returns>
        ''' <c>true</c> if [is fuel acceptable]; otherwise, <c>false</c>.
        ''' </returns>
        ''' <remarks></remarks>
        Public Function IsFuelAcceptable() As Specialized.StringCollection
            ' Returns Nothing for NONE.
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    Return TTPre1.IsFuelAcceptable()
                Case enMCTCType.PRE_MCTC_2
                    Return TTPre2.IsFuelAcceptable
                Case enMCTCType.ACC_MCTC_1
                    Return TTAcc1.IsFuelAcceptable()
                Case enMCTCType.ACC_MCTC_2
                    Return TTAcc2.IsFuelAcceptable
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Invert sthe fuel.
        ''' </summary>
        ''' <remarks></remarks>
        Public Function InvertFuel() As Specialized.StringCollection
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    Return TTPre1.InvertFuel()
                Case enMCTCType.PRE_MCTC_2
                    ' The twin is inverted first and its result is discarded. The caller gets only
                    ' the new format's list.
                    If Mctc1AliasExists Then
                        TTPreAlias.InvertFuel()
                    End If
                    Return TTPre2.InvertFuel
                Case enMCTCType.ACC_MCTC_1
                    Return TTAcc1.InvertFuel()
                Case enMCTCType.ACC_MCTC_2
                    If Mctc1AliasExists Then
                        TTAccAlias.InvertFuel()
                    End If
                    Return TTAcc2.InvertFuel
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the correct fuel.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub LoadCorrectFuel()

            ' Shared: reloads the fuel data used by both the old and the new format for all
            ' instances.
            TTAccPre1File.LoadCorrectFuel()
            TTAccPre2File.LoadCorrectFuel()
        End Sub

        ''' <summary>
        ''' Determines whether [contains entry] [the specified section name].
        ''' </summary>
        ''' <param name="SectionName">Name of the section.</param>
        ''' <param name="EntryName">Name of the entry.</param>
        ''' <returns>
        ''' <c>true</c> if [contains entry] [the specified section name]; otherwise, <c>false</c>.
        ''' </returns>
        ''' <remarks></remarks>
        Public Function ContainsEntry(ByVal SectionName As String, ByVal EntryName As String) As Boolean
            ' Only the main file is checked, never the twin.
            Select Case MCTCTypeVar
                Case enMCTCType.PRE_MCTC_1
                    If TTPre1.ContainsKey(SectionName) Then
                        If TTPre1(SectionName).Contains(EntryName) Then
                            Return True
                        End If
                    End If
                Case enMCTCType.PRE_MCTC_2
                    If TTPre2.ContainsKey(SectionName) Then
                        If TTPre2(SectionName).Contains(EntryName) Then
                            Return True
                        End If
                    End If
                Case enMCTCType.ACC_MCTC_1
                    If TTAcc1.ContainsKey(SectionName) Then
                        If TTAcc1(SectionName).Contains(EntryName) Then
                            Return True
                        End If
                    End If
                Case enMCTCType.ACC_MCTC_2
                    If TTAcc2.ContainsKey(SectionName) AndAlso _
                    TTAcc2(SectionName).Contains(EntryName) Then
                        Return True
                    End If
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Files the compare acc ac2_ close file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub FileCompareAccAc2_CloseFile()
            If FileCompareAccAc2 Is Nothing Then
                Return
            End If

            FileCompareAccAc2.CloseFile()
            ' Clearing the path makes the next compared read reopen the default file through the
            ' setter, which closes this object again first.
            FileCompareAccAc2PathVar = Nothing
        End Sub

        ''' <summary>
        ''' Deletes the res file.
        ''' </summary>
        ''' <param name="Ext">The EXT.</param>
        ''' <remarks></remarks>
        Public Sub DeleteResFile(ByVal Ext As String)

            'Esempio 
            'Extensione file pre Ext.pre
            'Estensione file acc Ext.acc
            'Extensione file ${Ext}.ral

            Dim StrWork As String = Path.ChangeExtension(FileName, Ext)

            ' Ext is passed without the dot, e.g. "ral" gives name.ral. The guard keeps the test
            ' file itself. With ".acc" the comparison would not match and the test file would be
            ' deleted. File.Delete does not throw when the file is missing.
            If Not Ext.ToLower = "acc" AndAlso _
            Not Ext.ToLower = "ac2" Then
                File.Delete(StrWork)
            End If


            ' Only for ACC_MCTC_2 is the twin's matching file also deleted. The Mctc1AliasExists
            ' guard is needed because AliasFileName reads the twin object.
            If MCTCType = enMCTCType.ACC_MCTC_2 Then
                If Mctc1AliasExists Then

                    StrWork = Path.ChangeExtension(AliasFileName, Ext)

                    If Not Ext.ToLower = "acc" AndAlso _
                    Not Ext.ToLower = "ac2" Then
                        File.Delete(StrWork)
                    End If


                End If
            End If

        End Sub

#End Region

    End Class

End Namespace
