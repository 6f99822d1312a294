Imports System.IO
Imports System.Collections.Specialized
Imports JalbeTra.CyreZo.TTErrorClass

#If FRAMEWORK_QUAL Then
Imports ObraTixIng.TTIngClass
Imports Quality.QualityClass
#Else
Imports JalbeTra.TTIngClass
Imports JalbeTra.Quality.QualityClass
#End If
Namespace CyreZo
    '''<summary>
    ''' Classe generica per i MCTC e MoT
    '''</summary>
    <System.CLSCompliant(True)>
    Partial Public Class TTMCTCFile

        Inherits CyreZo

        '''<summary>
        ''' Macro che contiene la lunghezza massima del nome di un file (senza estensione)
        '''</summary>
        Private Const MAX_FILE_NAME_DIMENSION As Int32 = 8

        '****VARIABILI PRIVATE**

        '''<summary>
        ''' Nome del file da verificare (senza estensione)
        '''</summary>
        Protected CheckFileNameVar As String

        '''<summary>
        ''' File di check
        '''</summary>
        Private CheckFileVar As TTConfigurationFile

        '''<summary>
        ''' Nome del file mctc.ini
        '''</summary>
        Private FileMCTCNameVar As String = "c:\mctc\mctc.ini"

        '''<summary>
        ''' il file mctc.ini 
        '''</summary>
        Private FileMCTCVar As TTConfigurationFile

        '''<summary>
        ''' Percorso dove cercare i file speciali di check.
        ''' </summary>    
        Private SpecialFileCheckPathVar As String

        '''<summary>
        ''' Lista di configuration file speciali che vengono utilizzati per fare degli
        ''' special check
        ''' </summary>    
        Private ListCheckFileList As ListDictionary

        ''' <summary>
        ''' Collezione di array contenente la lista di optional entry contenute nel check file
        ''' </summary>
        Private OptionalEntryCollect As Dictionary(Of String, String)() = New Dictionary(Of String, String)() {}

        ''' <summary>
        ''' Collezione contenente gli optional section del check file
        ''' </summary>
        Private OptionalSectionsValue As StringCollection

        ''' <summary>
        ''' Impostazione delle Manual Entry 
        ''' </summary>       

        Private ManualEntriesVar As NameValueCollection = New NameValueCollection


        '''<summary>
        ''' se true allora è compilata la nota area
        '''</summary>
        Private isNoteEntryCompiledVar As Boolean

        '''<summary>
        ''' Codice d'errore
        '''</summary>
        Private CodeErroreVar As String = String.Empty

        '''<summary>
        ''' Se True allora riusciamo a massimizzare il controllo del file ( verifica MCTC/CheckFile/MoT )
        ''' </summary>    
        '''<remarks>NOTA: nei casi di files che non derivano da MCTC ( i.e. .codlocalita.dht ) la verifica parziale consiste
        ''' nel controllo della presenza degli Entry e dei relativi valori.
        ''' </remarks>
        Protected isPartialFile As Boolean

        '''<summary>
        ''' Data del file mctc_ini.val utilizzato nella compilazione del file mctc.ini
        '''</summary>
        Private DataProtocolMctcIni As String


        Private FileMctcType As enMctcType

        '''<summary>
        ''' Se True allora il file viene controllato con check file e check file result
        ''' </summary>    
        Private CheckForResultsVar As Boolean = True

        '''<summary>
        ''' Lunghezza massima della CheckSum Entry all'interno del file MCTC
        '''</summary>
        Public Shared MAXLEN_CHECKSUM_ENTRY As Integer = 236

        '''<summary>
        ''' Costanti previste dalla normativa (MINCT) per il codice antifalsificazione (Checksum)
        '''</summary>
        Public Const CODICEANTIFALSIFICAZIONEENTRY As String = "Checksum"


#Region " COSTANTI GENERALI SU TUTTI IL FILE "

        Private Const AC2 As String = ".ac2"

        Private Const DATILIBRETTOVEICOLO As String = "DatiLibrettoVeicolo"

        Private Const ASSERUOTASINGOLA As String = "AsseRuotaSingola"

        Private Const CATEGORIAINTERNAZIONALE As String = "CategoriaInternazionale"

        Private Const IDENTIFICAZIONEPROTOCOLLO As String = "IdentificazioneProtocollo"
        Private Const TIPOCOLLEGAMENTO As String = "TipoCollegamento"
        Private Const FOTOTARGA As String = "FotoTarga"

        Private Const DIMENSIONEORIGINALE As String = "DimensioneOriginale"
        Private Const CHECKSUMRS_CONTROL As String = "ChecksumRSControl"

        Private Const DATA As String = "Data"
        Private Const MCTC_INI_VAL As String = "MCTC_INI_VAL"
        Private Const DIR As String = "DIR"
        Private Const RETE As String = "RETE"
        Private Const RS_SENZA_ESITO As String = "RS SENZA ESITO"
        Private Const RS_CON_ESITO As String = "RS CON ESITO"
        Private Const ESTERNO As String = "ESTERNO"
        Private Const INTEGRATO As String = "INTEGRATO"


        Private Const MINUS As String = "MINUS"
        Private Const TRA As String = "TRA"
        Private Const OUT As String = "OUT"

        Private Const ABS_DIFF_MINORE_UGUALE As String = "ABS_DIFF_MINORE_UGUALE"

        Private Const ABS_DIFF_MAGGIORE As String = "ABS_DIFF_MAGGIORE"
        Private Const ABS_DIFF As String = "ABS_DIFF"
        Private Const DIFF As String = "DIFF"
        Private Const MEAN As String = "MEAN"




#End Region

#Region " COSTANTI PER LA FORMATTAZIONE DEI DATI "

        'che vuol dire: "A" una lettera dell'alfabeto o "B" una lettera dell'alfabeto oppure "C" una lettera dell'alfabeto ecc...
        Private Const RegexTypeValueString As String = "[ABCDEFGHKLMNOPQRSTUVWXYdty]{1}(,)"
        ''' <summary>
        ''' Five comma-separated fields: a 0/1 flag, one type letter, a 0/1 flag and two unsigned
        ''' integers, e.g. "1,A,0,10,2".
        ''' </summary>
        Private Const RegexCheckValueString As String = "^[01]{1}(,)[ABCDEFGHKLMNOPQRSTUVWXYdty]{1}(,)[01]{1}(,)[0-9]{1,}(,)[0-9]{1,}$"
        Private Const RegexDateValueString As String = "^(?:(?:31()(?:0[13578]|1[02]))\1|(?:(?:29|30)()(?:0[13-9]|1[0-2])\2))(?:1[9]\d{2}|2[01]\d{2})$|^(?:0[1-9]|1\d|2[0-8])()(?:(?:0[1-9])|(?:1[0-2]))\3(?:1[9]\d{2}|2[01]\d{2})$|^(?:29()02\4(?:(?:1[9]|2[01])(?:0[48]|[2468][048]|[13579][26])|2000))$"

        'Il testo che va incluso tra il primo "^" e l'ultimo "$" è come se fosse una regola unica che rappresenta 
        '(per convenzione GENERICO e che rappresenta qualunque data nel seguente formato DDMMYYYY che vada da 1 gennaio 1900 al 31 dicembre 2199
        '(il formato DDMMYYYY deve rispettare che il 31 vada solo nei mesi singoli e cioè gennaio,marzo,maggio,luglio,agosto,ottobre,dicembre; mentre
        ' il 30 va escluso dal mese di febbraio; sempre per il mese di febbraio il 29 è ammesso solo per gli anni bisestili)
        '(l'anno bisestile è qualunque anno che è divisibile per 4 e non per 100 e per 400)

        Private Const RegexHourValueString As String = "^([0-1][0-9]|[2][0-3])([0-5][0-9])([0-5][0-9])$"
        ''' <summary>
        ''' A four-digit year from 1900 to 2199, the same range as the date pattern.
        ''' </summary>
        Private Const RegexYearValueString As String = "^(?:1[9]\d{2}|2[0,1]\d{2})$"

        'che vuol dire: "A" una lettera alfanumerica o "B" una lettera alfanumerica oppure "C" una lettera alfanumerica ecc...
        Private Const RegexFTypeValueStringWithoutDimension As String = "^[a-zA-Z0-9\x20\,'/.+()&\-àéèìòù]"
        Private Const RegexCharValueStringWithoutDimension As String = "^[A-Z]"

        Private Const RegexMTypeValueStringWithoutDimension As String = "^[0-9]"
        'testo che inizia solo con una 'S' o una 'N' (e nessuna altra parola se prima dell'accettazione della S o della N esiste un altro testo);
        Private Const RegexLogicValueString As String = "^[SN]$"
        'testo che inizia escusivamente con una 'S' o una 'N' (e nessuna altra parola se prima dell'accettazione della S o della N esiste un altro testo);
        'inoltre tale regola 'SN' va ripetuta almeno 1 volta
        Private Const RegexLogicValueStringWithoutDimension As String = "^[SN]{1,"
        Private Const RegexLogicValueStringWithDimension As String = "^[SN]"
        'testo che inizia solo con un '0' o un '1' (e nessuna altra parola se prima dell'accettazione del carattere '0' o '1' esiste un altro testo);
        Private Const RegexLogicBinaryValueString As String = "^[01]$"
        'testo che inizia escusivamente con un '0' o un '1' (e nessuna altra parola se prima dell'accettazione dei caratteri '0' e '1' esiste 
        'un altro testo); inoltre tale regola '01' va ripetuta almeno 1 volta
        Private Const RegexLogicBinaryValueStringWithoutDimension As String = "^[01]{1,"

        ''' <summary>
        ''' Prefix only: patterns ending in an open "{n," quantifier still need a maximum length and
        ''' closing text. T values need at least four letters or digits.
        ''' </summary>
        Private Const RegexTTypeValueStringWithoutDimension As String = "^[a-zA-Z0-9]{4,"
        Private Const RegexTTypeValueStringWithDimension As String = "^[a-zA-Z0-9]"
        ''' <summary>
        ''' U values are a lone '%' or at least four letters, digits or '%'. This text leaves the
        ''' group and the quantifier open.
        ''' </summary>
        Private Const RegexUTypeValueStringWithoutDimension As String = "^(?:[%]|[a-zA-Z0-9%]{4,"

        'testo che ammette solo un carattere e che deve essere una 'R', una 'I', una 'A' o una 'E' (e nessuna altra parola);
        Private Const RegexETypeValueString As String = "^[RIAE]$"
        Private Const RegexRTypeValueString As String = "^[RIN]$" 'ammette solo i caratteri 'R' o 'I' o 'N' escusivamente 'Rete' o 'Integrato o 'N' e nessuna altra parola.


        ''' <summary>
        ''' "-[=]" is .NET character class subtraction, which removes '=' from the allowed set.
        ''' </summary>
        Private Const RegexStringValueStringWithoutDimension As String = "^[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178-[=]]{1," 'che vuol dire: "A" uno o piu' caratteri del carattere alfanumerico all'esclusione del carattere '=' 
        Private Const RegexNumberValueStringWithoutDimension As String = "^\d{1,"

        ''' <summary>
        ''' Middle fragment that sits between the integer-digit count and the decimal-digit count of
        ''' a decimal pattern, with a dot between the two digit runs.
        ''' </summary>
        Private Const RegexDecimalValueStringWithoutDimension As String = "}\.\d{" 'che corrisponde ad una stringa che ha numeri prima del punto e dopo il punto e che va ripetuta almeno 1 volta


        Private RegexStringForChecksum As String = "^[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,50}$" 'che vuol dire: "A" uno o piu' caratteri del carattere alfanumerico solo per 50 caratteri (e solo 50 per poter far funzionare il modulo rsa).

        Private Const RegexModuloRsaString As String = "^[a-zA-Z0-9=+/]"

#End Region

#Region " COSTANTI GESTIONE OPTIONAL SECTION - PREDEFINEDMCTCVALUES - SPECIALCHECKFILE - SPECIALPOSITIONENTRY - NUMEROCOSTANTI - C "

        Private Const LISTOFSECTIONS As String = "ListOfSection"
        Private Const PREDEFINEDVALUES As String = "PredefinedValues"
        Private Const OPTIONALSECTION As String = "OptionalSection"

        Private Const OPTIONALENTRY As String = "OptionalEntry"
        Private Const PREDEFINEDMCTCVALUES As String = "PredefinedMCTCValues"

        Private Const SPECIALCHECKFILES As String = "SpecialCheckFiles"
        Private Const PREDEFINEDSPECIALVALUES As String = "PredefinedSpecialValues"

        Private Const SPECIALPOSITIONENTRY As String = "SpecialPositionEntry"
        Private Const NUMEROCOSTANTI As String = "NumeroCostanti"
        Private Const COSTANTE As String = "C"

        '**Costanti per gestire la sezione SpecialChecks
        Private Const SPECIALCHECKS As String = "SpecialChecks"

        Private Const SPECIALCHECKSRESULT As String = "SpecialChecksResult"

        '**Costanti per la gestione delle varie istruzioni condizionali
        Private Const TODAY_CHECK As String = "TODAY"
        Private Const MAGGIORE_TODAY As String = "MAGGIORE_TODAY"
        Private Const EMPTY_OR_TODAY As String = "EMPTY_OR_TODAY"
        Private Const MINORE_TODAY As String = "MINORE_TODAY"
        Private Const MINORE_UGUALE_TODAY As String = "MINORE_UGUALE_TODAY"
        Private Const MINORE_UGUALE_NOW As String = "MINORE_UGUALE_NOW"
        Private Const MAGGIORE_UGUALE_TODAY As String = "MAGGIORE_UGUALE_TODAY"
        Private Const END_MONTH_MAGGIORE_UGUALE_TODAY As String = "END_MONTH_MAGGIORE_UGUALE_TODAY"
        Private Const MINORE_UGUALE_ONE_YEAR_FROM_TODAY As String = "MINORE_UGUALE_ONE_YEAR_FROM_TODAY"
        Private Const UGUALE_FILE_AC2 As String = "UGUALE_FILE_AC2"
        Private Const SUBSTRING_UGUALE As String = "SUBSTRING_UGUALE"
        Private Const SUBSTRING As String = "SUBSTRING"
        Private Const INIZIO_UGUALE As String = "INIZIO_UGUALE"
        Private Const INIZIO_DIVERSO As String = "INIZIO_DIVERSO"
        Private Const UGUALE As String = "UGUALE"
        Private Const MAGGIORE As String = "MAGGIORE"
        Private Const MINORE As String = "MINORE"
        Private Const DATA_MAGGIORE As String = "DATA_MAGGIORE"
        Private Const DATA_MINORE As String = "DATA_MINORE"
        Private Const DIVERSO As String = "DIVERSO"
        Private Const _AND As String = "AND"
        Private Const NOT_AND As String = "NOT_AND"
        Private Const PRESENTE As String = "PRESENTE"
        Private Const ASSENTE As String = "ASSENTE"
        Private Const OBB_ASSECON1RUOTA As String = "OBB_ASSECON1RUOTA"
        Private Const OBB_ASSECON2RUOTE As String = "OBB_ASSECON2RUOTE"
        Private Const VUOTO_ASSECON1RUOTA As String = "VUOTO_ASSECON1RUOTA"
        Private Const VUOTO_ASSECON2RUOTE As String = "VUOTO_ASSECON2RUOTE"
        Private Const MAGGIORE_UGUALE As String = "MAGGIORE_UGUALE"
        Private Const MINORE_UGUALE As String = "MINORE_UGUALE"
        Private Const STRUMENTALE As String = "STRUMENTALE"
        Private Const MANUALE As String = "MANUALE"
        Private Const OBBLIGATORIO As String = "OBBLIGATORIO"
        Private Const VUOTO As String = "VUOTO"
        Private Const LUNGHEZZA_MINORE As String = "LUNGHEZZA_MINORE"
        Private Const LUNGHEZZA_MAGGIORE As String = "LUNGHEZZA_MAGGIORE"
        Private Const LUNGHEZZA_UGUALE As String = "LUNGHEZZA_UGUALE"
        Private Const LUNGHEZZA_DIVERSA As String = "LUNGHEZZA_DIVERSA"
        Private Const [CONFRONTO] As String = "CONFRONTO"

        Private Const DIVERSO_CON_CHAR_SPECIALE As String = "DIVERSO_CON_CHAR_SPECIALE"
        Private Const UGUALE_CON_CHAR_SPECIALE As String = "UGUALE_CON_CHAR_SPECIALE"
        Private Const DIVERSO_CON_CHAR_SPECIALE_2 As String = "DIVERSO_CON_CHAR_SPECIALE_2"
        Private Const UGUALE_CON_CHAR_SPECIALE_2 As String = "UGUALE_CON_CHAR_SPECIALE_2"


#End Region


#Region " COSTANTI PER GESTIONE DEL FILE MCTC.INI "

        Private Const SEZIONEMCTC As String = "SEZIONEMCTC"
        Private Const CHECKSUMENTRY As String = "CheckSum"
        Private Const CODERROREENTRY As String = "CodErrore"
        Private Const LAST As String = "LAST"
        Private Const NOTE As String = "Note"


#End Region

        '**COSTRUTTORI 
        Protected Sub New(ByVal FileName As String)
            MyBase.New(FileName)

            ' Every overload reaches this constructor, so spaces are disallowed for all MCTC
            ' files.
            AreSpacesPermitted = False

            ' FileName must not be Nothing. Special check files default to the folder of the
            ' verified file, and SpecialFileCheckPath can replace it.
            If FileName.Length > 0 Then
                'mi ricavo il path
                SpecialFileCheckPathVar = Path.GetDirectoryName(FileName)
            Else
                SpecialFileCheckPathVar = String.Empty
            End If
            TypeFile = enTypeFile.MCTC
        End Sub

        '***********************************
        '''<summary>
        ''' Costruttore con i parametri necessari specificati.
        ''' </summary>   
        ''' <param name="FileName">Nome file Mctc.</param>
        ''' <param name="CheckFileName">Nome del relativo Check File.</param>
        '***********************************
        Protected Sub New(ByVal FileName As String, ByVal CheckFileName As String)
            Me.New(FileName)
            CheckForResultsVar = True
            ' The check file name supplies the extension compared with the file's in
            ' VerifyFileWithModel, and the path used in error reports.
            CheckFileNameVar = CheckFileName
        End Sub

        '***********************************
        '''<summary>
        ''' Costruttore con i parametri necessari specificati.
        ''' </summary>   
        ''' <param name="FileName">Nome file Mctc.</param>
        ''' <param name="CheckFileName">Nome del relativo Check File.</param>
        ''' <param name="PathMCTCFile">path del file MCTC.ini.</param>
        '***********************************
        Protected Sub New(ByVal FileName As String, ByVal CheckFileName As String, ByVal PathMCTCFile As String)
            Me.New(FileName, CheckFileName)
            CheckForResultsVar = True
            ' Replaces the default mctc.ini path.
            FileMCTCNameVar = PathMCTCFile
        End Sub

        '***METODI PROTETTI***
        '''<summary>
        ''' Dato il nome del file con la sua estensione restituisce True se corrisponde all'estensione  
        ''' </summary>       

        Protected Function VerifyExtensionFile(ByVal ExtensionFile As String) As Boolean

            Dim Extension As String = String.Empty
            Try
                ' Path.GetExtension throws on invalid path characters, and that case is reported
                ' as ERR_FILE_NAME rather than as a format error.
                Extension = Path.GetExtension(Me.FileName)
            Catch ExceAsSoluteFileName As System.SystemException
                Me.AddErrorToList(enErrorCode.ERR_FILE_NAME, enErrorType.ERROR_TYPE)
                Return False
            End Try


            ' The compared extension includes the leading dot and ignores case, so ExtensionFile
            ' must look like ".ac2". A file with no extension gives an empty string and fails as
            ' ERR_FILE_FORMAT.
            If Not String.Equals(Extension, ExtensionFile, StringComparison.OrdinalIgnoreCase) Then
                Me.AddErrorToList(enErrorCode.ERR_FILE_FORMAT, enErrorType.ERROR_TYPE)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Shadows hides rather than overrides: a call through a CyreZo reference reaches the
        ''' base member, not this one.
        ''' </summary>
        Protected Shadows Function GetSections() As StringCollection
            Return MyBase.GetSections()
        End Function


        Protected Shadows Sub WriteToFile()
            MyBase.WriteToFile()
        End Sub

        ''' <summary>
        ''' Because this Shadows the base member, a call through a CyreZo reference runs only the
        ''' base CloseFile. In that case the check file stays open and its name is kept.
        ''' </summary>
        Protected Shadows Sub CloseFile()
            'Reimplementatione della funzione parente per mettere stringa nulla
            MyBase.CloseFile()
            ' Error reports pass Path.GetFullPath(CheckFileNameVar), which throws on this empty
            ' name, so any such report must come before CloseFile.
            Me.CheckFileNameVar = String.Empty
            If Not CheckFileVar Is Nothing Then
                CheckFileVar.CloseFile()
            End If
        End Sub

        Protected Sub WriteToFileAndClose()
            ' Writing comes first because CloseFile also closes the check file and clears its
            ' name.
            Me.WriteToFile()
            Me.CloseFile()
        End Sub

        '''<summary>
        ''' Metodo che gestisce le varie istruzioni condizionali per l'utilizzo delle 'Checks' 
        ''' o dei 'CheckResults' 
        ''' </summary>       
        Protected Function VerifyFileWithSpecialChecks(ByVal areChecksForResult As Boolean) As Boolean
            ' Precondition: ListCheckFileList must already be set, as VerifyFileWithModel does,
            ' because every failure path closes its files. Returns False as soon as the check file
            ' reports an error, after closing the special files and mctc.ini. Each rule is read
            ' and checked before it runs, so a bad rule stops the rest.
            Dim SezioneCondizioniString As String

            If areChecksForResult = True Then
                SezioneCondizioniString = SPECIALCHECKSRESULT
            Else
                SezioneCondizioniString = SPECIALCHECKS
            End If

            '**SpecialChecks 
            Dim specialCheck As StringCollection = CheckFile.Item(SezioneCondizioniString)

            If CheckFile.ContainsErrorsOrWarnings Then
                ' A lone ERR_SECTION_NOT_FOUND, meaning the section is absent from the check file,
                ' is not reported as ERR_CHECK_FILE; any other error, or more than one, is. Or
                ' evaluates both sides, so ErrorsList(0) is read even when Count is above 1.
                If CheckFile.ErrorsList.Count > 1 Or
                    CheckFile.ErrorsList(0).ErrorCode <> enErrorCode.ERR_SECTION_NOT_FOUND Then
                    AddErrorToList(CheckFile.ErrorsList(0).SectionName, CheckFile.ErrorsList(0).EntryName, CheckFile.ErrorsList(0).NumberLine, enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE, Path.GetFullPath(CheckFileNameVar))

                    CloseSpecialFilesAndMctcIni()

                    Return False
                End If
                Return True
            Else
                For j As Int32 = 0 To specialCheck.Count - 1
                    Dim key As String = specialCheck(j)
                    Dim Q2_Entry As String = CheckFile(SezioneCondizioniString, key)
                    If CheckFile.ContainsErrorsOrWarnings Then
                        AddErrorToList(CheckFile.ErrorsList(0).SectionName, CheckFile.ErrorsList(0).EntryName, CheckFile.ErrorsList(0).NumberLine,
                                       enErrorCode.ERR_CHECK_FILE, enErrorType.ERROR_TYPE, Path.GetFullPath(CheckFileNameVar))
                        CloseSpecialFilesAndMctcIni()
                        Return False
                    End If
                    ' Each rule is the value of one entry of the section, run in entry order.
                    Me.VerifySpecialChecks(Q2_Entry, areChecksForResult)
                Next
                Return True
            End If
        End Function


        ''' <summary>
        ''' Checks run in a fixed order: file name and check-file extension, then section and entry
        ''' presence (or the IMM path), then the mctc.ini load and value formats. After that come
        ''' the CodErrore stop and the promotion of temporary errors. Special checks run only when
        ''' no errors remain.
        ''' </summary>
        Protected Sub VerifyFileWithModel(ByVal WithMctc_ini As Boolean, ByVal MyFileMctcType As enMctcType)


            'corrispondente al variante/versione (VV) del file mctc.ini
            Dim nomeNumeroVariante As String
            Dim nomeNumeroVariante_MCTC_INI_VAL As String
            Dim a As Int32
            Dim SectionName As String
            ' in MyFileMctcType passato per parametro è specificato il tipo di File (.MCTC - .MCTS - .MOT) che si sta verificando
            FileMctcType = MyFileMctcType

            ' Partial files skip the name and extension checks here, and the special checks later.
            If Me.isPartialFile = False Then

                'dapprima verifichiamo il nome del file mctc con estensione
                If Not Utilities.VerifyMCTCFileName(FileName) Then
                    AddErrorToList(enErrorCode.ERR_FILE_NAME, enErrorType.ERROR_TYPE, Me.FileName)
                    Return
                Else
                    'dobbiamo verificare l'estensione SOLO MOT o MCTC poiche l'estensione 
                    'del check file deve essere quella uguale per il file mctc ma seguita dal
                    'carattere '2' 
                    nomeNumeroVariante = Path.GetExtension(FileName)
                    nomeNumeroVariante_MCTC_INI_VAL = Path.GetExtension(CheckFileNameVar)
                    ' Equal extensions pass, ignoring case. Otherwise the check file's extension
                    ' must be exactly the file's extension followed by "2", compared with case,
                    ' e.g. ".MOT" with ".MOT2" or ".MCTC" with ".MCTC2".
                    If Not String.Equals(nomeNumeroVariante.ToUpper(), nomeNumeroVariante_MCTC_INI_VAL.ToUpper()) Then
                        If (nomeNumeroVariante.Length + 1) <> nomeNumeroVariante_MCTC_INI_VAL.Length OrElse
                            Not String.Equals((nomeNumeroVariante + "2"), nomeNumeroVariante_MCTC_INI_VAL) Then
                            Me.AddErrorToList(enErrorCode.ERR_FILE_CHECK_NAME, enErrorType.ERROR_TYPE, Path.GetFullPath(CheckFileNameVar))
                            Return
                        End If
                    End If
                End If
            End If

            ' The upper-cased full name is tested, so any name ending in "imm", in any case, takes
            ' this path. This path skips the presence check, the mctc.ini load and the value
            ' format pass.
            If Me.FileName.ToUpper.EndsWith("IMM") Then
                'creaiamo la lista con i data coinvolti nel pricing
                ListCheckFileList = New ListDictionary
                Me.GetSpecialCheckFiles()
                Me.VerifyFileImm()
            Else
                'verifichiamo la presenza di tutte le sezioni e di tutte le entry di ogni sezione
                'questa subroutine inoltre aggiungerà tutti gli optional section trovati nel check file
                '(nella variabile OptionalSectionsValue)
                'e aggiungerà anche le optional entry trovati in tutto il check file
                '(nella variabile OptionalEntryCollect)
                Me.VerifyPresenceAllSectionsAndEntries()

                'verifichiamo se il livello di errore dopo il controllo della presenza di ogni sezione e di ogni entry è valido in caso
                'che il controllo totale non vada a buon fine
                Me.ContainsErrorsOrWarnings()


                ' mctc.ini is loaded only when requested, and only when no instance is held or the
                ' held one is marked isUnsedFile, so an open instance is reused across calls. Its
                ' IdentificazioneProtocollo Data value is kept in DataProtocolMctcIni.
                If FileMCTCVar Is Nothing OrElse FileMCTC.isUnsedFile Then
                    'aggiungo il file mctc.ini come Configuration File 
                    If WithMctc_ini Then
                        FileMCTCVar = New TTConfigurationFile(FileMCTCNameVar)

                        ' Errors on opening and on reading are both reported as ERR_MCTC_INI_FILE
                        ' and stop the verification.
                        If FileMCTCVar.ContainsErrorsOrWarnings() Then
                            AddErrorToList(enErrorCode.ERR_MCTC_INI_FILE, enErrorType.ERROR_TYPE, Path.GetFullPath(FileMCTCVar.FileName))
                            Return
                        Else
                            FileMCTCVar.ReadFromFile()
                            If FileMCTCVar.ContainsErrorsOrWarnings() Then
                                AddErrorToList(enErrorCode.ERR_MCTC_INI_FILE, enErrorType.ERROR_TYPE, Path.GetFullPath(FileMCTCVar.FileName))
                                FileMCTCVar.CloseFile()
                                Return
                            End If
                            Me.DataProtocolMctcIni = FileMCTCVar.Item(IDENTIFICAZIONEPROTOCOLLO, DATA)
                        End If
                    End If
                End If

                'Creiamo la list dei di data coinvolti nel pricing
                ListCheckFileList = New ListDictionary

                'controliamo la presenza di speciali file di check ( solo per l'MCTC ) 
                Me.GetSpecialCheckFiles()

                'verifichiamo tutte i valori di ogni singola entry 
                Me.VerifyAllValuesFormat()
            End If

            'se troviamo un codice di errore diverso da spazio
            'non andiamo in alcun caso avanti con il check di tutti i dati
            'il prlblema detraminerà nel pricing la presenza di un dialogo
            'con info sullo stato del file e verrà settato l'errore
            'in console 
            For Each SectionName In GetSections()
                ' The first section with a non-empty CodErrore stops everything. Its value is kept
                ' for the CodeErrore property, and the open files are closed before returning.
                If Me.Item(SectionName).Contains(CODERROREENTRY) AndAlso Me.Item(SectionName, CODERROREENTRY).Length > 0 Then
                    Me.CodeErroreVar = Me.Item(SectionName, CODERROREENTRY)
                    AddErrorToList(enErrorCode.CODERRORE_NOT_EMPTY, enErrorType.ERROR_TYPE, Path.GetFullPath(Me.FileName))
                    CloseSpecialFilesAndMctcIni()

                    'Non posso andare avanti con il 
                    'il check di tutti i dati
                    Return
                End If
            Next

            'viene utilizzato per i file che non sono MCTC
            Dim EntryNote As String

            ' ContainsEntry gives Nothing when Note is absent. Only a non-empty Note sets
            ' isNoteEntryCompiled.
            EntryNote = Me.ContainsEntry(NOTE)
            If EntryNote IsNot Nothing AndAlso EntryNote.Length > 0 Then
                Me.isNoteEntryCompiled = True
            Else
                Me.isNoteEntryCompiled = False
            End If

            If Me.ContainsTempErrorsOrTempWarnings Then
                ' Temporary errors and warnings become final here, after every format check and
                ' before the test below, so they stop the special checks.
                For a = 0 To Me.ErrorsList.Count - 1
                    If Me.ErrorsList(a).TypeError = enErrorType.TEMP_ERROR_TYPE Or
                        Me.ErrorsList(a).TypeError = enErrorType.TEMP_WARNING_TYPE Then
                        If Me.ErrorsList(a).TypeError = enErrorType.TEMP_ERROR_TYPE Then
                            Me.ErrorsList(a).TypeError = enErrorType.ERROR_TYPE
                        End If
                        If Me.ErrorsList(a).TypeError = enErrorType.TEMP_WARNING_TYPE Then
                            Me.ErrorsList(a).TypeError = enErrorType.WARNING_TYPE
                        End If
                    End If
                Next
            End If

            'verifichiamo il livello di errori se dopo il controllo dei valori numerici
            'riga per riga
            If Me.ContainsErrorsOrWarnings() Then
                CloseSpecialFilesAndMctcIni()
                Return
            End If

            If Me.isPartialFile = False Then

                ' Special checks run before result checks, and a failure of the first skips the
                ' second. CheckForResultsVar is True unless changed through CheckForResults.
                If Not Me.VerifyFileWithSpecialChecks(False) Then Return
                If Me.CheckForResultsVar Then
                    If Not Me.VerifyFileWithSpecialChecks(True) Then Return
                End If

            End If

            CloseSpecialFilesAndMctcIni()

        End Sub

        ''' <summary>
        ''' Closes every special check file and mctc.ini. With no special files, Count - 1 is -1,
        ''' which gives an empty array, and the loop does nothing. Keys are copied first so the
        ''' dictionary is not enumerated while its files are closed; every value must be a
        ''' TTMCTCFile, or the CType throws.
        ''' </summary>
        Private Sub CloseSpecialFilesAndMctcIni()
            Dim lista(ListCheckFileList.Count - 1) As String

            'prendiamo tutti i file aperti
            ListCheckFileList.Keys.CopyTo(lista, 0)

            For i As Int32 = 0 To lista.Length - 1
                CType(Me.ListCheckFileList.Item(lista(i)), TTMCTCFile).CloseFile()
            Next
            If FileMCTCVar IsNot Nothing Then
                'chiudiamo il file mctc 
                FileMCTCVar.CloseFile()
            End If
        End Sub

#Region "PROPRIETA'"

        '''<summary>
        ''' File di check
        '''</summary>
        Public Property CheckFile() As TTConfigurationFile
            Get
                Return CheckFileVar
            End Get
            Set(ByVal value As TTConfigurationFile)
                CheckFileVar = value
                ' Setting Nothing throws here. The setter keeps CheckFileNameVar in step with the
                ' check file, which the extension check and the error paths read.
                CheckFileNameVar = CheckFileVar.FileName
            End Set
        End Property


        Protected Property FileMCTCName() As String
            Get
                Return FileMCTCNameVar
            End Get

            Set(ByVal Value As String)
                FileMCTCNameVar = Value
            End Set
        End Property

        Protected Property FileMCTC() As TTConfigurationFile
            Get
                Return FileMCTCVar
            End Get

            Set(ByVal Value As TTConfigurationFile)
                FileMCTCVar = Value
            End Set
        End Property

        '''<summary>
        ''' Percorso dove cercare i file speciali di check.
        ''' </summary>       

        Public Property SpecialFileCheckPath() As String
            Get
                Return SpecialFileCheckPathVar
            End Get
            Set(ByVal value As String)
                SpecialFileCheckPathVar = value
            End Set
        End Property

        '''<summary>
        ''' Impostazione delle Manual Entry 
        ''' </summary>       

        Public Property ManualEntries() As NameValueCollection
            Get
                Return ManualEntriesVar
            End Get
            Set(ByVal value As NameValueCollection)
                ManualEntriesVar = value
            End Set
        End Property


        '''<summary>
        ''' se true allora è compilata la nota area
        '''</summary>
        Public Property isNoteEntryCompiled() As Boolean
            Get
                Return isNoteEntryCompiledVar
            End Get
            Set(ByVal Value As Boolean)
                isNoteEntryCompiledVar = Value
            End Set
        End Property


        '''<summary>
        ''' codice di errore
        '''</summary>
        Public ReadOnly Property CodeErrore() As String
            Get
                Return CodeErroreVar
            End Get
        End Property


        '''<summary>
        ''' Se True allora il file viene controllato con check file e check file result
        ''' </summary>    
        Public Property CheckForResults() As Boolean
            Get
                Return CheckForResultsVar
            End Get
            Set(ByVal value As Boolean)
                CheckForResultsVar = value
            End Set
        End Property


#End Region

        '''<summary>
        ''' controllo delle sezioni e delle entry presenti 
        ''' </summary>    
        Private Sub VerifyPresenceAllSectionsAndEntries()

            Dim CheckFileSections As StringCollection

            Dim CheckFileEntries As StringCollection
            Dim CheckFileSects As StringCollection
            CheckFileSections = Me.GetSections
            CheckFileSects = CheckFile.GetSections


            'inizializziamo se non istanziata l'optional section
            If Me.OptionalSectionsValue Is Nothing Then
                Me.OptionalSectionsValue = New StringCollection
            Else
                Me.OptionalSectionsValue.Clear()
            End If

            ' When the check file has an OptionalSection, its collection replaces the empty one,
            ' so the Contains test below never runs on Nothing.
            If CheckFile.ContainsKey(OPTIONALSECTION) Then
                Me.OptionalSectionsValue = CheckFile.Item(OPTIONALSECTION)
            End If

            'aggiungiamo prima tutte le optional entry di tutto il check file
            'pulisco ogni volta l'elenco delle optional entry, se isPartialFile in quanto è possibile che ce ne siano altre per ogni file
            Me.OptionalEntryCollect = New Dictionary(Of String, String)() {}
            If CheckFile.ContainsKey(OPTIONALENTRY) Then
                Dim CheckFileEntriesString As New StringCollection
                CheckFileEntriesString = CheckFile(OPTIONALENTRY)
                Dim separatore(0) As Char
                For s As Int32 = 0 To CheckFileEntriesString.Count - 1

                    'ora leggiamo il valore dell'optional entry
                    separatore(0) = "-"c
                    Dim separazione() As String

                    'preleviamo il valore successivo al separatore
                    separazione = CheckFile(OPTIONALENTRY, CheckFileEntriesString(s)).Split(separatore, StringSplitOptions.RemoveEmptyEntries)

                    If separazione.Length >= 2 Then
                        Dim OptionalEntry As String = separazione(0)

                        'è previsto che in definitiva si circonda un'optional entry che abbia un nome tale da contenere "_TO_"
                        If separazione(1).ToUpper().IndexOf("_TO_") <> -1 Then

                            'la prima è la sezione e dopo il trattino l'entry optional 
                            'possiamo in questo caso trovarci in condizione dove abbiamo un'optional entry SEZ-1_TO_AS_3 nella quale dobbiamo trovare l'equivalenza a cui riferisce alla posizione relativa come con aziende sel la
                            'SEZ-1_TO_15, esiste anche la SEZ-1_TO_* - dove i valori di tutte le entry saranno associati con l'array di posizione e la posizione relativa alla equivalenza di dati
                            'valori in tal caso ole caratteristiche delle entry verificate saranno quelle della posizione relativa allla valore 1 in questo caso dalo che il default
                            'Dobbiamo prendere e parzializzare separazione (che si presenta fomAsSolutameNte come SEZIONE-1_TO_15 o come SEZIONE-1_TO_*) e leggere i due valori 1 e 5 (d'ora in avanti noto come RangeEntry)
                            'In questo modo aggiungeremo all'entry OptionalEntryCollect[i]["SEZIONEVALORE_i"] il valore SEZIONEVALORE_i di RangeEntry
                            Dim EquivalenceEntrySection As String = String.Empty
                            Dim EquivalenceEntries As New Dictionary(Of String, String)
                            If separazione.Length = 3 Then
                                'da quel momento il nome effettivo di optional entry è compreso nella in posizione 0 di separazione, mentre 
                                'la sezione equivalenza è contenuta in posizione 2 ma accessibile solo dopo opportuna divisione con caratteri separatori "_" e "AS_"
                                'cleaniamo l'equivalence entry delle stringhe non richieste
                                EquivalenceEntrySection = separazione(2).Replace("AS_", String.Empty)
                                ' This reads the value of the model entry in the check file's own
                                ' section named by OptionalEntry. Every numbered entry of the
                                ' range gets this value, so with AS_3 entries 1 to 15 all take the
                                ' value of entry 3.
                                EquivalenceEntrySection = CheckFile(OptionalEntry, EquivalenceEntrySection)
                            End If
                            ' possiamo in questo caso trovarci in condizione dove abbiamo un'optional entry SEZ-1_TO_AS_3 nella quale dobbiamo trovare l'equivalenza a cui riferisce alla posizione relativa come 
                            ' SEZ-1_TO_15, esiste anche la SEZ-1_TO_* - dove i valori di tutte le entry saranno associati con l'array di posizione e la posizione relativa alla equivalenza di dati
                            ' valori in tal caso le caratteristiche delle entry verificate saranno quelle della posizione relativa alla valore 1 in questo caso dalo che il default
                            ' Dobbiamo prendere e parzializzare separazione (che si presenta fomAsSolutameNte come SEZIONE-1_TO_15 o come SEZIONE-1_TO_*) e leggere i due valori 1 e 5 (d'ora in avanti noto come RangeEntry)
                            ' In questo modo aggiungeremo all'entry OptionalEntryCollect[i]["SEZIONEVALORE_i"] e EquivalenceEntries[i]["SEZIONEVALORE-EQUIVALENZA-i"] il valore SEZIONEVALORE_i di RangeEntry
                            'Isoliamo quindi i valori successivi al separatore 'underbar "_"
                            Dim IsolateOptionalEntryRange As String()
                            separatore(0) = "_"c
                            IsolateOptionalEntryRange = separazione(1).Split(separatore, StringSplitOptions.RemoveEmptyEntries)
                            If IsolateOptionalEntryRange.Length = 3 Then
                                'Dobbiamo sempre riesonoscere un intervallo minimo > e inferiore rispetto al secondo e possiamo 
                                'anche a seconda dei casi dove un intervallo scade nella definizione by range all'infinito in questo caso
                                'come Min = 1 e come Maxv = *
                                Dim MinValue As Int32 = Convert.ToInt32(IsolateOptionalEntryRange(0))
                                Dim MaxValue As Int32
                                ' With "*" the upper bound comes from the file being verified.
                                ' Numbers count up from MinValue while an entry with that number
                                ' exists, stopping at the first gap. If entry MinValue itself is
                                ' missing, nothing is added.
                                If String.Equals(IsolateOptionalEntryRange(2), "*") Then
                                    Dim m As Int32
                                    Dim ContinueLoop As Boolean
                                    m = MinValue
                                    Do
                                        Dim searchOptionalEntry As String = Me.ContainsEntry(m.ToString())
                                        If searchOptionalEntry IsNot Nothing Then
                                            ContinueLoop = True
                                            ' Each optional entry is stored as its own one-pair
                                            ' dictionary, so the array grows by one per entry.
                                            ' "SEZ-1_TO_15" adds fifteen of them, from {SEZ: "1"}
                                            ' to {SEZ: "15"}.
                                            ReDim Preserve Me.OptionalEntryCollect(Me.OptionalEntryCollect.Length)
                                            Me.OptionalEntryCollect(Me.OptionalEntryCollect.Length - 1) = New Dictionary(Of String, String) From {
                                                {OptionalEntry, m.ToString()}
                                            }
                                            'aggiungiamo al dictionary
                                            EquivalenceEntries.Add(m.ToString(), EquivalenceEntrySection)
                                            ' Incrementiamo di un'unità
                                            m += 1
                                        Else
                                            ContinueLoop = False
                                        End If
                                    Loop While ContinueLoop
                                Else
                                    MaxValue = Convert.ToInt32(IsolateOptionalEntryRange(2))
                                    Dim m As Int32
                                    ' When MaxValue is below MinValue, the loop does not run and
                                    ' the range adds nothing.
                                    For m = MinValue To MaxValue
                                        ReDim Preserve Me.OptionalEntryCollect(Me.OptionalEntryCollect.Length)
                                        Me.OptionalEntryCollect(Me.OptionalEntryCollect.Length - 1) = New Dictionary(Of String, String) From {
                                            {OptionalEntry, m.ToString()}
                                        }
                                        'aggiungiamo al dictionary
                                        EquivalenceEntries.Add(m.ToString(), EquivalenceEntrySection)
                                    Next
                                End If

                                'facciamo la verifica reciproca degli optional entry 
                                Dim ControlOptionalEntry As StringCollection = CheckFile(OptionalEntry)
                                Dim enumIdCodeOptionalEntry As StringEnumerator = ControlOptionalEntry.GetEnumerator
                                While enumIdCodeOptionalEntry.MoveNext
                                    Dim CurrentOptonalEntry As String = enumIdCodeOptionalEntry.Current
                                    Dim ControlOptionalEntryValue As String = CheckFile(OptionalEntry, CurrentOptonalEntry)

                                    'verifichiamo che sia presente sul dictionary
                                    If Not EquivalenceEntries.ContainsKey(CurrentOptonalEntry) Then
                                        EquivalenceEntries.Add(CurrentOptonalEntry, ControlOptionalEntryValue)
                                    End If
                                End While

                                'rimuoviamo la correlazione optional section
                                CheckFile.Remove(OptionalEntry)
                                'inserire quindi OptionalEntry con le specifiche richieste per il Range
                                CType(CheckFile, Dictionary(Of String, Dictionary(Of String, String))).Add(OptionalEntry, EquivalenceEntries)
                            End If
                        Else
                            ReDim Preserve Me.OptionalEntryCollect(Me.OptionalEntryCollect.Length)
                            Me.OptionalEntryCollect(Me.OptionalEntryCollect.Length - 1) = New Dictionary(Of String, String) From {
                                {
                                    separazione(0), separazione(1)
                                }
                            }
                        End If
                    End If
                Next
            End If

            'prima eliminiamo tutte le sezioni non attinenti al MCTC
            '(potrebbero essere gli optional section presenti in su diversi check file e non presenti in questo)
            'non effettueremo tale conteggio nel caso di optional file e MCTC.txt entry
            For i As Int32 = 0 To CheckFileSects.Count - 1
                'controlliamo solo quelle sezioni attinenti al MCTC
                If Not (String.Equals(CheckFileSects(i), LISTOFSECTIONS) Or
                        String.Equals(CheckFileSects(i), PREDEFINEDVALUES) Or
                        String.Equals(CheckFileSects(i), OPTIONALSECTION) Or
                        String.Equals(CheckFileSects(i), OPTIONALENTRY) Or
                        String.Equals(CheckFileSects(i), PREDEFINEDMCTCVALUES) Or
                        String.Equals(CheckFileSects(i), SPECIALCHECKS) Or
                        String.Equals(CheckFileSects(i), SPECIALCHECKFILES) Or
                        String.Equals(CheckFileSects(i), PREDEFINEDSPECIALVALUES) Or
                        String.Equals(CheckFileSects(i), CHECKSUMRS_CONTROL) Or
                        String.Equals(CheckFileSects(i), SPECIALPOSITIONENTRY) Or
                        String.Equals(CheckFileSects(i), SPECIALCHECKSRESULT)) Then
                    ' Control sections of the check file are skipped. Every other check-file
                    ' section must match a file section by exact, case-sensitive name.
                    Dim z As Int32 = 0
                    Dim found As Boolean = False
                    While z <= CheckFileSections.Count - 1
                        If String.Equals(CheckFileSects(i), CheckFileSections(z)) Then
                            'togliamo qualunque section di errore
                            Dim LastSection As Boolean
                            LastSection = False
                            ' Only the file's last section is flagged, and never for a partial
                            ' file.
                            If (GetLastSectionName.Equals(CheckFileSections(z)) And isPartialFile = False) Then
                                LastSection = True
                            End If

                            'leggiamo le entry 
                            VerifyPresenceAllEntries(CheckFileSects(i), OptionalEntryCollect, LastSection)
                            ' Matched sections are removed, so what remains after the loop is the
                            ' set of file sections the check file does not list.
                            CheckFileSections.RemoveAt(z)
                            'abbiamo trovato la Section
                            found = True
                            Exit While
                        Else
                            z += 1
                        End If
                    End While
                    'se non siamo all'intero di un detail single 
                    If Not (found) And Me.isPartialFile = False AndAlso Not (OptionalSectionsValue.Contains(CheckFileSects(i))) Then
                        ' A missing section is only a warning. It is not reported for partial
                        ' files or for sections named in OptionalSection.
                        AddErrorToList(CheckFileSects(i), String.Empty, -1, enErrorCode.ERR_MCTC_SECTIONS_NOT_FOUND, enErrorType.WARNING_TYPE)
                    End If
                End If
            Next


            'ricerchiamo tutte le sezioni presenti nel configuration file 
            'ma non presenti nel check file
            If CheckFileSections.Count > 0 Then
                Dim j As Int32 = 0
                ' a questo punto sono rimaste solo le sezioni non utilizzate
                'ed emettiamo quindi solo un warning
                For j = 0 To CheckFileSections.Count - 1
                    AddErrorToList(CheckFileSections(j), String.Empty, -1, enErrorCode.ERR_MCTC_SECTIONS_NOT_REQUIRED, enErrorType.WARNING_TYPE)
                Next
            End If


            ' ListOfSection is checked last, after the section loop, and its check ends the
            ' method.
            If (CheckFile.ContainsKey(LISTOFSECTIONS)) Then
                'alla fine del ciclo rimarranno solo optional section e quindi
                'ora li possiamo controllare
                Dim TempText As StringCollection
                TempText = CheckFile(LISTOFSECTIONS)
                If Not CheckFile.ContainsErrorsOrWarnings OrElse
                    CheckFile.ErrorsList.Count <> 0 OrElse
                    CheckFile.ErrorsList(0).ErrorCode <> enErrorCode.ERR_SECTION_NOT_FOUND Then
                    VerifyListOfSections(TempText)
                End If
                Return
            End If
        End Sub

        ''' <summary>
        ''' Removes from CheckSections, passed by reference, every control section and every section
        ''' named in the check file's OptionalSection. Returns True only when nothing is left. For
        ''' example, {"ListOfSection", "A"} with A optional gives True; any remaining section gives
        ''' False.
        ''' </summary>
        Private Function VerifyMissingSections(ByRef CheckSections As StringCollection) As Boolean

            Dim CheckFileSectionsOptional As StringCollection
            'controlliamo quelle optional che possono essere presenti
            'nella lista in quanto potrebbero essere definite in OptionalSection
            CheckFileSectionsOptional = CheckFile(OPTIONALSECTION)

            '**Se non ci sono optional entry presenti nel check_file
            'non potrebbero essere le optional entry 
            'previste nella lista ( OptionalSection )
            For j As Integer = 0 To CheckSections.Count - 1
                ' Unlike the loop in VerifyPresenceAllSectionsAndEntries, this list leaves
                ' OptionalEntry and SpecialPositionEntry in CheckSections.
                If String.Equals(CheckSections(j), LISTOFSECTIONS) Or
                    String.Equals(CheckSections(j), PREDEFINEDVALUES) Or
                    String.Equals(CheckSections(j), OPTIONALSECTION) Or
                    String.Equals(CheckSections(j), PREDEFINEDMCTCVALUES) Or
                    String.Equals(CheckSections(j), SPECIALCHECKS) Or
                    String.Equals(CheckSections(j), SPECIALCHECKFILES) Or
                    String.Equals(CheckSections(j), CHECKSUMRS_CONTROL) Or
                    String.Equals(CheckSections(j), PREDEFINEDSPECIALVALUES) Or
                    String.Equals(CheckSections(j), SPECIALCHECKSRESULT) Then
                    CheckSections.RemoveAt(j)
                    ' Stepping back after RemoveAt makes the next pass read the item that moved
                    ' into slot j.
                    j -= 1
                Else
                    'verifichiamo che le optional entry
                    'previste non siano presenti in questa lista
                    For k As Integer = 0 To CheckFileSectionsOptional.Count - 1
                        If String.Equals(CheckSections(j), CheckFileSectionsOptional(k)) Then
                            CheckSections.RemoveAt(j)
                            j -= 1
                            Exit For
                        End If
                    Next
                End If
                If CheckSections.Count = 0 Then
                    Return True
                Else
                    ' The For bound was fixed when the loop began. Once removals shrink the
                    ' collection to j + 1 items or fewer, the loop must stop here before indexing past
                    ' the end.
                    If CheckSections.Count <= j + 1 Then
                        Return False
                    End If
                End If
            Next

            Return False
        End Function


    End Class
End Namespace
