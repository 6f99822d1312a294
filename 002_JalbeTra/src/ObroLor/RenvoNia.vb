Namespace ObroLor
''' <summary>Classe per la gestione delle linquee da implementare sui controlli della form</summary>
''' <remarks>I file di linguaggio hanno sempre estensione .tlf; nella prima riga deve essere presente anche 
''' un carattere # per poterlo distinguere dai conuini file di testo. 
''' Le istruzioni eventualmente presenti a riga 1 dopo # vengono ignorate.
''' </remarks>  
<CLSCompliant(True)> Public Class RenvoNia
    Private FileNameVar As String 'Nome del file attivo
    Private ErrorCodeVar As enErrorCode 'Ultimo errore verificatosi
    Private Messages As Collections.Specialized.NameValueCollection
    Private ExcludedControlsVar As Collections.Specialized.StringCollection 'Controlli esclusi dalla traduzione automatica

    ''' <summary>Costruttore della classe</summary>
    ''' <param name="FileName">Nome del file contenente le traduzioni; estensione .tlf</param>
    ''' <remarks> Il costruttore memorizza il contenuto del file in una NameValueCollections, quindi inizializza
    ''' la collezione sei controlli da escludere dall'implementazione automatica delle tradizioni</remarks>
    Public Sub New(ByVal FileName As String)
        'Inizializza le variabili
        FileNameVar = FileName
        Messages = New Collections.Specialized.NameValueCollection
        'Carica in memoria il file selezionato
        ReadFile()
        'Inizializza la collezione dei controlli da escludere
        ExcludedControlsVar = New Collections.Specialized.StringCollection
        ' Types listed here are left untranslated by TranslateForm, together with their children.
        ExcludedControlsVar.Add("TTHorizontalDisplay")
        ExcludedControlsVar.Add("TTHistogramDisplay")
        ExcludedControlsVar.Add("TTDisplayValue")
    End Sub

    ''' <summary>Ritorna il nome del file caricato in memoria</summary>
    Public ReadOnly Property NameFile() As String
        Get
            Return FileNameVar
        End Get
    End Property

    ''' <summary>Ritorna l'ultimo codice di errore verificatosi a seguito di una traduzione (OK=nessun errrore)</summary>
    Public ReadOnly Property ErrorCode() As enErrorCode
        Get
            Return ErrorCodeVar
        End Get
    End Property

    ''' <summary>propriety che ritorna la colllezione dei controlli da escludere dall'implementazione automatica
    ''' delle traduzioni</summary>
    Public Property ExcludedControls() As Collections.Specialized.StringCollection
        Get
            Return ExcludedControlsVar
        End Get
        Set(ByVal Value As Collections.Specialized.StringCollection)
            ExcludedControlsVar = Value
        End Set
    End Property


    ''' <summary>Legge il file indicato nella proprietà FileNameVar e lo carica in memoria</summary>
    Private Sub ReadFile()
        ' File format: lines end in CrLf and empty ones are dropped. After trimming, the ID is the
        ' text before the first space, and the message lies between the first double quote after
        ' it and the last quote on the line. 12 "Start "fast" cycle" stores ID 12 with Start
        ' "fast" cycle. Lines with no space or fewer than two quotes are skipped.
        Dim AllFile() As String 'Contiene l'intero file di traduzioni
        Dim OneLine() As String 'Contiene la singola linea del file
        Dim idx As Integer 'Indice dell'array in cui sono memorizzate le linee del file
        Dim idxString As Integer 'puntatore da usare durante la scansione delle singole stringhe
        Dim IDMess As String 'Identificativo del messaggio da memorizzare nel file
        Dim Messagges As String 'Contenuto del messaggio; di solito è tra apici
        Dim Text As String = Nothing 'testo intero da cui togliere righe vuote

        ErrorCodeVar = enErrorCode.OK
        'Verifica se il file è presente
        If IO.File.Exists(FileNameVar) = False Then
            ErrorCodeVar = enErrorCode.FILE_NOT_FOUND
            Exit Sub
        End If
        'Carica in memoria il file di traduzioni
        Dim sr As IO.StreamReader = Nothing
        Try
            'carica in memoria il file
            sr = New IO.StreamReader(FileNameVar)
            Text = sr.ReadToEnd()
            sr.Close()
        Catch e As SystemException
            'Errore durante il caricamento del file
            ErrorCodeVar = enErrorCode.ERR_READ_FILE
            If sr IsNot Nothing Then sr.Close()
            Exit Sub
        End Try
        'recupera le linee di testo (il separatore di linea è CrLf)
        OneLine = New String() {vbCrLf}
        ' Only CrLf splits lines, so a file with bare LF endings is read as a single entry.
        AllFile = Text.Split(OneLine, StringSplitOptions.RemoveEmptyEntries)
        'Scandisce il file e memorizza i record
        For idx = 0 To AllFile.Length - 1
            'Toglie gli spazi in inizio e fine stringa.
            AllFile(idx) = AllFile(idx).Trim()
            'ricerca il primo spazio dall'inizio
            idxString = AllFile(idx).IndexOf(" "c)
            If idxString > -1 Then
                'Ha trovato lo spazio che separa ID dal testo vero e proprio
                'L'ID del messaggio è a sinistra dello spazio
                IDMess = AllFile(idx).Substring(0, idxString)
                'le doppie virgolette dovrebbero individuare il messaggio
                Dim apice1 As Integer
                Dim apice2 As Integer
                apice1 = AllFile(idx).IndexOf("""", idxString) 'Ricerca il primo delimitatore
                apice2 = AllFile(idx).LastIndexOf("""") 'Ricerca dell'ultimo delimitatore
                If (apice1 > 0) And (apice2 > apice1) Then
                    ' Duplicate IDs are all kept, and NameValueCollection then returns them joined
                    ' with commas. Keys are case-insensitive by default.
                    Messages.Add(IDMess, AllFile(idx).Substring(apice1 + 1, apice2 - apice1 - 1))
                End If
            End If
        Next
    End Sub

    ''' <summary>Funzione ricorsiva che gestisce la lettura dei componenti da gestire per la traduzione</summary>
    Private Sub ReadAndCheckChildren(ByVal myControl As Windows.Forms.Control)
        'Verifica se il controllo viene escluso dall'esame
        If ExcludedControlsVar.Contains(TypeName(myControl)) Then Exit Sub
        'Verifica che il tag contenga un riferimento numerico a quanto inserito come proprietà
        Dim MsgNr As String = String.Empty
        ' Any non-empty Tag is used as the message ID. An unknown ID writes "Msg <ID> not found"
        ' into the control's Text.
        Dim OKNumber As Boolean = True
        If myControl.Tag Is Nothing Then
            OKNumber = False
        Else
            Try
                MsgNr = myControl.Tag.ToString
            Catch ex As System.SystemException
                OKNumber = False
            End Try
        End If
        If (OKNumber = True) AndAlso (MsgNr.Length > 0) Then
            'traduce e la assegna alle properietà del controllo in base al tipo
            myControl.Text = TranslateMessage(MsgNr)
        End If
        'Verifica ricorsivamente i figli
        If myControl.HasChildren Then
            Dim child As Windows.Forms.Control
            For Each child In myControl.Controls
                ReadAndCheckChildren(child)
            Next
        End If
    End Sub

    ''' <summary>Ritorna una messaggio dato il suo ID</summary>
    ''' <param name="ID">Identificativo del messaggio da ricercare</param>
    ''' <returns>String: Contenuto del messaggio; se la chiamata non va a buon fine,
    ''' viene impostata ErrorCode = ID_NOT_FOUND e ritornato "Msg IDxx not found"</returns>
    Public Function TranslateMessage(ByVal ID As String) As String
        ' Sets ErrorCode on every call, so it reflects only the last lookup.
        Dim ret As String = Messages(ID)
        If ret Is Nothing Then
            ErrorCodeVar = enErrorCode.ID_NOT_FOUND
            Return "Msg " & ID & " not found"
        Else
            ErrorCodeVar = enErrorCode.OK
            Return ret
        End If
    End Function

    ''' <summary>Provvede a tradurre tutti i controlli inseriti sulla form
    ''' Le proprietà che provvede a traduzione sono solo Text e Hint in base al tipo di controllo utilizzato
    ''' </summary>
    ''' <param name="MyForm">Form contenente i controlli da tradurre</param>
    ''' <remarks>E' necessario che il Tag del controllo contenga SOLO il numero di messaggio da ricercare,
    ''' senza alcun ulteriore costrutto. L'azzeramento del tag deve avvenire in fase di progettazione.</remarks>
    Public Sub TranslateForm(ByVal MyForm As Windows.Forms.Form)
        ' Walks the form depth first. Controls whose type name, without namespace, is in
        ' ExcludedControls are skipped along with all their children, and ExcludedControls must
        ' not be Nothing. ErrorCode reflects only the last control translated.
        ReadAndCheckChildren(MyForm)
    End Sub

    ''' <summary>Permette di caricare in memoria un nuovo file di traduzioni</summary>
    Public Sub ReloadMessages(ByVal NewFileName As String)
        ' Messages are cleared before reading, so a failed reload leaves no translations and every
        ' lookup returns the not-found text.
        Messages.Clear()
        FileNameVar = NewFileName
        ReadFile()
    End Sub

#Region " code description "
    ''' <summary>Codice di errore ritornato in ErrorCode dopo ogni chiamata ad una funzione di libreria
    ''' <list type="table">
    '''     <listheader>
    '''         <term>Value</term>
    '''         <description>Description</description>
    '''     </listheader>
    '''     <item>
    '''         <term>OK</term>
    '''         <description>No error has occurred.</description>
    '''     </item>
    '''     <item>
    '''         <term>FILE_NOT_FOUND</term>
    '''         <description>File not found</description>
    '''     </item>
    '''     <item>
    '''         <term>ERR_READ_FILE</term>
    '''         <description>Read error</description>
    '''     </item>
    '''     <item>
    '''         <term>ID_NOT_FOUND</term>
    '''         <description>ID of message not found</description>
    '''     </item>
    ''' </list>
    ''' </summary>
    Public Enum enErrorCode
        ''' <summary>No error has occurred</summary>
        OK = 0
        ''' <summary>File not found</summary>
        FILE_NOT_FOUND = 1
        ''' <summary>Read error</summary>
        ERR_READ_FILE = 2
        ''' <summary>ID of message not found</summary>
        ID_NOT_FOUND = 3
    End Enum
#End Region

End Class
End Namespace
