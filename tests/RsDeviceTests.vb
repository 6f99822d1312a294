Imports System.Collections.Concurrent
Imports System.Security.Cryptography
Imports System.Threading
Imports JalbeTra.CyreZo
Imports JalbeTra.LorraNix
Imports Device = RsDevice.Device

''' <summary>RS devices on a pseudo-terminal served by the device stand-in (tests/run preloads its ptyshim.so).</summary>
Public Class RsDeviceTests
    Implements IDisposable
    ''' <summary>
    ''' Working folder from MctcFiles; its Root holds the ini written below and is passed as the
    ''' root path to both the RS objects and the device, and xUnit builds a new instance, and so a
    ''' new folder, for every test.
    ''' </summary>
    Private ReadOnly w As New MctcFiles()
    ''' <summary>
    ''' Answers on dev.Port; tests steer it through Values (reply fields per command), Faults
    ''' (queued misbehaviours, one used per reply) and Key, and count the frames it took through
    ''' Received, retries included.
    ''' </summary>
    Private ReadOnly dev As Device
    Private ReadOnly rs As RsEsitoObject
    ''' <summary>
    ''' One string per event from a watched object, "answer a|b" or "error NAME"; handlers may run
    ''' off the test thread, so a blocking collection lets Result wait for them.
    ''' </summary>
    Private ReadOnly outcome As New BlockingCollection(Of String)

    Public Sub New()
        ' Both sides read this ini: CASSA offers GV, GP and GZ, RSE offers SE, SF, SP and SQ, and
        ' the Protected=Y commands (GP, SP, SQ) start with a CRC field and need an RC4 key set on
        ' both sides before use.
        MctcFiles.Save(Path.Combine(w.Root, "checkRs2.ini"), "[CASSA]|CommandRs=GV,GP,GZ|[CASSA_GV]|Protected=N|Version=1|Info=Peso,Data|Peso=1,N,0,5,0|Data=1,D,0,8,0|" &
            "[CASSA_GP]|Protected=Y|Version=1|Info=CRC,Codice,Importo|CRC=1,I,0,3,0|Codice=1,@F,0,6,0|Importo=1,N,0,5,0|" &
            "[CASSA_GZ]|Protected=N|Version=1|Info=Firma|Firma=1,Z,0,4,0|" &
            "[RSE]|CommandRse=SE,SF,SP,SQ|[RSE_SE]|Protected=N|Version=1|Info=Sezione|Sezione=DatiLibrettoVeicolo-ac2-UGUALE|" &
            "[RSE_SF]|Protected=N|Version=1|Info=Sezione|Sezione=DatiLibrettoVeicolo-ac2-FILE|" &
            "[RSE_SP]|Protected=Y|Version=1|Info=CRC,Sezione|CRC=1,I,0,3,0|Sezione=Misure-dec-FILE|" &
            "[RSE_SQ]|Protected=Y|Version=1|Info=CRC,Sezione|CRC=1,I,0,3,0|Sezione=DatiLibrettoVeicolo-ac2-UGUALE,Misure-dec-FILE|")
        ' Same ini, group and address "001" as the RsSenzaEsito below, so sender and device agree
        ' on each command's fields.
        dev = New Device(Path.Combine(w.Root, "checkRs2.ini"), "CASSA", "001")
        ' Default replies; GV's pair comes back as "answer 120|15122026" when nothing is faulted.
        dev.Values("GV") = {"120", "15122026"}
        dev.Values("GP") = {"ABC123", "42"}
        rs = New RsSenzaEsito("CASSA", "001", w.Root, "1", dev.Port, 9600, 1000, 50)
        Watch(rs)
    End Sub

    ''' <summary>
    ''' Handlers are attached before InitializeComm so any event from opening the port already
    ''' reaches outcome; each handler formats ReceivedData or ErrorValue at the moment the event
    ''' fires.
    ''' </summary>
    Private Sub Watch(obj As RsEsitoObject)
        AddHandler obj.ReceivedAnswer, Sub() outcome.Add("answer " & String.Join("|", obj.ReceivedData.Cast(Of String)))
        AddHandler obj.ErrorCommunication, Sub() outcome.Add("error " & obj.ErrorValue.ToString())
        obj.InitializeComm()
    End Sub

    ''' <summary>
    ''' Takes only the first event within 15 s, so every send must raise exactly one event or a
    ''' leftover string would be read by the next call; on timeout it returns "nothing" so the
    ''' failing assertion shows text.
    ''' </summary>
    Private Function Result(send As Action) As String
        send()
        Dim got As String = Nothing
        Return If(outcome.TryTake(got, 15000), got, "nothing")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        rs.CloseComm()
        dev.Close()
    End Sub

    <Fact>
    Public Sub L17a_DeviceValuesArriveAndProtectedOnesAreDecrypted()
        Assert.Equal(RsEsitoObject.enError.NONE, rs.ErrorValue)
        Assert.Equal("answer 120|15122026", Result(Sub() CType(rs, RsSenzaEsito).SendCommand("GV")))
        ' LastCommandReceived pairs the device group with the command just answered.
        Assert.Equal({"CASSA", "GV"}, {rs.LastCommandReceived.Key, rs.LastCommandReceived.Value})
        Dim key As String = RsUtility.CreateRC4Key()
        rs.ListOfRsDevice(0).RC4Key = key
        ' Both ends get the same key because GP is protected; without it the reply could not be
        ' decrypted.
        dev.Key = key
        Dim answer As String = Result(Sub() CType(rs, RsSenzaEsito).SendCommand("GP"))
        ' The reply must be six uppercase hex characters, then the decrypted Codice and Importo,
        ' then sixteen uppercase hex characters.
        Assert.Matches("^answer [0-9A-F]{6}\|ABC123\|42\|[0-9A-F]{16}$", answer)
        rs.CloseComm()
        Assert.Equal(RsEsitoObject.enCommunicationStatus.CLOSE_PORT, rs.CommunicationStatus)
        ' Opening a new port of the same name only succeeds if CloseComm let go of it.
        Using again As New IO.Ports.SerialPort(dev.Port)
            again.Open()
        End Using
    End Sub

    <Fact>
    Public Sub L17a_BadRepliesAreRetriedThenReported()
        Dim senza As RsSenzaEsito = CType(rs, RsSenzaEsito)
        ' One "nak" spoils only the first reply, so the command is sent twice and the second good
        ' reply is the answer: two frames received.
        dev.Faults.Enqueue("nak")
        Assert.Equal("answer 120|15122026", Result(Sub() senza.SendCommand("GV")))
        Assert.Equal(2, dev.Received.Count)
        ' Each fault is queued three times so every attempt fails; Received growing by exactly 3
        ' shows three attempts per command before the error event.
        Dim cases As New Dictionary(Of String, RsEsitoObject.enError) From {
            {"nak", RsEsitoObject.enError.NAK}, {"cod E12", RsEsitoObject.enError.DEVICE_CODE_ERROR}, {"type", RsEsitoObject.enError.ERROR_TYPE},
            {"address", RsEsitoObject.enError.ERROR_ADDRESS}, {"command", RsEsitoObject.enError.ERROR_COMMAND}, {"frame", RsEsitoObject.enError.TIMEOUT_ERROR},
            {"checksum", RsEsitoObject.enError.ERROR_ANSWER_RECEIVED}}
        For Each c In cases
            For i As Integer = 1 To 3
                dev.Faults.Enqueue(c.Key)
            Next
            Dim before As Integer = dev.Received.Count
            Assert.Equal("error " & c.Value.ToString(), Result(Sub() senza.SendCommand("GV")))
            Assert.Equal(before + 3, dev.Received.Count)
        Next
        ' The device code from "cod E12" is still held after the later cases.
        Assert.Equal("E12", senza.DeviceCodeError)
        ' Single() shows the error list holds only the last command's failure (the checksum case),
        ' not an accumulation.
        Assert.Equal(RsErrorObject.enErrorType.CHECKSUM_ERROR, rs.ListOfRsErrors.Single().ErrorType)

        ' XX is not in CommandRs, so it fails with ERROR_COMMAND_NOT_SUPPORTED, and the list now
        ' holds just that send failure.
        Assert.Equal("error ERROR_COMMAND_NOT_SUPPORTED", Result(Sub() senza.SendCommand("XX")))
        Assert.Equal(RsErrorObject.enErrorType.UNABLE_TO_SEND_COMMAND, rs.ListOfRsErrors.Single().ErrorType)
    End Sub

    <Fact>
    Public Sub L17a_ValuesAreCheckedByTheirTypeLetterAndTheCrc()
        Dim senza As RsSenzaEsito = CType(rs, RsSenzaEsito)
        ' Each case gives the device values, the field expected to be blamed and the error type:
        ' "12a" and "012" fail Peso's format, day 32 fails Data's date, and an empty Peso is a
        ' missing mandatory value.
        For Each bad In {({"12a", "15122026"}, "Peso", RsErrorObject.enErrorType.FORMAT_ERROR), ({"012", "15122026"}, "Peso", RsErrorObject.enErrorType.FORMAT_ERROR),
                         ({"120", "32122026"}, "Data", RsErrorObject.enErrorType.FORMAT_ERROR), ({"", "15122026"}, "Peso", RsErrorObject.enErrorType.MISSING_MANDATORY_VALUE)}
            dev.Values("GV") = bad.Item1
            Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() senza.SendCommand("GV")))
            Assert.Equal({bad.Item2, bad.Item3.ToString()}, {rs.ListOfRsErrors.Single().Name, rs.ListOfRsErrors.Single().ErrorType.ToString()})
        Next
        ' A Z value is exactly its length of letters, digits and "=".
        dev.Values("GZ") = {"AB=4"}
        Assert.Equal("answer AB=4", Result(Sub() senza.SendCommand("GZ")))
        dev.Values("GZ") = {"AB-4"}
        Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() senza.SendCommand("GZ")))
        Assert.Equal(RsErrorObject.enErrorType.FORMAT_ERROR, rs.ListOfRsErrors.Single().ErrorType)

        Dim key As String = RsUtility.CreateRC4Key()
        rs.ListOfRsDevice(0).RC4Key = key
        dev.Key = key
        ' Three crc faults use up all three attempts, so the GP reply ends as a CRC32 checksum
        ' error.
        For i As Integer = 1 To 3
            dev.Faults.Enqueue("crc")
        Next
        Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() senza.SendCommand("GP")))
        Assert.Equal(RsErrorObject.enErrorType.CRC32_CHECKSUM_ERROR, rs.ListOfRsErrors.Single().ErrorType)
        ' Still 13 characters, but different from the sender's key, so the decrypted reply is
        ' rejected.
        dev.Key = key.Substring(1) & "x"
        Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() senza.SendCommand("GP")))
    End Sub

    <Fact>
    Public Sub L17b_SectionsAreEchoedOrCheckedAsMctcText()
        ' Second device on its own port, for the RSE group at address "002".
        Dim station As New Device(Path.Combine(w.Root, "checkRs2.ini"), "RSE", "002")
        ' Check_a is the name whose .dec file is written further down for the "-dec-FILE" section.
        Dim con As New RsConEsito("RSE", "002", w.Root, "1", Path.Combine(w.CheckDir, "Check_a"), w.MctcIni, w.Root, station.Port, 9600, 1000)
        con.FileResultName = Path.Combine(w.Root, MctcFiles.Stem & ".ac2")
        Watch(con)
        ' Dispose only closes rs and dev, so Finally closes this second pair even when an
        ' assertion fails.
        Try
            Dim section As String = "[DatiLibrettoVeicolo]|Targa=AB123CD|TipoVeicolo=LEGGERO|DescrizioneVeicolo=AUTOVETTURA|Colore=BLU|Anno=2001|Alimentazione_1=METANO|Alimentazione_2=BENZINA|".Replace("|", vbCrLf)
            Assert.Equal("answer " & section, Result(Sub() con.SendCommand("SE", section)))
            station.Values("SE") = {section.Replace("AB123CD", "ZZ999ZZ")}
            Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() con.SendCommand("SE", section)))

            ' SF sends only the header; the device's section is checked as MCTC text, and a
            ' rejected value shows up both as a file error code and as a FORMAT_ERROR.
            station.Values("SF") = {section}
            Assert.Equal("answer " & section, Result(Sub() con.SendCommand("SF", "[DatiLibrettoVeicolo]")))
            station.Values("SF") = {section.Replace("BLU", "VERDE")}
            Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() con.SendCommand("SF", "[DatiLibrettoVeicolo]")))
            Assert.Equal(TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, con.FileErrorCode.Single().ErrorCode)
            Assert.Equal(RsErrorObject.enErrorType.FORMAT_ERROR, con.ListOfRsErrors.Single().ErrorType)

            ' Protected: the section comes RC4-encrypted after the salt, and is checked once decrypted.
            Dim key As String = RsUtility.CreateRC4Key()
            con.ListOfRsDevice(0).RC4Key = key
            station.Key = key
            ' SQ checks one section by equality and one against a file, and its reply is matched
            ' like GP's: hex prefix, decrypted section, hex suffix.
            Assert.Matches("^answer [0-9A-F]{6}\|" & Text.RegularExpressions.Regex.Escape(section) & "\|[0-9A-F]{16}$", Result(Sub() con.SendCommand("SQ", section)))
            ' Rules for the Misure section that SP is checked against: "2.50" passes and "2.5x" is
            ' refused.
            MctcFiles.Save(Path.Combine(w.CheckDir, "Check_a.dec"), "[Misure]|Valore=1,N,0,5,2|")
            Dim measure As String = "[Misure]" & vbCrLf & "Valore=2.50" & vbCrLf
            station.Values("SP") = {measure}
            Assert.Matches("^answer [0-9A-F]{6}\|" & Text.RegularExpressions.Regex.Escape(measure) & "\|[0-9A-F]{16}$", Result(Sub() con.SendCommand("SP", "[Misure]")))
            station.Values("SP") = {measure.Replace("2.50", "2.5x")}
            Assert.Equal("error ERROR_ANSWER_RECEIVED", Result(Sub() con.SendCommand("SP", "[Misure]")))
            Assert.Equal(TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, con.FileErrorCode.Single().ErrorCode)
        Finally
            con.CloseComm()
            station.Close()
        End Try
    End Sub

    <Fact>
    Public Sub L17c_KeysPasswordsChecksumsAndRc4()
        Dim raw As String = "0A1B2C3D4E5F60718293A4B5C6D7E8F9011223344"
        ' A 40-character source gives a 13-character key, a 3-character one gives "", and the
        ' no-argument form gives a random 13-character key.
        Dim key As String = RsUtility.CreateRC4Key(raw.Substring(0, 40))
        Assert.Equal(13, key.Length)
        Assert.Equal(ChrW(&HA1), key(0))
        Assert.Equal("", RsUtility.CreateRC4Key("123"))
        Assert.Equal(13, RsUtility.CreateRC4Key().Length)

        ' A 1024-bit modulus makes a 128-byte ciphertext, which is 172 Base64 characters (43
        ' groups of 4); the False flag decrypts with PKCS#1 v1.5 padding, and each byte maps back
        ' to one key character.
        Dim rsa As New RSACryptoServiceProvider(1024)
        Dim pub As RSAParameters = rsa.ExportParameters(False)
        Dim password As String = RsUtility.CreatePassword(key, Convert.ToBase64String(pub.Modulus), Convert.ToBase64String(pub.Exponent))
        Assert.Equal(172, password.Length)
        Assert.Equal(key, New String(rsa.Decrypt(Convert.FromBase64String(password), False).Select(Function(b) ChrW(b)).ToArray()))

        Dim cipher As New Rc4()
        ' Encrypt yields one character per byte, while Decrypt takes two uppercase hex digits per
        ' byte, hence the conversion.
        Dim secret As String = cipher.Encrypt(key, "ABC123")
        Assert.Equal("ABC123", cipher.Decrypt(key, String.Concat(secret.Select(Function(c) AscW(c).ToString("X2")))))

        ' With a TipoCollegamento entry the link digit must be the one ChecksumRSControl names.
        Dim head As String = "[Misure]|Valore=12|TipoCollegamento=RS|Firma=".Replace("|", vbCrLf)
        Dim rules As String = Nothing
        ' For each link type the rules name the link ChecksumRSControl accepts; the checksum
        ' carries the link number at index 41, and the other link's checksum is refused with
        ' ERR_MCTC_CHECKSUM_PROTOCOL.
        For Each link In {TTResult2File.Collegamento.RSSE, TTResult2File.Collegamento.RSCE}
            rules = MctcFiles.Save(Path.Combine(w.CheckDir, "Check_rs.ac2"), "[Misure]|Valore=1,N,0,5,0|TipoCollegamento=1,F,0,20,0|Firma=1,K,0,100,0|[ChecksumRSControl]|Firma=" &
                                   If(link = TTResult2File.Collegamento.RSSE, "RS SENZA ESITO", "RS CON ESITO") & "|")
            Dim sum As String = RsUtility.CreateChecksumRs(New String("A"c, 40), "12345", "01012020", "OMOL 1", link)
            Assert.Equal(CInt(link).ToString(), sum.Substring(41, 1))
            Dim part As New TTPartialMCTCFile(head & sum & vbCrLf, rules, w.MctcIni, w.Root)
            part.ReadAndCheck()
            Assert.Empty(MctcFiles.Codes(part))
            Dim other As New TTPartialMCTCFile(head & RsUtility.CreateChecksumRs(New String("A"c, 40), "12345", "01012020", "OMOL 1", If(link = TTResult2File.Collegamento.RSSE, TTResult2File.Collegamento.RSCE, TTResult2File.Collegamento.RSSE)) & vbCrLf, rules, w.MctcIni, w.Root)
            other.ReadAndCheck()
            Assert.Equal({TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_PROTOCOL}, MctcFiles.Codes(other))
        Next
        ' rules still come from the loop's last pass (RSCE); a 0 digit is refused with the same
        ' code.
        Dim zero As New TTPartialMCTCFile(head & RsUtility.CreateChecksumRs(New String("A"c, 40), "12345", "01012020", "OMOL 1", TTResult2File.Collegamento.RSSE).Remove(41, 1).Insert(41, "0") & vbCrLf, rules, w.MctcIni, w.Root)
        zero.ReadAndCheck()
        Assert.Equal({TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_PROTOCOL}, MctcFiles.Codes(zero))
    End Sub

    <Fact>
    Public Sub L18a_SerialPortListNamesThisMachinesPorts()
        Dim list As New JalbeTra.ObroLor.TTSerialPortList(JalbeTra.ObroLor.TTSerialPortList.SERIALPORT_TYPE.FRAMEWORK)
        list.ReadSerialPortList()
        ' The FRAMEWORK list names the same ports in the same order as GetPortNames, and each
        ' port's Description equals its Name.
        Assert.Equal(IO.Ports.SerialPort.GetPortNames(), list.SerialPortEnum.Select(Function(p) p.Name).ToArray())
        Assert.All(list.SerialPortEnum, Sub(p) Assert.Equal(p.Name, p.Description))
    End Sub
End Class
