Imports System.Collections.Specialized
Imports System.IO


Namespace CyreZo

#Region "Class TTSearchAccPreFile"

    ''' <summary>
    ''' Classe astratta di supporto alle funzioni di ricerca degli 
    ''' ACC/PRE o AC2/PR2
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> Public MustInherit Class TTSearchAccPreFile

#Region "Member"

        ''' <summary>
        ''' Subclass constructors must set PathFileCheckVar and ExtensionFile before any search.
        ''' Both are read with .Length, so each must be a string, possibly empty, and not Nothing.
        ''' </summary>
        Private FilePathVar As String
        Private ErrorObjectVar As TTErrorClass
        Private PredefinedValuesVar As StringCollection
        Protected PathFileCheckVar As String
        Protected ExtensionFile As String

#End Region

#Region "Metodi"

        'Funzione che, se necessario, verifica i file di check e
        'organizza i dati necessari a filtare i veicoli in base
        'alla descrizione
        Protected MustOverride Function CheckAndPrepareSearchData() As Boolean

        'Funzione che estrapola i dati relativi ai veicoli contenuti
        'negli ACC/PRE o AC2/PR2
        Protected MustOverride Function GetVehiclesData _
        (ByVal Files() As String, ByVal LaneNumber As String) _
        As TTListInfoVehicles

        ''' <summary>
        ''' Costruttore della classe astratta
        ''' </summary>
        ''' <param name="FilePath">Percorso del file o della cartella</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal FilePath As String)
            ' Searches set an error code only when something goes wrong and never reset it to OK,
            ' so an error from an earlier search stays visible on this object.
            FilePathVar = FilePath
            PredefinedValuesVar = Nothing
            ErrorObject = New TTErrorClass
            ErrorObject.ErrorCode = TTErrorClass.enErrorCode.OK
        End Sub

        ''' <summary>
        ''' Costruttore della classe astratta
        ''' </summary>
        ''' <param name="FilePath">Percorso del file o della cartella</param>
        ''' <param name="PredefinedValues">Valori di riconoscimento delle 
        ''' moto</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal FilePath As String, _
        ByVal PredefinedValues As StringCollection)
            FilePathVar = FilePath
            PredefinedValuesVar = PredefinedValues
            ErrorObject = New TTErrorClass
            ErrorObject.ErrorCode = TTErrorClass.enErrorCode.OK
        End Sub

#End Region

#Region "Proprietà"

        ''' <summary>
        ''' Proprietà che consente di accedere alle informazioni sull'errore
        ''' </summary>
        ''' <remarks></remarks>
        <CLSCompliant(True)> Public Property ErrorObject() As TTErrorClass
            Get
                Return Me.ErrorObjectVar
            End Get
            Friend Set(ByVal Value As TTErrorClass)
                Me.ErrorObjectVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Proprietà che consente di accedere alle descrizioni dei modelli 
        ''' di motorini
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property PredefinedValues() As StringCollection
            Get
                Return PredefinedValuesVar
            End Get
            Set(ByVal Value As StringCollection)
                PredefinedValuesVar = Value
            End Set
        End Property

        ''' <summary>
        ''' Proprietà che permette di accedere al Percorso della cartella
        ''' da analizzare
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property FilePath() As String
            Get
                Return FilePathVar
            End Get
            Set(ByVal value As String)
                FilePathVar = value
            End Set
        End Property

#End Region

#Region "Funzioni di ricerca"

        ''' <summary>
        ''' Funzione per la ricerca dei dati dei veicoli in base ad un numero
        ''' di corsia
        ''' </summary>
        ''' <param name="LaneValue">Numero di corsia per cui effettuare
        ''' la ricerca</param>
        ''' <returns>L'elenco dei veicoli trovati</returns>
        ''' <remarks></remarks>
        Protected Function SearchFiles(ByVal LaneValue As String) _
          As TTListInfoVehicles

            'Se è stato impostato il percorso del file con i dati dei controlli
            'allora prepara i dati della ricerca
            If PathFileCheckVar.Length > 0 _
            And Not CheckAndPrepareSearchData() Then Return Nothing


            ' The check above uses And, not AndAlso, so CheckAndPrepareSearchData runs even when
            ' PathFileCheckVar is empty. The overrides then clear PredefinedValues. If the check
            ' fails, the result is Nothing rather than an empty list, so callers must handle both.
            Dim Files() As String

            Dim RefArray As New TTListInfoVehicles
            'Controllo sul numero di corsia
            If LaneValue.Length = 0 Then
                ' The lane is validated only after the check-file step. An empty lane gives an
                ' empty list plus ERR_NUMBER_LANE. A lane of "0" passes here and matches every
                ' file in GetVehiclesData.
                ErrorObject.ErrorCode = TTErrorClass.enErrorCode.ERR_NUMBER_LANE
                ErrorObject.TypeError = TTErrorClass.enErrorType.ERROR_TYPE
                Return RefArray
            End If

            ' A missing folder or no matching files gives an empty list. Any cause is recorded in
            ' ErrorObject by GetFiles.
            Files = GetFiles()
            If Files Is Nothing OrElse Files.Length = 0 _
                Then Return RefArray

            Return GetVehiclesData(Files, LaneValue)
        End Function

        ''' <summary>
        ''' Funzione per la ricerca dei dati di tutti i veicoli contenuti
        ''' in un ACC/PRE
        ''' </summary>
        ''' <returns>L'elenco dei veicoli trovati</returns>
        ''' <remarks></remarks>
        Protected Function SearchFiles() As TTListInfoVehicles

            'Se è stato impostato il percorso del file con i dati dei controlli
            'allora prepara i dati della ricerca
            If PathFileCheckVar.Length > 0 And Not CheckAndPrepareSearchData() _
            Then Return Nothing

            Dim Files() As String

            Dim RefArray As New TTListInfoVehicles

            Files = GetFiles()
            If Files Is Nothing OrElse Files.Length = 0 _
                Then Return RefArray

            ' An empty lane tells GetVehiclesData not to filter by lane.
            Return GetVehiclesData(Files, String.Empty)
        End Function

        ''' <summary>
        ''' Funzione che estrapola i file relativi agli ACC/PRE o AC2/PR2
        ''' </summary>
        ''' <returns>Elenco dei file</returns>
        ''' <remarks></remarks>
        Private Function GetFiles() As String()
            ' An empty path is rejected with ERR_FILE_NAME. GetVehiclesData never runs.
            If FilePathVar.Length = 0 Then
                ErrorObject.ErrorCode = TTErrorClass.enErrorCode.ERR_FILE_NAME
                ErrorObject.TypeError = TTErrorClass.enErrorType.ERROR_TYPE
                Return Nothing
            End If

            Dim PathValue As String

            ' A path with an extension is treated as a file and its folder is scanned. A path
            ' without one is scanned as a folder. A folder name containing a dot is therefore
            ' treated as a file.
            If Path.GetExtension(FilePathVar).Length = 0 Then
                PathValue = FilePathVar
            Else
                Try
                    ' For a root path GetDirectoryName returns Nothing. Directory.Exists then
                    ' returns False and the search ends with no files.
                    PathValue = Path.GetDirectoryName(FilePathVar)
                Catch ex As SystemException
                    ErrorObject.ErrorCode = TTErrorClass.enErrorCode.ERR_FILE_NAME
                    ErrorObject.TypeError = TTErrorClass.enErrorType.ERROR_TYPE
                    Return Nothing
                End Try
            End If

            ' A missing folder returns Nothing without setting an error code, so the caller gets
            ' an empty list while ErrorObject still says OK.
            If Not Directory.Exists(PathValue) Then Return Nothing

            Dim FilesArray() As String

            Try
                ' With no extension set, every file in the folder is returned. The extension check
                ' in GetVehiclesData discards the unwanted ones.
                If ExtensionFile.Length = 0 Then
                    FilesArray = System.IO.Directory.GetFiles(PathValue)
                Else   'Ricerca i file con l'estensione impostata
                    ' Like the Windows pattern "*.ACC", this takes the extensions that start with
                    ' ExtensionFile in any case, so longer extensions that start the same way come
                    ' too. That is one reason GetVehiclesData checks the extension again.
                    FilesArray = Directory.GetFiles(PathValue).Where(Function(f) Path.GetExtension(f).StartsWith(ExtensionFile, StringComparison.OrdinalIgnoreCase)).ToArray()
                End If
            Catch ex As SystemException
                ErrorObject.ErrorCode = TTErrorClass.enErrorCode.ERR_FILE_NAME
                ErrorObject.TypeError = TTErrorClass.enErrorType.ERROR_TYPE
                Return Nothing
            End Try

            'Restituisce l'elenco dei file trovati
            Return FilesArray
        End Function

#End Region

    End Class

#End Region

#Region "Class TTSearchAccPre1File"
    ''' <summary>
    ''' Classe che permette di ricercare i dati dei veicoli contenuti
    ''' negli ACC ( MCTC 1.0 ) e i nei PRE ( MCTC 1.0 )
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> Public Class TTSearchAccPre1File
        Inherits TTSearchAccPreFile

#Region "Costanti"

        ''' <summary>
        ''' Section and key read from the check file. The other constants are entry names looked up
        ''' in each vehicle file.
        ''' </summary>
        Private Const PREDEFINEDVALUESSECTION As String = "PredefinedValues"

        Private Const TIPOVEICOLO As String = "TipoVeicolo"
        Private Const PESANTE As String = "PESANTE"
        Private Const DESCRIZIONEVEICOLO As String = "DescrizioneVeicolo"
        Private Const TARGA As String = "Targa"
        Private Const ESITOREVISIONE As String = "EsitoRevisione"
        Private Const LINEA As String = "Linea"
        Private Const DATEACCETTAZIONE As String = "DataAccettazione"
        Private Const NAMEOWNER As String = "Nome"

#End Region

#Region "Metodi"

        'Eredita il costruttore
        Protected Sub New(ByVal FilePathValue As String, _
        ByVal PathFileCheck As String, ByVal Extension As String)
            ' Protected, so only the concrete subclasses can pick the extension and the check
            ' path.
            MyBase.New(FilePathValue)
            PathFileCheckVar = PathFileCheck
            ExtensionFile = Extension
        End Sub

        ''' <summary>
        ''' Ricerca i veicoli contenuti negli ACC ( MCTC 1.0 ) e i PRE
        ''' ( MCTC 1.0 )
        ''' </summary>
        ''' <param name="LaneNumber">Numero di corsia</param>
        ''' <returns>Oggetto TTListInfoVehicles</returns>
        ''' <remarks></remarks>
        Public Function SearchFiles(ByVal LaneNumber As String) _
        As TTListInfoVehicles
            Return MyBase.SearchFiles(LaneNumber)
        End Function

        ''' <summary>
        ''' Ricerca tutti i veicoli contenuti negli ACC ( MCTC 1.0 ) e i  
        ''' PRE ( MCTC 1.0 )
        ''' </summary>
        ''' <returns>Oggetto TTListInfoVehicles</returns>
        ''' <remarks></remarks>
        Public Function SearchFiles() As TTListInfoVehicles
            Return MyBase.SearchFiles()
        End Function

        ''' <summary>
        ''' Verifica la presenza del file di checksum e se necessario lo
        ''' carica
        ''' </summary>
        ''' <returns>True/False</returns>
        ''' <remarks></remarks>
        Protected Overrides Function CheckAndPrepareSearchData() As Boolean

            'Se il file di Check non serve allora esce con successo
            If PathFileCheckVar.Length = 0 Then
                ' Clearing the list here keeps values from an earlier check file from classifying
                ' vehicles in this search.
                PredefinedValues = Nothing
                Return True
            End If

            'Prende il file di check valido
            Dim FileCheckPath As String
            ' An empty result means no usable check file was found. The search then stops with
            ' ERR_CHECK_FILE.
            FileCheckPath = Utilities.SelectRightCheckFile(PathFileCheckVar, _
            ExtensionFile)

            'Controllo di co-esistenza dei file
            If FileCheckPath.Length = 0 Then
                ErrorObject.ErrorCode = TTErrorClass.enErrorCode.ERR_CHECK_FILE
                ErrorObject.TypeError = TTErrorClass.enErrorType.ERROR_TYPE
                Return False
            End If

            ' The selected path replaces the configured one, so later searches start from the
            ' selected file.
            PathFileCheckVar = FileCheckPath

            ' The '*' substitution applies only to the path that is opened. PathFileCheckVar keeps
            ' the unreplaced form.
            FileCheckPath = PathFileCheckVar.Replace("*"c, "a"c)
            Dim FileConfig As New TTConfigurationFile(FileCheckPath)
            ' If the check file can't be opened or read, PredefinedValues is left as it was and
            ' the method still returns True.
            If Not FileConfig.ContainsErrorsOrWarnings Then
                FileConfig.ReadFromFile()
                If Not FileConfig.ContainsErrorsOrWarnings Then

                    Dim StrUseDescValue As String
                    StrUseDescValue = _
                    FileConfig(PREDEFINEDVALUESSECTION, _
                        DESCRIZIONEVEICOLO)

                    If Not FileConfig.ContainsErrorsOrWarnings And _
                        StrUseDescValue.Length > 0 Then

                        ' For example, "A-B--C" gives the three values A, B and C. The list is
                        ' rebuilt, not merged with earlier values.
                        Dim Values As String() = StrUseDescValue.Split(New Char() {"-"c}, _
                        StringSplitOptions.RemoveEmptyEntries)
                        PredefinedValues = New StringCollection
                        For i As Integer = 0 To Values.Length - 1
                            PredefinedValues.Add(Values(i))
                        Next

                    End If

                End If
            End If

            ' Closed on every path once the object has been constructed.
            FileConfig.CloseFile()

            ' Operazione riuscita
            Return True
        End Function

        ''' <summary>
        ''' Ricerca i dati contenuti negli ACC ( MCTC 1.0 ) e i PRE 
        ''' ( MCTC 1.0 ) e li copia nell'elemento di tipo 
        ''' TTListInfoVehicles
        ''' </summary>
        ''' <param name="Files">Elenco dei file</param>
        ''' <param name="LaneNumber">Numero di corsia</param>
        ''' <returns>Oggetto TTListInfoVehicles</returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetVehiclesData(ByVal Files() As String, _
        ByVal LaneNumber As String) As TTListInfoVehicles
            Dim RefArray As New TTListInfoVehicles
            Dim RefObj As New TTVehicle
            Dim FileName As String

            'Cicla tutti i file prelevati nella cartella
            For Index As Integer = 0 To Files.Length - 1
                ' A new object is created for each file so that list entries don't share one
                ' instance. The object created at declaration is never added.
                RefObj = New [TTVehicle]
                FileName = Files(Index)
                RefObj.FileName = FileName
                Dim ExtensionValue As String = Path.GetExtension(FileName)
                Dim IsRightType As Boolean = True

                'Tipo di file in base all'estensione
                Select Case ExtensionValue.ToUpper
                    ' ToUpper lets the extension match in any letter case.
                    Case ".ACC"
                        RefObj.TypeMCTC = TTAccPreFile.enAccPreMCTCType.ACC_MCTC_1
                    Case ".PRE"
                        RefObj.TypeMCTC = TTAccPreFile.enAccPreMCTCType.PRE_MCTC_1
                    Case Else
                        IsRightType = False
                End Select

                'Controllo del nome del file
                If Not Utilities.VerifyMCTCFileName(FileName) Then IsRightType = False

                ' A file must pass both the extension check and the name check before it is
                ' opened. Rejected or unreadable files are skipped silently and never touch
                ' ErrorObject.
                Dim FileConfig As TTConfigurationFile = Nothing

                If IsRightType Then
                    'Gestione dell'errore in caso di file non trovato
                    FileConfig = New TTConfigurationFile(FileName)

                    If FileConfig.ContainsErrorsOrWarnings Then
                        IsRightType = False
                    End If

                End If

                'Procede con la lettura e il controllo del pacco        
                If IsRightType Then


                    FileConfig.ReadFromFileWithoutCheck()

                    If FileConfig.ContainsErrorsOrWarnings Then
                        IsRightType = False
                    End If
                End If

                'Valutazione della Linea
                If IsRightType Then

                    ' LaneNumber becomes Nothing when Linea is missing. That excludes the vehicle
                    ' only when a lane filter is active.
                    RefObj.LaneNumber = FileConfig.ContainsEntry(LINEA)

                End If

                ' The comparison is an exact string match, so "01" does not match "1". A "0" on
                ' either side acts as a wildcard: a file with lane 0 matches any request, and a
                ' request for lane 0 matches every file.
                If IsRightType AndAlso LaneNumber.Length > 0 Then
                    Dim LaneValue As String = RefObj.LaneNumber
                    If LaneValue Is Nothing Then
                        IsRightType = False
                    ElseIf String.Equals(LaneValue, LaneNumber) Or _
                        String.Equals(LaneValue, "0") Or _
                        String.Equals(LaneNumber, "0") Then
                        IsRightType = True
                        RefObj.LaneNumber = LaneValue
                    Else
                        IsRightType = False
                    End If
                End If


                'Valutazione della Descrizione e del Tipo di veicolo
                If IsRightType Then

                    Dim TypeValue As String = _
                         FileConfig.ContainsEntry(TIPOVEICOLO)

                    Dim FfValue As String = String.Empty

                    If Not TypeValue Is Nothing Then

                        'Se il veicolo è pesante allora prende:
                        '1)PESANTE
                        '2)Descrizione del veicolo
                        '3)Targa
                        '4)Data accettazione
                        '5)Esito revisione
                        If String.Equals(TypeValue, PESANTE) Then
                            ' A heavy vehicle keeps its description whether or not it appears in
                            ' PredefinedValues.
                            RefObj.Type = [TTVehicle].enVehicleType.HEAVY_VEHICLE
                            FfValue = FileConfig.ContainsEntry(DESCRIZIONEVEICOLO)
                            If FfValue Is Nothing Then FfValue = String.Empty
                        Else
                            'Altrimenti il tipo è il controllo della 
                            'descrizione del veicolo
                            'oppure "Non Usato"
                            FfValue = FileConfig.ContainsEntry(DESCRIZIONEVEICOLO)

                            If Not FfValue Is Nothing Then
                                ' Without a check file PredefinedValues is Nothing. The
                                ' description is still kept, but Type is not assigned here.
                                If Not PredefinedValues Is Nothing Then
                                    ' Contains is an exact, case-sensitive match. A listed
                                    ' description means a light vehicle; any other description
                                    ' means a motorbike.
                                    If PredefinedValues.Contains(FfValue) Then
                                        RefObj.Type = _
                                        [TTVehicle].enVehicleType.LIGHT_VEHICLE
                                    Else
                                        RefObj.Type = _
                                        [TTVehicle].enVehicleType.MOTORBIKE
                                    End If
                                End If
                            Else
                                ' A non-heavy vehicle with no description is marked UNUSED.
                                RefObj.Type = TTVehicle.enVehicleType.UNUSED
                                FfValue = String.Empty
                            End If
                        End If

                    Else
                        RefObj.Type = TTVehicle.enVehicleType.UNUSED
                        FfValue = String.Empty
                    End If

                    'Imposta la descrizione del veicolo
                    RefObj.DescriptionValue = FfValue

                    'Targa
                    FfValue = FileConfig.ContainsEntry(TARGA)
                    ' Missing fields become empty strings, never Nothing.
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.Plate = FfValue

                    'Data accettazione
                    FfValue = FileConfig.ContainsEntry(DATEACCETTAZIONE)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.AcceptaceDate = FfValue

                    'Nome proprietario
                    FfValue = FileConfig.ContainsEntry(NAMEOWNER)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.NameOwner = FfValue

                    'Esito revisione
                    FfValue = FileConfig.ContainsEntry(ESITOREVISIONE)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.ResultRevision = FfValue

                    'Questo campo non viene utilizzato dalla MCTC 1.0
                    RefObj.InternationalCategory = String.Empty

                End If

                ' Closed for every opened file, including files rejected by the lane or type
                ' checks.
                If Not FileConfig Is Nothing Then FileConfig.CloseFile()

                'Aggiunge l'elemento nella lista solo se il tipo è valido    
                If IsRightType Then
                    'Aggiunge l'entry all'elemento della lista
                    RefArray.Add(RefObj)
                End If

            Next Index

            Return RefArray
        End Function
#End Region

    End Class
#End Region

#Region "Class TTSearchAccPre2File"

    ''' <summary>
    ''' Classe che permette di ricercare i dati dei veicoli contenuti
    ''' negli AC2 e nei PR2
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> Public Class TTSearchAccPre2File
        Inherits TTSearchAccPreFile

#Region "Costanti"

        ''' <summary>
        ''' This format has no predefined description list. The vehicle type is read directly from
        ''' TipoVeicolo.
        ''' </summary>
        Private Const CATEGORIAINTERNAZIONALE As String = "CategoriaInternazionale"
        Private Const LINEA As String = "Linea"
        Private Const DESCRIZIONEVEICOLO As String = "DescrizioneVeicolo"
        Private Const TARGA As String = "Targa"
        Private Const TIPOVEICOLO As String = "TipoVeicolo"
        Private Const PESANTE As String = "PESANTE"
        Private Const LEGGERO As String = "LEGGERO"
        Private Const MOTOVEICOLO As String = "MOTOVEICOLO"
        Private Const ESITOREVISIONE As String = "EsitoRevisione"
        Private Const DATEACCETTAZIONE As String = "DataAccettazione"
        Private Const NAMEOWNER As String = "Nome"

#End Region

#Region "Metodi"

        'Eredita il costruttore
        Protected Sub New(ByVal FilePathValue As String, _
        ByVal PathFileCheck As String, ByVal Extension As String)
            MyBase.New(FilePathValue)
            PathFileCheckVar = PathFileCheck
            ExtensionFile = Extension
        End Sub

        ''' <summary>
        ''' Ricerca i veicoli contenuti negli AC2 e nei PR2
        ''' </summary>
        ''' <param name="LaneNumber">Numero di corsia</param>
        ''' <returns>Oggetto TTListInfoVehicles</returns>
        ''' <remarks></remarks>
        Public Function SearchFiles(ByVal LaneNumber As String) _
        As TTListInfoVehicles
            Return MyBase.SearchFiles(LaneNumber)
        End Function

        ''' <summary>
        ''' Ricerca tutti i veicoli contenuti negli AC2 e nei PR2
        ''' </summary>
        ''' <returns>Oggetto TTListInfoVehicles</returns>
        ''' <remarks></remarks>
        Public Function SearchFiles() As TTListInfoVehicles
            Return MyBase.SearchFiles()
        End Function


        'Verifica la presenza del file di checksum
        Protected Overrides Function CheckAndPrepareSearchData() As Boolean

            'Se il file di Check non serve allora esce con successo
            If PathFileCheckVar.Length = 0 Then
                PredefinedValues = Nothing
                Return True
            End If

            'Prende il file di check valido
            Dim FileCheckPath As String
            FileCheckPath = Utilities.SelectRightCheckFile(PathFileCheckVar, _
            ExtensionFile)

            'Controllo di co-esistenza dei file
            If FileCheckPath.Length = 0 Then
                ErrorObject.ErrorCode = TTErrorClass.enErrorCode.ERR_CHECK_FILE
                ErrorObject.TypeError = TTErrorClass.enErrorType.ERROR_TYPE
                Return False
            End If

            ' Only checks that a check file exists. Nothing is loaded from it, and
            ' PredefinedValues is not used by this format.
            PathFileCheckVar = FileCheckPath
            Return True
        End Function


        ''' <summary>
        ''' Ricerca i dati contenuti negli AC2 e nei PR2 e li copia 
        ''' nell'elemento di tipo TTListInfoVehicles
        ''' </summary>
        ''' <param name="Files">Elenco dei file</param>
        ''' <param name="LaneNumber">Numero di corsia</param>
        ''' <returns>Oggetto TTListInfoVehicles</returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetVehiclesData(ByVal Files() As String, _
        ByVal LaneNumber As String) As TTListInfoVehicles
            Dim RefArray As New TTListInfoVehicles
            Dim RefObj As New TTVehicle
            Dim FileName As String

            'Cicla tutti i file prelevati nella cartella
            For Index As Integer = 0 To Files.Length - 1
                RefObj = New [TTVehicle]
                FileName = Files(Index)
                RefObj.FileName = FileName

                Dim ExtensionValue As String = Path.GetExtension(FileName)

                Dim IsRightType As Boolean = True

                'Tipo di file in base all'estensione
                Select Case ExtensionValue.ToUpper
                    Case ".AC2"
                        RefObj.TypeMCTC = TTAccPreFile.enAccPreMCTCType.ACC_MCTC_2
                    Case ".PR2"
                        RefObj.TypeMCTC = TTAccPreFile.enAccPreMCTCType.PRE_MCTC_2
                    Case Else
                        IsRightType = False
                End Select

                'Controllo del nome del file
                If Not Utilities.VerifyMCTCFileName(FileName) Then IsRightType = False

                Dim FileConfig As TTConfigurationFile = Nothing

                If IsRightType Then
                    'Gestione dell'errore in caso di file non trovato
                    FileConfig = New TTConfigurationFile(FileName)

                    If FileConfig.ContainsErrorsOrWarnings Then
                        IsRightType = False
                    End If

                End If

                'Procede con la lettura e il controllo del pacco        
                If IsRightType Then


                    FileConfig.ReadFromFileWithoutCheck()

                    If FileConfig.ContainsErrorsOrWarnings Then
                        IsRightType = False
                    End If
                End If

                'Valutazione della Linea
                If IsRightType Then

                    RefObj.LaneNumber = FileConfig.ContainsEntry(LINEA)

                End If

                If IsRightType AndAlso LaneNumber.Length > 0 Then
                    Dim LaneValue As String = RefObj.LaneNumber
                    If LaneValue Is Nothing Then
                        IsRightType = False
                    ElseIf String.Equals(LaneValue, LaneNumber) Or _
                        String.Equals(LaneValue, "0") Or _
                        String.Equals(LaneNumber, "0") Then
                        IsRightType = True
                        RefObj.LaneNumber = LaneValue
                    Else
                        IsRightType = False
                    End If
                End If

                'Categoria internazionale
                If IsRightType Then

                    Dim FfValue As String = FileConfig.ContainsEntry(CATEGORIAINTERNAZIONALE)
                    If Not FfValue Is Nothing Then
                        ' InternationalCategory is left unassigned when missing, unlike the other
                        ' text fields, which default to empty.
                        RefObj.InternationalCategory = FfValue
                    End If

                End If

                'Tipo veicolo
                If IsRightType Then

                    Dim FfValue As String = FileConfig.ContainsEntry(TIPOVEICOLO)

                    If Not FfValue Is Nothing Then

                        ' An exact match is needed. Any other value, or a missing entry, gives
                        ' UNUSED.
                        Select Case FfValue
                            Case PESANTE
                                RefObj.Type = [TTVehicle].enVehicleType.HEAVY_VEHICLE
                            Case LEGGERO
                                RefObj.Type = [TTVehicle].enVehicleType.LIGHT_VEHICLE
                            Case MOTOVEICOLO
                                RefObj.Type = [TTVehicle].enVehicleType.MOTORBIKE
                            Case Else
                                RefObj.Type = [TTVehicle].enVehicleType.UNUSED
                        End Select
                    Else
                        RefObj.Type = TTVehicle.enVehicleType.UNUSED
                    End If
                End If

                If IsRightType Then

                    Dim FfValue As String = Nothing


                    'Descrizione veicolo
                    RefObj.DescriptionValue = FileConfig.ContainsEntry(DESCRIZIONEVEICOLO)
                    ' The description defaults to empty when missing, so it is never Nothing.
                    If RefObj.DescriptionValue Is Nothing Then RefObj.DescriptionValue = String.Empty

                    'Targa
                    FfValue = FileConfig.ContainsEntry(TARGA)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.Plate = FfValue

                    'Data accettazione
                    FfValue = FileConfig.ContainsEntry(DATEACCETTAZIONE)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.AcceptaceDate = FfValue

                    'Nome proprietario
                    FfValue = FileConfig.ContainsEntry(NAMEOWNER)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.NameOwner = FfValue

                    'Esito revisione
                    FfValue = FileConfig.ContainsEntry(ESITOREVISIONE)
                    If FfValue Is Nothing Then FfValue = String.Empty
                    RefObj.ResultRevision = FfValue

                End If

                If Not FileConfig Is Nothing Then FileConfig.CloseFile()

                'Aggiunge l'elemento nella lista solo se il tipo è valido    
                If IsRightType Then
                    'Aggiunge l'entry all'elemento della lista
                    RefArray.Add(RefObj)
                End If

            Next Index

            Return RefArray
        End Function

#End Region

    End Class
#End Region

#Region "Class TTSearchAc2File"
    ''' <summary>
    ''' Classe che consente di ricercare i veicoli negli AC2
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> Public Class TTSearchAc2File
        Inherits TTSearchAccPre2File

#Region "Costanti"

        Private Const EXTENSION As String = ".AC2"

#End Region

#Region "Metodi"

        ''' <summary>
        ''' With no check file, CheckAndPrepareSearchData returns at once and only the folder is
        ''' scanned.
        ''' </summary>
        Public Sub New(ByVal FilePathValue As String)
            MyBase.New(FilePathValue, String.Empty, EXTENSION)
            PredefinedValues = Nothing
            PathFileCheckVar = String.Empty
        End Sub

        Public Sub New(ByVal FilePathValue As String, ByVal PathFileCheck As String)
            MyBase.New(FilePathValue, PathFileCheck, EXTENSION)
        End Sub

#End Region

    End Class
#End Region


End Namespace
