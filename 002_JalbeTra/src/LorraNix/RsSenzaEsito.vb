Imports System.Text.RegularExpressions
Imports JalbeTra.LorraNix.RsEsitoObject
Imports JalbeTra.LorraNix.ReturnCodeGeneratorClass
Imports JalbeTra.LorraNix.RsUtility
Imports JalbeTra.CyreZo

Namespace LorraNix

    <CLSCompliant(True)> _
Public Class RsSenzaEsito
        Inherits RsEsitoObject


#Region "COSTANTI"
        ''' <summary>
        ''' Stringa "CommandRs" per identificare la sezione [DEVICE_COMMAND] utilizzata per identificare i comandi che ogni device riconosce.
        ''' </summary>
        ''' <remarks></remarks>
        Private Const [COMMANDRS] As String = "CommandRs"
        Private Const COD As String = "COD"
        Private Const RegexDateValueString As String = "^(?:(?:31()(?:0[13578]|1[02]))\1|(?:(?:29|30)()(?:0[1,3-9]|1[0-2])\2))(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:0[1-9]|1\d|2[0-8])()(?:(?:0[1-9])|(?:1[0-2]))\3(?:1[9]\d{2}|2[0,1]\d{2})$|^(?:29()02\4((?:1[9]|2[0,1]))(?:([02468][480]|[13579][2,6]|)))$"
        Private Const RegexHourValueString As String = "^([0-1][0-9]|[2][0-3])([0-5][0-9])([0-5][0-9])$"
        Private Const RegexCharValueStringWithoutDimension As String = "^[a-zA-Z]"
        Private Const RegexNumberValueStringWithoutDimension As String = "^\d{1,"
        Private Const RegexDecimalValueStringWithoutDimension As String = "}\.\d{"
        Private Const RegexStringValueStringWithoutDimension As String = "^[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178 -[=]]{1,"
        Private Const RegexETypeValueString As String = "^[RIAE]$"
        Private Const RegexMTypeValueStringWithoutDimension As String = "^[0-9]"
        Private Const RegexLogicBinaryValueString As String = "^[01]{8}$"
        Private Const RegexFTypeValueStringWithoutDimension As String = "^[a-zA-Z0-9\x20\,'/.()&\-àéèìòù]"
        Private Const RegexZValueStringWithoutDimension As String = "^[a-zA-Z0-9[=]]"
#End Region

#Region "VARIABILI"
        Private DeviceCodeErrorVar As String

#End Region


#Region "COSTRUTTORE/DISTRUTTORE"


        ''' <summary>
        ''' Crea l'oggeto senza verificare il Checksum
        ''' </summary>
        ''' <param name="TypeValue">Tipologia del dispositvo</param>
        ''' <param name="AddressValue">Indirizzo del dispositivo</param>
        ''' <param name="CheckPath">file di controllo dei comandi</param>
        ''' <param name="VersionValue">Versione del file di checksum dei comandi</param>
        ''' <param name="ComPort">COM</param>
        ''' <param name="BaudRate">Baud rate della porta seriale di default 9600</param>
        ''' <param name="Timeout">Tiemout in secondi</param>
        ''' <param name="TimeBetweenTwoCommands">Tempo tra i due invii</param>
        ''' <remarks>Il costruttore inizializza la porta com per la gestione delle operazioni</remarks>
        Public Sub New(ByVal TypeValue As String, ByVal AddressValue As String, ByVal CheckPath As String, ByVal VersionValue As String, ByVal ComPort As String, ByVal BaudRate As Integer, ByVal Timeout As Integer, ByVal TimeBetweenTwoCommands As Integer)
            MyBase.New(TypeValue, AddressValue, CheckPath, VersionValue, ComPort, BaudRate, Timeout, TimeBetweenTwoCommands)
        End Sub

        ''' <summary>
        ''' Crea l'oggeto senza verificare il Checksum
        ''' </summary>
        ''' <param name="CheckPath">file di controllo dei comandi</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Device As RsDevice, ByVal CheckPath As String)
            MyBase.New(Device, CheckPath)
        End Sub

        Public Sub New(ByVal DeviceList As RsDeviceList, ByVal CheckPath As String)
            MyBase.New(DeviceList, CheckPath)
        End Sub

#End Region

#Region "PROPRIETA"

        Public ReadOnly Property DeviceCodeError() As String
            Get
                Return (DeviceCodeErrorVar)
            End Get
        End Property

#End Region

#Region "METODI"

        ''' <summary>
        ''' Invia comando al device.
        ''' </summary>
        ''' <param name="CommandToSend">Comando da inviare al protocollo</param>
        ''' <remarks></remarks>
        Public Sub SendCommand(ByVal CommandToSend As String, ByVal DeviceType As String, ByVal Arguments As System.Collections.Specialized.StringCollection)

            'pulisce lista di error
            ListOfRsErrorsVar.Clear()

            'tipo di protocollo
            DeviceInUse = DeviceType
            'Verifica se puo inviare questo tipo di comando
            If Not VerifyCommandToSend(CommandToSend) Then
                'non c'è....
                Error_WrongDataToStringVar = CommandToSend
                'memorizza gli argomenti da inviare
                ArgumentToSendVar = New System.Collections.Specialized.StringCollection
                ArgumentToSendVar = Arguments
                'setta l'errore specifico relativo all'invio del comando e comunicazion error
                ErrorVar = enError.ERROR_COMMAND_NOT_SUPPORTED
                Dim Err As New RsErrorObject
                Err.ErrorType = RsErrorObject.enErrorType.UNABLE_TO_SEND_COMMAND
                ListOfRsErrorsVar.Add(Err)
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                'chiama subito CommunicationError Handler
                CommunicationErrorHandler(False)
                Exit Sub
            End If
            'costruisce la stringa non formattata relativa al comando da inviare con aggiunta caratteri di controllo
            StringToSend = Me.CreateCommand(CommandToSend, Arguments)
            If (StringToSend.Length > 0) Then
                'invia il comando
                If (Send(StringToSend)) Then
                    'memorizza il comando inviato
                    ListOfRsDeviceVar.Item(DeviceType).LastCommandSent = CommandToSend
                    ListOfRsDeviceVar.Item(DeviceType).LastArgumentsSent = New System.Collections.Specialized.StringCollection()
                    ListOfRsDeviceVar.Item(DeviceType).LastArgumentsSent = Arguments
                    TypeOfLastCommandSent = DeviceType
                End If
            Else
                'errore durante creazione ($/STX/Tipo device/ETB/Indirizzo dispositivo/ETB) o comando + argomenti + checksum
                ErrorVar = enError.ERROR_COMMAND_SEND
                Dim Err As New RsErrorObject
                Err.ErrorType = RsErrorObject.enErrorType.UNABLE_TO_SEND_COMMAND
                ListOfRsErrorsVar.Add(Err)
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                'chiama subito CommunicationError Handler 
                CommunicationErrorHandler(False)
                Exit Sub
            End If
        End Sub


        Public Sub SendCommand(ByVal CommandToSend As String, ByVal Arguments As System.Collections.Specialized.StringCollection)
            Dim DeviceType As String = String.Empty
            For index As Integer = 0 To ListOfRsDeviceVar.Count - 1
                If ListOfRsDeviceVar(index).IsMainDevice Then
                    DeviceType = ListOfRsDeviceVar(index).Type
                    Exit For
                End If
            Next

            If DeviceType.Length = 0 Then
                ListOfRsDeviceVar(0).IsMainDevice = True
                DeviceType = ListOfRsDeviceVar(0).Type
            End If
            SendCommand(CommandToSend, DeviceType, Arguments)
        End Sub

        Public Sub SendCommand(ByVal CommandToSend As String, ByVal DeviceType As String)

            SendCommand(CommandToSend, DeviceType, Nothing)

        End Sub
        ''' <summary>
        ''' Invia comando al device.
        ''' </summary>
        ''' <param name="CommandToSend">Comando da inviare al protocollo</param>
        ''' <remarks></remarks>
        Public Sub SendCommand(ByVal CommandToSend As String)
            Dim DeviceType As String = String.Empty
            For index As Integer = 0 To ListOfRsDeviceVar.Count - 1
                If ListOfRsDeviceVar(index).IsMainDevice Then
                    DeviceType = ListOfRsDeviceVar(index).Type
                    Exit For
                End If
            Next

            If DeviceType.Length = 0 Then
                ListOfRsDeviceVar(0).IsMainDevice = True
                DeviceType = ListOfRsDeviceVar(0).Type
            End If
            SendCommand(CommandToSend, DeviceType, Nothing)
        End Sub


        ''' <summary>
        ''' Permette di settare quale dei device è principale
        ''' </summary>
        ''' <param name="IndexOfPrincipalDevice">Indice del device principale nella ListOfDevice</param>
        ''' <remarks></remarks>
        Public Sub SetPrincialDevice(ByVal IndexOfPrincipalDevice As Integer)
            For index As Integer = 0 To ListOfRsDeviceVar.Count - 1
                If index = IndexOfPrincipalDevice Then
                    ListOfRsDeviceVar(index).IsMainDevice = True
                Else
                    ListOfRsDeviceVar(index).IsMainDevice = False
                End If
            Next
        End Sub


        ''' <summary>
        ''' Funzione che permette di sostituire una coppia tipo/indirizzo con un altra
        ''' </summary>
        ''' <returns>Funzione ritorna esito positivo o negativo</returns>
        ''' <remarks></remarks>
        Public Function ChangeRsDevice(ByVal DeviceType As String, ByVal NewRsDevice As RsDevice) As Boolean

            For DeviceCount As Integer = ListOfRsDeviceVar.Count - 1 To 0 Step -1
                If String.Equals(ListOfRsDeviceVar(DeviceCount).Type, DeviceType) Then
                    'Chiusura della porta com del vecchio device
                    Me.CloseComm(DeviceType)
                    'Rimozione del vecchio device
                    ListOfRsDeviceVar.RemoveAt(DeviceCount)
                End If
            Next

            'Aggiunta del nuovo device
            ListOfRsDeviceVar.Add(NewRsDevice)

            'Carica il nuovo check list
            If Not CreateCheckCommand() Then
                Return False
            End If

            'Inizializzazione della com
            ErrorVar = enError.NONE

            Me.InitializeComm(NewRsDevice.Type)

            Return (True)

        End Function

        ''' <summary>
        ''' Costruisce il comando da inviare.
        ''' Compone la stringa contenente: tipo/indirizzo/etb/comando/argomenti/etb/checksum. 
        ''' </summary>
        ''' <param name="command">Comando da inviare.</param>
        ''' <param name="Arguments">Argomenti del comando.</param>
        ''' <returns>Stringa contenente il comando da inviare.</returns>
        ''' <remarks></remarks>
        Private Function CreateCommand(ByVal command As String, ByVal Arguments As System.Collections.Specialized.StringCollection) As String

            Dim returnValue As String
            Dim SendCommandString As New System.Text.StringBuilder(ListOfRsDeviceVar.Item(DeviceInUse).GenericCommand)

            SendCommandString.Append(command)

            If Not Arguments Is Nothing AndAlso Arguments.Count > 0 Then


                For index As Integer = 0 To Arguments.Count - 1
                    SendCommandString.Append(ETB)
                    SendCommandString.Append(Arguments(index))
                Next

            End If

            'CRC32
            'Calcola il checksum per il comando
            returnValue = RsUtility.ComputeCheckSum(SendCommandString.ToString())

            SendCommandString.Append(returnValue)

            'Aggiunge etx alla stringa
            SendCommandString.Append(Convert.ToChar(3))

            Return (SendCommandString.ToString())

        End Function

        ''' <summary>
        ''' Close dell'oggetto che implementa l'RS
        ''' </summary>
        ''' <remarks>Permette di chiudere la sessione</remarks>
        Protected Overrides Sub CloseObject()

        End Sub


        ''' <summary>
        ''' Verifica il checksum e crea la struttura di check per l'invio della stringa
        ''' </summary>
        ''' <returns>True o False</returns>
        ''' <remarks>Il file di check è quello inviato dall'utente aggiornato un paio di volte l'anno
        ''' Deve contenere tutti i comandi che possono essere inviati da un determinato dispositivo <c>
        ''' Esempio di file:
        ''' [CASSA_OPEN]
        ''' versions=1.0.0.1
        ''' <INPUT_1>=0:D:2:50:0
        ''' <INPUT_2>=0:D:2:50:0
        ''' <INPUT_3>=0:D:2:50:0
        ''' <INPUT_4>=0:D:2:50:0
        ''' <INPUT_5>=0:D:2:50:0
        ''' <INPUT_6>=0:D:2:50:0
        ''' <INPUT_7>=0:D:2:50:0
        ''' <INPUT_8>=0:D:2:50:0
        ''' <INPUT_9>=0:D:2:50:0
        ''' </c></remarks>
        Protected Overrides Overloads Function CreateCheckCommand(ByVal FileForCheckName As String) As Boolean
            Dim FileForCheck As TTConfigurationFile = New TTConfigurationFile(FileForCheckName)
            FileForCheck.ReadFromFile()
            If FileForCheck.ContainsErrorsOrWarnings = True Then
                'Setta come errore il fatto che manca il file di check
                Error_WrongDataToStringVar = CType(FileForCheck.ErrorsList.Item(0).ErrorCode, CyreZo.TTErrorClass.enErrorCode).ToString()
                ErrorVar = enError.ERROR_FILE_CHECK
                Dim Err As New RsErrorObject
                'setta l'eccezione sul tipo di errore 
                Err.ErrorType = RsErrorObject.enErrorType.FORMAT_ERROR

                ListOfRsErrorsVar.Add(Err)
                'ritona error e chiama subito CommunicationError Handler
                CommunicationErrorHandler(True)
                Return (False)
            End If

            CheckList = New RsCheckList()

            Dim DeviceSectionNameList As System.Collections.Specialized.StringCollection
            Dim PredefinedSectionValuesList As System.Collections.Specialized.StringCollection
            Dim Splitter As Char()
            Dim ArrCmdList As String()
            Dim ArrValueList As String()
            Dim PredefinedValuesList As System.Collections.Generic.Dictionary(Of String, System.Collections.Specialized.StringCollection)

            'Crea i comandi in arrivo da ogni device
            For index As Integer = 0 To ListOfRsDeviceVar.Count - 1

                'Prende tutti i nomi delle sezioni
                DeviceSectionNameList = FileForCheck.GetSections()

                'Cancella tutti i device che non sono del tipo in questione
                For DevCount As Integer = DeviceSectionNameList.Count - 1 To 0 Step -1
                    If Not DeviceSectionNameList.Item(DevCount).StartsWith(ListOfRsDeviceVar(index).Type) Then
                        DeviceSectionNameList.RemoveAt(DevCount)
                    End If
                Next
                'Carica i comando solo se esistae almeno una sezione
                If DeviceSectionNameList.Count > 0 Then
                    Dim CurrentSelectedDevice As Device = Nothing

                    'Inizializza il device di riferimento
                    CurrentSelectedDevice.DeviceType = ListOfRsDeviceVar(index).Type
                    CurrentSelectedDevice.DeviceAddress = ListOfRsDeviceVar(index).Address

                    'Controlla il tipo
                    If DeviceSectionNameList.IndexOf(CurrentSelectedDevice.DeviceType) = -1 Then
                        'Se il file non contiene la sezione del device ritorna in errore
                        Return (False)
                    End If

                    'Inizializza le colezion di valori possibili
                    PredefinedValuesList = New System.Collections.Generic.Dictionary(Of String, System.Collections.Specialized.StringCollection)
                    Splitter = New Char(0) {}

                    'Legge il valori delle sezioni relativo ai predefiniti se definiti
                    'Prende i valori di PREDEFINED
                    If DeviceSectionNameList.Contains(CurrentSelectedDevice.DeviceType & PREDEFINED) Then
                        PredefinedSectionValuesList = FileForCheck.Item(CurrentSelectedDevice.DeviceType & PREDEFINED)
                        Splitter(0) = "-"c

                        For cmdIndex As Integer = 0 To PredefinedSectionValuesList.Count - 1

                            Dim StringValue As String = FileForCheck.Item(CurrentSelectedDevice.DeviceType & PREDEFINED, PredefinedSectionValuesList.Item(cmdIndex))
                            ArrValueList = StringValue.Split(Splitter)
                            Dim TmpStringCollection As New System.Collections.Specialized.StringCollection()
                            'assegna per ogni commando l'elenco della valori
                            For CmdValue As Integer = 0 To ArrValueList.Length - 1
                                TmpStringCollection.Add(ArrValueList(CmdValue))
                            Next
                            PredefinedValuesList.Add(PredefinedSectionValuesList.Item(cmdIndex), TmpStringCollection)
                        Next
                    End If

                    'Prende i valori di COMMANDRS che i comandi riconosciuti dal device
                    Dim RsCommandList As String = FileForCheck.Item(CurrentSelectedDevice.DeviceType, COMMANDRS)
                    'Setta il possibile errore scatenato dalla lettura del valore
                    If (FileForCheck.ContainsErrorsOrWarnings() = True) Then
                        FileForCheck.CloseFile()
                        Return (False)
                    End If

                    Dim RsCommand As New RsCommands

                    'Crea la lista dei comandi separati da virgola
                    Splitter(0) = ","c
                    ArrCmdList = RsCommandList.Split(Splitter)

                    For CmdIndex As Integer = 0 To ArrCmdList.Length - 1
                        For DevCount As Integer = 0 To DeviceSectionNameList.Count - 1

                            'Controllo che il nome dei comandi saia compreso  tra quelli che inizino CASSA_
                            '(ad esempio CASSA_OPEN, CASSA_CLOSE etc...)
                            If DeviceSectionNameList.Item(DevCount).StartsWith(CurrentSelectedDevice.DeviceType & "_" & ArrCmdList.ElementAt(CmdIndex)) Then
                                Dim FunctionList As String = String.Empty
                                FunctionList = DeviceSectionNameList.Item(DevCount).Replace(CurrentSelectedDevice.DeviceType & "_" & ArrCmdList.ElementAt(CmdIndex), String.Empty)

                                Dim RsCmd As New Command
                                RsCmd.CommandName = ArrCmdList.ElementAt(CmdIndex)

                                'Controlla il tipo
                                Dim TmpT As String = FileForCheck.Item(DeviceSectionNameList.Item(DevCount), PROTECTED_CMD)

                                If FileForCheck.ContainsErrorsOrWarnings() Then
                                    FileForCheck.CloseFile()
                                    Return (False)
                                End If

                                If String.Equals(TmpT, "Y") Then
                                    'Il comando e' protetto
                                    RsCmd.isProtectedCommand = True
                                Else
                                    'Il comando non e' protetto
                                    RsCmd.isProtectedCommand = False
                                End If

                                TmpT = FileForCheck.Item(DeviceSectionNameList.Item(DevCount), VERSION)

                                If FileForCheck.ContainsErrorsOrWarnings() Then
                                    FileForCheck.CloseFile()
                                    Return (False)
                                End If

                                Splitter(0) = ","c
                                ArrValueList = TmpT.Split(Splitter)
                                If RsCmd.VersionList Is Nothing Then
                                    RsCmd.VersionList = New System.Collections.Specialized.StringCollection
                                End If

                                For ValIndex As Integer = 0 To ArrValueList.Length - 1
                                    RsCmd.VersionList.Add(ArrValueList(ValIndex))
                                Next

                                'Legge la lista delle chiavi relative alla sezione letta
                                'e crea la lista dei valori possibili per ogni argomento del comando
                                TmpT = FileForCheck.Item(DeviceSectionNameList.Item(DevCount), INFO)

                                If FileForCheck.ContainsErrorsOrWarnings() Then
                                    FileForCheck.CloseFile()
                                    Return (False)
                                End If

                                If TmpT.Length > 0 Then
                                    ArrValueList = TmpT.Split(Splitter)

                                    'Per ogni valore associato ad una chiave, li setta all'intero dei comandi legali.
                                    For ValIndex As Integer = 0 To ArrValueList.Length - 1

                                        Dim callbackRS As New RsValues()

                                        Dim FieldValue As String = FileForCheck.Item(DeviceSectionNameList.Item(DevCount), ArrValueList(ValIndex))
                                        If FileForCheck.ContainsErrorsOrWarnings = True Or
                                        Not Regex.Match(FieldValue, RegexCheckValueString).Length = FieldValue.Length Then
                                            'setta come errore il fatto che manca il file di check relativo al dispositivo
                                            FileForCheck.CloseFile()
                                            Return False
                                        End If

                                        'Splitta la stringa estraendo il tipo e le opzioni e le lunghezze
                                        Dim ValueDetails As String() = FieldValue.Split(Splitter)

                                        If ValueDetails(0)(0) = "1"c Then 'it is MANDATORY
                                            callbackRS.IsMandatoryValue = True
                                        Else
                                            callbackRS.IsMandatoryValue = False
                                        End If

                                        If ValueDetails(1).StartsWith("@") Then
                                            'Il valore  è protetto.
                                            If Not RsCmd.isProtectedCommand Then
                                                FileForCheck.CloseFile()
                                                Return False
                                            End If
                                            callbackRS.IsProtectedValue = True
                                            callbackRS.TypeValue = ValueDetails(1)(1)
                                        Else
                                            'Il valore non è protetto
                                            callbackRS.IsProtectedValue = False
                                            callbackRS.TypeValue = ValueDetails(1)(0)
                                        End If
                                        If ValueDetails(2)(0) = "1"c Then 'it is MANUAL
                                            callbackRS.IsManualValue = True
                                        Else
                                            callbackRS.IsManualValue = False
                                        End If

                                        callbackRS.NumCharacterValue = Convert.ToInt32(ValueDetails(3))
                                        callbackRS.NumDecimalCharacterValue = Convert.ToInt32(ValueDetails(4))

                                        callbackRS.NameValue = ArrValueList.ElementAt(ValIndex)

                                        Dim ValueListPredefinedKey As String = RsCmd.CommandName & FunctionList & "_" & callbackRS.NameValue
                                        'controlla se esiste dei predefiniti
                                        If PredefinedValuesList.ContainsKey(ValueListPredefinedKey) Then
                                            For vindex As Integer = 0 To PredefinedValuesList(ValueListPredefinedKey).Count - 1
                                                callbackRS.PredefinedListValues.Add(PredefinedValuesList(ValueListPredefinedKey)(vindex))
                                            Next
                                        End If

                                        'Aggiunge i valori alla struttura relativa al comando in esame.
                                        RsCmd.CheckValues.Add(callbackRS)
                                    Next

                                End If

                                'Aggiunge la struttura dei valori di risposta alla lista dei comandi riconosciuti
                                RsCommand.Add(RsCmd)

                                If String.Equals(DeviceSectionNameList.Item(DevCount), CurrentSelectedDevice.DeviceType & "_" & RsCmd.CommandName) Then
                                    Exit For
                                End If

                            End If

                        Next
                    Next

                    'Aggiunge la lista dei comandi e la lista dei possibili valori.
                    CheckList.Add(CurrentSelectedDevice, RsCommand)
                End If

                Dim RsDeviceCommandString As New System.Text.StringBuilder()

                RsDeviceCommandString.Append(Convert.ToChar(2))
                RsDeviceCommandString.Append(ListOfRsDeviceVar(index).Type)
                RsDeviceCommandString.Append(ETB)
                RsDeviceCommandString.Append(ListOfRsDeviceVar(index).Address)
                RsDeviceCommandString.Append(ETB)

                ListOfRsDeviceVar(index).GenericCommand = RsDeviceCommandString.ToString()

            Next
            FileForCheck.CloseFile()
            Return (True)
        End Function

        ''' <summary>
        ''' Verifica che il comando da inviare sia ammissibile
        ''' </summary>
        ''' <param name="CommandToSend">Comando da inviare</param>
        ''' <returns>True o false</returns>
        ''' <remarks>Se il comando è ammissibile va a puntare alla struttura del Check come IdexCheckList per trovare
        ''' lo schema del comando di risposta</remarks>
        Private Function VerifyCommandToSend(ByVal CommandToSend As String) As Boolean
            If IndexCheckListArr Is Nothing Then
                IndexCheckListArr = New List(Of Integer)
            Else
                IndexCheckListArr.Clear()
            End If
            'cerca il comando tra quelli possibili relativi al protocollo selezionato
            If CheckList.ContainsKey(DeviceInUse) Then
                For index As Integer = 0 To CheckList(DeviceInUse).Count - 1
                    If CheckList.ContainsKey(DeviceInUse) AndAlso
                            (String.Equals(CommandToSend, CheckList(DeviceInUse)(index).CommandName) And
                            CheckList(DeviceInUse)(index).VersionList.Contains(ListOfRsDeviceVar.Item(DeviceInUse).Version)) Then
                        'memoriza il comando da inviare (indice corrispondente nel file di check)
                        IndexCheckListArr.Add(index)
                    End If
                Next
            End If
            'almeno un elemento nella lista dei comandi disponibili che contengono il comando da inviare
            If IndexCheckListArr.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Verifica se la risposta ricevuta è formalmente corretta controllando la lunghezza degli argomenti
        ''' </summary>
        ''' <returns>True o False.</returns>
        ''' <remarks>
        ''' 1) Verifica subito se la lunghezza della rispota è 0 ottenendo i seguenti valori:
        ''' IF: numero degli argomenti è 0 e il protocollo non prevede risposta in questi casi ritorna true
        ''' IF: numero degli argomenti è 0 e la protocollo prevede risposta in questi casi ritorna false
        ''' 2) Controlla se la risposta sia un NAK
        ''' 3) Controlla se errore nel device
        ''' 3) verifica se la risposta è formalmente corretta
        ''' </remarks>
        Protected Overrides Function VerifyAnswer() As Boolean
            Dim Err As New RsErrorObject
            Dim IsFounded As Boolean = False
            'Verifica l'esito
            If ReceivedDataVar.Count = 0 Then
                For CheckIndex As Integer = 0 To IndexCheckListArr.Count - 1
                    IndexCheckList = IndexCheckListArr(CheckIndex)
                    'modifica con nuova chiave
                    If CheckList(DeviceInUse)(IndexCheckList).CheckValues.Count <= 0 Then
                        IsFounded = True
                        Return True
                    End If
                Next
                If Not IsFounded Then
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    Err.ErrorType = LorraNix.RsErrorObject.enErrorType.FEW_ARGUMENTS
                    Err.Name = String.Empty
                    ListOfRsErrorsVar.Add(Err)
                    Return False
                End If
            End If
            DeviceCodeErrorVar = String.Empty
            'nuova gestione per errori dei devices non rs
            'verifica se NAK
            If ReceivedDataVar.Count = 1 AndAlso ReceivedDataVar(0) = NAK Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.NAK
                ReceivedDataVar.Clear()
                Return False
            End If
            If ReceivedDataVar.Count = 2 And String.Equals(ReceivedDataVar(0), COD) Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.DEVICE_CODE_ERROR
                DeviceCodeErrorVar = ReceivedDataVar(1)
                ReceivedDataVar.Clear()
                Return False
            End If
            'fine controllo NAK
            For CheckIndex As Integer = 0 To IndexCheckListArr.Count - 1
                IsFounded = True
                IndexCheckList = IndexCheckListArr(CheckIndex)
                Dim CountValueReceived As Integer = CheckList(DeviceInUse)(IndexCheckList).CheckValues.Count
                If CheckList(DeviceInUse)(IndexCheckList).isProtectedCommand Then
                    If ReceivedDataVar.Count > CountValueReceived + 1 Then
                        Err.ErrorType = LorraNix.RsErrorObject.enErrorType.TOO_MANY_ARGUMENTS
                        IsFounded = False

                    ElseIf ReceivedDataVar.Count < CountValueReceived + 1 Then
                        Err.ErrorType = LorraNix.RsErrorObject.enErrorType.FEW_ARGUMENTS
                        IsFounded = False
                    End If
                ElseIf Not CheckList(DeviceInUse)(IndexCheckList).isProtectedCommand Then
                    If ReceivedDataVar.Count > CountValueReceived Then
                        Err.ErrorType = LorraNix.RsErrorObject.enErrorType.TOO_MANY_ARGUMENTS
                        IsFounded = False

                    ElseIf ReceivedDataVar.Count < CountValueReceived Then
                        Err.ErrorType = LorraNix.RsErrorObject.enErrorType.FEW_ARGUMENTS
                        IsFounded = False
                    End If
                End If

                If IsFounded Then
                    Exit For
                End If
            Next
            If Not IsFounded Then
                CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                ErrorVar = enError.ERROR_ANSWER_RECEIVED
                ReceivedDataVar.Clear()
                Err.Name = String.Empty
                ListOfRsErrorsVar.Add(Err)
                Return False
            End If
            Return VerifyValues()
        End Function

        ''' <summary>
        ''' Verifica i valori della risposta ritornata, controllando il formato di ogni valore
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function VerifyValues() As Boolean
            Dim Err As New RsErrorObject
            If Not CheckList(DeviceInUse)(IndexCheckList).isProtectedCommand Then
                For ValueCount As Integer = 0 To CheckList(DeviceInUse)(IndexCheckList).CheckValues.Count - 1
                    VerifyFormatValue(ReceivedDataVar.Item(ValueCount), CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(ValueCount))
                    'in questo caso esce dalla funzione con false sia se almento uno è errato sia se il format del valore da controllare è errato o il numero di valori da controllare è differente
                Next
                If (ListOfRsErrorsVar.Count > 0) Then
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    ReceivedDataVar.Clear()
                    Return (False)
                End If
            Else
                'Gestione dei comandi protetti
                Dim Rc4Encrypter As New Rc4()
                Dim KeyString As String = String.Empty
                Dim TmpValue As String
                Dim TmpRealValue As String
                Dim IndexValueCount As Integer

                TmpValue = ReceivedDataVar.Item(0)

                'Controlla che la CRC sia un HEX string con un numero di caratteri in numero pari
                If (Not Regex.Match(TmpValue, "^[0-9A-F]{1," + (CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(0).NumCharacterValue * 2).ToString() + "}$").Length = TmpValue.Length) OrElse TmpValue.Length < 6 Then
                    'Se la CRC non è formalmente corretta...
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    Err.ErrorType = LorraNix.RsErrorObject.enErrorType.FORMAT_ERROR
                    Err.Value = TmpValue
                    Err.Name = CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(0).NameValue
                    ListOfRsErrorsVar.Add(Err)
                    ReceivedDataVar.Clear()
                    Return (False)
                End If

                'Converte la CRC dalla stringa esadecimale ad una stringa ascii
                IndexValueCount = 0
                Do
                    KeyString = KeyString & Convert.ToChar(Convert.ToInt32(TmpValue(2 * IndexValueCount) & TmpValue(2 * IndexValueCount + 1), 16))
                    IndexValueCount += 1
                Loop While IndexValueCount <= 2

                If ListOfRsDeviceVar.Item(DeviceInUse).RC4Key Is Nothing OrElse ListOfRsDeviceVar.Item(DeviceInUse).RC4Key.Length = 0 Then
                    'Se la chiave RC4 non è ancora disponibile viene mandato un messaggio di errore
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_COMMAND_SEND
                    ReceivedDataVar.Clear()

                    'Messaggio d errore
                    Err.ErrorType = LorraNix.RsErrorObject.enErrorType.FORMAT_ERROR
                    Err.Value = TmpValue
                    Err.Name = CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(0).NameValue
                    ListOfRsErrorsVar.Add(Err)
                    Return (False)
                End If

                KeyString = KeyString & ListOfRsDeviceVar.Item(DeviceInUse).RC4Key

                'Continua il controllo dell'esito e della lunghezza dei valori partendo da index = 1
                For ValueCount As Integer = 1 To CheckList(DeviceInUse)(IndexCheckList).CheckValues.Count - 1
                    TmpValue = ReceivedDataVar.Item(ValueCount)

                    Dim IsOK As Boolean = True
                    'Verifica se il valore è protetto per poi decriptare la stringa
                    TmpRealValue = TmpValue

                    If CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(ValueCount).IsProtectedValue Then
                        Dim MaxValue As Integer = CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(ValueCount).NumCharacterValue

                        If CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(ValueCount).IsManualValue Then
                            'Lunghezza massina di caratteri proteggibili se il comando è manuale
                            MaxValue = MaxValue + 1
                        End If


                        If Not Regex.Match(TmpValue, "^[0-9A-F]{1," + (MaxValue * 2).ToString() + "}$").Length = TmpValue.Length Then
                            'Controlla che il valore debba essere una stringa esadecimale e che la lunghezza corrispondano a quelle attese
                            Err.ErrorType = LorraNix.RsErrorObject.enErrorType.FORMAT_ERROR
                            Err.Value = TmpValue
                            Err.Name = CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(ValueCount).NameValue
                            ListOfRsErrorsVar.Add(Err)
                            IsOK = False
                        Else
                            TmpRealValue = Rc4Encrypter.Decrypt(KeyString, TmpValue)
                        End If
                    End If

                    If IsOK Then
                        'Per ogni valore verifica il formato di ogni campo
                        VerifyFormatValue(TmpRealValue, CheckList(DeviceInUse)(IndexCheckList).CheckValues.Item(ValueCount))
                    End If

                    If (Not IsOK) Or (ListOfRsErrorsVar.Count > 0) Then
                        'Se esiste un valore immesso fuori misura torna false e svuote il vettore dell risposta
                        CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                        ErrorVar = enError.ERROR_ANSWER_RECEIVED
                        ReceivedDataVar.Clear()
                        Return (False)
                    End If

                    ReceivedDataVar.Item(ValueCount) = TmpRealValue
                Next

                'Verifica crc
                If Not Crc32Object.IsCRC32Ok(ReceivedDataVar, RegexITypeValueStringWithoutDimension, Rc4Encrypter, KeyString) Then
                    'Verifica che la crc32 ritornata dell risposta sia corretta
                    'Setta il tipo di errore
                    CommunicationStatusVar = enCommunicationStatus.COMMUNICATION_ERROR
                    ErrorVar = enError.ERROR_ANSWER_RECEIVED
                    Err.ErrorType = LorraNix.RsErrorObject.enErrorType.CRC32_CHECKSUM_ERROR
                    Err.Value = ReceivedDataVar(ReceivedDataVar.Count - 1)
                    Err.Name = DeviceInUse & "-" & CheckList(DeviceInUse)(IndexCheckList).CommandName
                    ListOfRsErrorsVar.Add(Err)
                    ReceivedDataVar.Clear()
                    Return (False)
                End If
            End If
            Return (True)
        End Function

#End Region

    End Class

End Namespace
