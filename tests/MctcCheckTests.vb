Imports System.Security.Cryptography
Imports JalbeTra.CyreZo
Imports Code = JalbeTra.CyreZo.TTErrorClass.enErrorCode

''' <summary>MCTC booking, acceptance, result and partial files checked against check files.</summary>
Public Class MctcCheckTests
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets its own MctcFiles
    ''' folder and check files.
    ''' </summary>
    Private ReadOnly w As New MctcFiles()

    Public Sub New()
        ' This runs before each test with a new 1024-bit RSA key. L15b_WithoutAKeyTheBookingIsKept
        ' calls FreshSigner again with False.
        MctcSignTests.FreshSigner(True, New RSACryptoServiceProvider(1024))
    End Sub

    ''' <summary>
    ''' Writes a PR2 with the given changes, reads it, and requires that reading and
    ''' Utilities.IsFilePrePr2Ok give the same codes, so every case below checks both routes. Unlike
    ''' the other constructions, it passes no lane "1".
    ''' </summary>
    Private Function ReadPr2(ParamArray changes() As String) As Code()
        Dim f As New TTPr2File(w.Write(".PR2", changes), w.CheckDir, w.MctcIni)
        f.ReadFromFile()
        Assert.Equal(MctcFiles.Codes(f), MctcFiles.Codes(Utilities.IsFilePrePr2Ok(f.FileName, w.CheckDir, w.MctcIni)))
        Return MctcFiles.Codes(f)
    End Function

    <Fact>
    Public Sub L14a_GoodFilesOfEachKindHaveNoErrors()
        Dim files As CyreZo() = {New TTAc1File(w.Write(".ACC"), w.CheckDir, "1"), New TTAc2File(w.Write(".AC2"), w.CheckDir, "1", w.MctcIni),
                                 New TTPr1File(w.Write(".pre"), w.CheckDir, "1"), New TTPr2File(w.Write(".pr2"), w.CheckDir, "1", w.MctcIni)}
        ' f is declared As Object so that ReadFromFile and VehicleType bind late on each kind. All
        ' four must read as a light vehicle, although Text writes LEGGERO for the two extensions
        ' ending in 2 and AUTOVETTURA for the others.
        For Each f As Object In files
            f.ReadFromFile()
            Assert.Empty(MctcFiles.Codes(f))
            Assert.Equal(TTVehicle.enVehicleType.LIGHT_VEHICLE, f.VehicleType)
        Next
        ' The Utilities checks must find nothing on the first three files, and the ini path is
        ' passed only to the AC2 check.
        Assert.Equal(0, Utilities.IsFileAccAc2Ok(files(0).FileName, w.CheckDir).Count)
        Assert.Equal(0, Utilities.IsFileAccAc2Ok(files(1).FileName, w.CheckDir, w.MctcIni).Count)
        Assert.Equal(0, Utilities.IsFilePrePr2Ok(files(2).FileName, w.CheckDir).Count)
    End Sub

    <Fact>
    Public Sub L14a_EachBrokenRuleGivesItsCode()
        ' A change may hold "|": Anno=2001|Note=OK becomes two lines and adds the optional Note.
        ' Dropping DataAccettazione is allowed because it is listed as optional too.
        Assert.Empty(ReadPr2("Anno=2001|Note=OK"))
        Assert.Empty(ReadPr2("-DataAccettazione"))
        ' Each case breaks one rule of Check_a.pr2: Targa missing, an entry the rules lack, Targa
        ' empty, letters in numbers, 31 February, 29 February 1900 (not a leap year), VERDE
        ' outside ROSSO-BLU where BLU passes, and a booking date that is not today.
        Assert.Equal({Code.ERR_MCTC_ENTRIES_NOT_FOUND}, ReadPr2("-Targa"))
        Assert.Equal({Code.ERR_MCTC_ENTRIES_NOT_REQUIRED}, ReadPr2("Colore=BLU", "Anno=2001|Extra=1"))
        Assert.Equal({Code.ERR_MCTC_MANDATORY_VALUE}, ReadPr2("Targa="))
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT}, ReadPr2("Linea=x"))
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT}, ReadPr2("Anno=20x1"))
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT}, ReadPr2("DataAccettazione=31022020"))
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT}, ReadPr2("DataAccettazione=29021900"))
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT}, ReadPr2("Colore=VERDE"))
        Assert.Equal({Code.ERR_MCTC_SPECIAL_CHECK_TODAY}, ReadPr2("DataPrenotazione=01012001"))
        ' With lane "1" given, Linea=2 is refused while Linea=0 is accepted.
        Dim lane As New TTPr2File(w.Write(".PR2", "Linea=2"), w.CheckDir, "1", w.MctcIni)
        lane.ReadFromFile()
        Assert.Equal({Code.ERR_NUMBER_LANE}, MctcFiles.Codes(lane))
        Dim anyLane As New TTPr2File(w.Write(".PR2", "Linea=0"), w.CheckDir, "1", w.MctcIni)
        anyLane.ReadFromFile()
        Assert.Empty(MctcFiles.Codes(anyLane))
        ' Renaming the good file with last year's two digits in the stem is refused as a file name
        ' error.
        Dim lastYear As String = Path.Combine(w.Root, Date.Now.AddYears(-1).ToString("yy") & "000001.PR2")
        File.Move(w.Write(".PR2"), lastYear)
        Dim old As New TTPr2File(lastYear, w.CheckDir, "1", w.MctcIni)
        old.ReadFromFile()
        Assert.Equal({Code.ERR_FILE_NAME}, MctcFiles.Codes(old))
        ' An optional entry whose name holds "TO" is optional like any other, not a range.
        Dim rules As String = Path.Combine(w.CheckDir, "Check_a.pr2")
        ' The rules file is edited in place for this test only. The written PR2 has no Motore
        ' line, so no error is expected.
        File.WriteAllText(rules, File.ReadAllText(rules).Replace("Note=0,F,0,30,0", "Note=0,F,0,30,0" & vbCrLf & "Motore=0,F,0,20,0").Replace("1=DatiLibrettoVeicolo-Note", "1=DatiLibrettoVeicolo-Note" & vbCrLf & "3=DatiLibrettoVeicolo-Motore"))
        Assert.Empty(ReadPr2())
        ' ABS_DIFF_MAGGIORE: the year must lie more than 5 from 2000.
        File.WriteAllText(rules, File.ReadAllText(rules).Replace("1=Prenotazione-DataPrenotazione-TODAY", "1=Prenotazione-DataPrenotazione-TODAY" & vbCrLf & "2=DatiLibrettoVeicolo-Anno-([,Prenotazione,Linea,N][UGUALE][1])[CONFRONTO](ABS_DIFF_MAGGIORE{2000;5})"))
        ' Anno 2001 lies 1 from 2000, not more than 5, so the special check fails. Anno=2010 lies
        ' 10 away and passes.
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK}, ReadPr2())
        Assert.Empty(ReadPr2("Anno=2010"))
    End Sub

    <Fact>
    Public Sub L14a_AcceptanceChecksumFollowsTheKFormat()
        Dim signed As String = File.ReadAllText(w.Write(".AC2"))
        ' The checksum is everything after "Checksum=", with the trailing line break removed.
        Dim sum As String = signed.Substring(signed.IndexOf("Checksum=") + 9).TrimEnd()
        ' Positions follow the layout the checksum pattern further down asserts: 172 base64
        ' characters, five digits from 172, eight date digits from 177, the digit 1 at 185, then
        ' the rest. Each case spoils one part: a letter among the five digits, day 32, a 2 in
        ' place of the 1, the rest cut off, and the first 172 characters dropped.
        Dim cases As New Dictionary(Of String, Code) From {
            {sum.Substring(0, 172) & "x2345", Code.ERR_MCTC_CHECKSUM_ID},
            {sum.Substring(0, 177) & "32132020", Code.ERR_MCTC_CHECKSUM_KEYDATE},
            {sum.Substring(0, 185) & "2" & sum.Substring(186), Code.ERR_MCTC_CHECKSUM_PROTOCOL},
            {sum.Substring(0, 186), Code.ERR_MCTC_CHECKSUM_HOMOL},
            {sum.Substring(172), Code.ERR_MCTC_VALUE_FORMAT}}
        For Each c In cases
            ' Only the checksum text is replaced, so each file differs from the signed one in that
            ' single part.
            File.WriteAllText(Path.Combine(w.Root, MctcFiles.Stem & ".AC2"), signed.Replace(sum, c.Key))
            Assert.Equal({c.Value}, MctcFiles.Codes(Utilities.IsFileAccAc2Ok(Path.Combine(w.Root, MctcFiles.Stem & ".AC2"), w.CheckDir, w.MctcIni)))
        Next
    End Sub

    <Fact>
    Public Sub L14b_ResultFileIsCreatedThenCheckedWithItsType()
        Dim name As String = Path.Combine(w.Root, MctcFiles.Stem & ".acc")
        Dim made As New TTResultFile(name)
        Dim section As String = ""
        For Each line As String In MctcFiles.Text(".acc").Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
            ' Section lines set the current section, and other lines are split at "=", so Linea=1
            ' under [Prenotazione] becomes made("Prenotazione", "Linea") = "1". A value holding
            ' "=" would be cut at it.
            If line.StartsWith("[") Then section = line.Trim("["c, "]"c) Else made(section, line.Split("="c)(0)) = line.Split("="c)(1)
        Next
        made.WriteToFileAndClose()
        Dim back As New TTResultFile(name, w.CheckDir, TTVehicle.enVehicleType.LIGHT_VEHICLE, w.MctcIni)
        ' Read back with the check folder and the ini, the file is recognised as RESULT_MCTC_1
        ' with no errors.
        Assert.Equal(TTResultFile.enResultMCTCType.RESULT_MCTC_1, back.ReadFromFileAndCheckTypeFile())
        Assert.Empty(MctcFiles.Codes(back))

        ' NumVersioneProtocollo=300 is added after Esito, and Colore is set outside its predefined
        ' values. The type falls to NONE, and the only code expected is the protocol-version one.
        MctcFiles.Save(name, MctcFiles.Text(".acc", "Esito=P|NumVersioneProtocollo=300", "Colore=NERO"))
        Dim wrong As New TTResultFile(name, w.CheckDir, TTVehicle.enVehicleType.LIGHT_VEHICLE, w.MctcIni)
        Assert.Equal(TTResultFile.enResultMCTCType.NONE, wrong.ReadFromFileAndCheckTypeFile())
        Assert.Equal({Code.ERR_MCTC_PROTOCOL_VERSION}, MctcFiles.Codes(wrong))
    End Sub

    <Fact>
    Public Sub L14c_PartialTextIsCheckedAgainstItsSection()
        Dim rules As String = Path.Combine(w.CheckDir, "Check_a.ac2")
        Dim section As String = "[DatiLibrettoVeicolo]|Targa=AB123CD|TipoVeicolo=LEGGERO|DescrizioneVeicolo=AUTOVETTURA|Colore=BLU|Anno=2001|Alimentazione_1=METANO|Alimentazione_2=BENZINA|".Replace("|", vbCrLf)
        ' Only the DatiLibrettoVeicolo section is checked, against the Check_a.ac2 rules, with
        ' Root as the last argument.
        Dim good As New TTPartialMCTCFile(section, rules, w.MctcIni, w.Root)
        good.ReadAndCheck()
        Assert.Empty(MctcFiles.Codes(good))
        Dim bad As New TTPartialMCTCFile(section.Replace("BLU", "VERDE"), rules, w.MctcIni, w.Root)
        bad.ReadAndCheck()
        Assert.Equal({Code.ERR_MCTC_VALUE_FORMAT}, MctcFiles.Codes(bad))
        ' A check file with a single N entry in a [Misure] section: 2.50 passes and 2.5x gives a
        ' format error.
        Dim decimals As String = MctcFiles.Save(Path.Combine(w.CheckDir, "Check_d.ac2"), "[Misure]|Valore=1,N,0,5,2|")
        Dim values As New Dictionary(Of String, Code()) From {{"2.50", {}}, {"2.5x", {Code.ERR_MCTC_VALUE_FORMAT}}}
        For Each v In values
            Dim part As New TTPartialMCTCFile("[Misure]" & vbCrLf & "Valore=" & v.Key & vbCrLf, decimals, w.MctcIni, w.Root)
            part.ReadAndCheck()
            Assert.Equal(v.Value, MctcFiles.Codes(part))
        Next
    End Sub

    <Fact>
    Public Sub L15b_BookingsBecomeAcceptancesWithTheirResultSections()
        Dim pre As New TTPr1File(w.Write(".pre"), w.CheckDir, "1")
        pre.ReadFromFile()
        Dim acc As String = Path.ChangeExtension(pre.FileName, ".ACC")
        ' Converting turns the booking into an acceptance: the .pre file is gone, and
        ' DataAccettazione is filled with today's date. The three result sections are appended
        ' with the given time and operator and with empty Freno and Esito, and no checksum is
        ' written.
        pre.ConvertPreIntoAcc(acc, "BIANCHI", "093000")
        Assert.False(File.Exists(Path.Combine(w.Root, MctcFiles.Stem & ".pre")))
        Dim text As String = File.ReadAllText(acc)
        Assert.Contains("Targa=AB123CD" & vbCrLf, text)
        Assert.Contains("DataAccettazione=" & MctcFiles.Today & vbCrLf, text)
        Assert.Contains("[Vis_IdentificazioneVeicolo]" & vbCrLf & "OraInizioControlli=093000" & vbCrLf & "Operatore=BIANCHI" & vbCrLf & "[Vis_Freni]" & vbCrLf & "Freno=" & vbCrLf & "[EsitoComplessivo]" & vbCrLf & "Esito=" & vbCrLf, text)
        Assert.DoesNotContain("Checksum", text)

        Dim pr2 As New TTPr2File(w.Write(".pr2"), w.CheckDir, "1", w.MctcIni)
        pr2.ReadFromFile()
        Dim ac2 As String = Path.ChangeExtension(pr2.FileName, ".ac2")
        pr2.ConvertPreIntoAcc(ac2, "BIANCHI", "093000")
        Assert.False(File.Exists(pr2.FileName))
        ' Esito is filled in by text replacement, so the acceptance is complete before it is read
        ' and rewritten.
        File.WriteAllText(ac2, File.ReadAllText(ac2).Replace("Esito=" & vbCrLf, "Esito=P" & vbCrLf))
        Dim back As New TTAc2File(ac2, w.CheckDir, "1", w.MctcIni)
        back.ReadFromFile()
        Assert.Empty(MctcFiles.Codes(back))
        ' Writing back keeps the file error-free and ends it with a Checksum line after Esito=P,
        ' in the layout the pattern spells out.
        back.WriteToFile()
        Assert.Empty(MctcFiles.Codes(back))
        Assert.Matches("Esito=P\r\nChecksum=[A-Za-z0-9=+/]{172}[0-9]{5}[0-9]{8}1.+\r\n$", File.ReadAllText(ac2))
    End Sub

    <Fact>
    Public Sub L15b_WithoutAKeyTheBookingIsKept()
        Dim pr2 As New TTPr2File(w.Write(".pr2"), w.CheckDir, "1", w.MctcIni)
        pr2.ReadFromFile()
        ' The signer is reset without a key after the booking has been read. The conversion then
        ' leaves the .pr2 in place and writes no .ac2.
        MctcSignTests.FreshSigner(False)
        Dim ac2 As String = Path.ChangeExtension(pr2.FileName, ".ac2")
        pr2.ConvertPreIntoAcc(ac2, "BIANCHI")
        Assert.True(File.Exists(Path.Combine(w.Root, MctcFiles.Stem & ".pr2")))
        Assert.False(File.Exists(ac2))
    End Sub
End Class
