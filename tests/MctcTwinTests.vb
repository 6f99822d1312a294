Imports System.Security.Cryptography
Imports JalbeTra.CyreZo
Imports Code = JalbeTra.CyreZo.TTErrorClass.enErrorCode

''' <summary>MCTC 1 and MCTC 2 twins of one vehicle, the vehicle searches and the file viewer.</summary>
Public Class MctcTwinTests
    Private ReadOnly w As New MctcFiles()
    ''' <summary>
    ''' Field initializers run in order, so w exists with its Root when this rules file is saved;
    ''' the viewer test expects its LEGGERO list, AUTOVETTURA and AUTOCARRO, as the TipoVeicolo
    ''' choices of a light vehicle.
    ''' </summary>
    Private ReadOnly rules As String = MctcFiles.Save(Path.Combine(w.Root, "CompareAccAc2.txt"),
        "[DatiLibrettoVeicolo_TipoVeicolo]|LEGGERO=AUTOVETTURA;AUTOCARRO|[Prenotazione_DataAccettazione]|@NOTCOMPARE=|[SpecialComparerSection]|Nessuna_Voce=Nessuna_Voce|")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a new MctcFiles, a signer with
    ''' a new key pair, and the shared TTCommonAccPre paths pointed at its check folder, mctc.ini
    ''' and rules file.
    ''' </summary>
    Public Sub New()
        MctcSignTests.FreshSigner(True, New RSACryptoServiceProvider(1024))
        TTCommonAccPre.CheckFileDirAcc = w.CheckDir
        TTCommonAccPre.CheckFileDirAc2 = w.CheckDir
        TTCommonAccPre.MctcIniFileName = w.MctcIni
        TTCommonAccPre.FileCompareAccAc2Path = rules
    End Sub

    ''' <summary>Writes a file of this extension under another name in the folder.</summary>
    Private Function WriteAs(name As String, extension As String, ParamArray changes() As String) As String
        ' The local named file hides the File class in case-insensitive VB, hence IO.File; the
        ' file w.Write made is renamed, not copied.
        Dim file As String = Path.Combine(w.Root, name & extension)
        IO.File.Move(w.Write(extension, changes), file)
        Return file
    End Function

    <Fact>
    Public Sub L15a_AcceptanceIsReadWithItsTwinAndPassesOnItsOutcome()
        Dim ac2 As String = w.Write(".AC2")
        ' Same stem, other extension: the ACC is found as the AC2's twin, as AliasFileName shows
        ' below.
        Dim twin As String = w.Write(".ACC")
        TTCommonAccPre.LoadCorrectFuel()
        Dim f As New TTCommonAccPre(ac2, "1")
        f.ReadFromFile()
        Assert.False(f.ContainsErrorsOrWarnings())
        Assert.True(f.Mctc1AliasExists)
        Assert.Equal(twin, f.AliasFileName)
        Assert.Equal(TTCommonAccPre.enMCTCType.ACC_MCTC_2, f.MCTCType)
        Assert.Equal(TTVehicle.enVehicleType.LIGHT_VEHICLE, f.VehicleType)
        Assert.Equal(TTResultFile.enResultValues.REGULAR, f.TestResult)
        Assert.Equal("AB123CD", f("DatiLibrettoVeicolo", "Targa"))

        ' IsFuelAcceptable gives Nothing before InvertFuel and the inverted pair after it; the
        ' twin then gets Alimentazione_1=BENZINA when written.
        Assert.Null(f.IsFuelAcceptable())
        Assert.True(f.CanInvertFuels)
        Assert.Equal({"BENZINA", "METANO"}, f.InvertFuel().Cast(Of String).ToArray())
        Assert.Equal({"BENZINA", "METANO"}, f.IsFuelAcceptable().Cast(Of String).ToArray())

        f("Vis_Freni", "Freno") = "I"
        ' The outcome set on the AC2 is copied into the twin; WriteToFile then writes both, and
        ' the AC2 gains a Checksum entry.
        f.WriteOutComeIntoAlias("Vis_Freni", "Freno")
        f.WriteToFile()
        Assert.Contains("Freno=I" & vbCrLf, File.ReadAllText(twin))
        Assert.Contains("Alimentazione_1=BENZINA" & vbCrLf, File.ReadAllText(twin))
        Assert.Contains("Checksum=", File.ReadAllText(ac2))
        File.WriteAllText(Path.ChangeExtension(ac2, "ral"), "")
        File.WriteAllText(Path.ChangeExtension(twin, "ral"), "")
        ' DeleteResFile removes the .ral of both twins, while CloseFile below leaves the twin
        ' files themselves on disk.
        f.DeleteResFile("ral")
        Assert.Empty(Directory.GetFiles(w.Root, "*.ral"))
        f.CloseFile()
        Assert.True(File.Exists(ac2) AndAlso File.Exists(twin))
    End Sub

    <Fact>
    Public Sub L15a_ATwinThatDiffersIsReported()
        Dim ac2 As String = w.Write(".AC2")
        ' The twin's stem has its third character replaced by 9 and its extension is lower case,
        ' yet it is still found as the twin; only its plate differs.
        WriteAs(MctcFiles.Stem.Substring(0, 2) & "9" & MctcFiles.Stem.Substring(3), ".acc", "Targa=ZZ999ZZ")
        Dim f As New TTCommonAccPre(ac2, "1")
        f.ReadFromFile()
        Assert.True(f.Mctc1AliasExists)
        Assert.True(f.ContainsErrorsOrWarnings())
        ' The single reported difference is ERR_MCTC_SPECIAL_CHECK_UGUALEAC2, on the Targa entry.
        Assert.Equal({Code.ERR_MCTC_SPECIAL_CHECK_UGUALEAC2}, MctcFiles.Codes(f.ErrorsList))
        Assert.Equal("Targa", f.ErrorsList(0).EntryName)

        Dim own As New TTAc2File(ac2, w.CheckDir, "1", w.MctcIni)
        own.ReadFromFile()
        ' Read alone, the AC2 counts as compatible; only CompareAccAc2Files against the twin, with
        ' the rules file, clears IsCompatibleWithAlias.
        Assert.True(own.IsCompatibleWithAlias)
        Dim other As New TTAc1File(f.AliasFileName, w.CheckDir, "1")
        other.ReadFromFile()
        own.CompareAccAc2Files(New TTConfigurationFile(rules), other)
        Assert.False(own.IsCompatibleWithAlias)
    End Sub

    <Fact>
    Public Sub L15a_BookingWithATwinBecomesTwoAcceptances()
        Dim pr2 As String = w.Write(".PR2")
        Dim twin As String = WriteAs(MctcFiles.Stem.Substring(0, 2) & "9" & MctcFiles.Stem.Substring(3), ".PRE")
        Dim f As New TTCommonAccPre(pr2, "1")
        f.ReadFromFile()
        Assert.False(f.ContainsErrorsOrWarnings())
        Assert.Equal(TTResultFile.enResultValues.NONE, f.TestResult)
        Dim dest As String = Path.Combine(w.Root, "acc")
        Directory.CreateDirectory(dest)
        ' Conversion returns the new AC2 path in dest; the PRE twin becomes an ACC under its own
        ' stem, and both source files leave the folder.
        Assert.Equal(Path.Combine(dest, MctcFiles.Stem & ".ac2"), f.ConvertPreIntoAcc(dest, "BIANCHI"))
        ' Sorting by length, then by name, fixes the order of the directory listing for the
        ' comparison.
        Assert.Equal({MctcFiles.Stem & ".ac2", Path.GetFileNameWithoutExtension(twin) & ".acc"}, Directory.GetFiles(dest).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n.Length).ThenBy(Function(n) n).ToArray())
        Assert.False(File.Exists(pr2) OrElse File.Exists(twin))
        Dim back As New TTCommonAccPre(Path.Combine(dest, MctcFiles.Stem & ".ac2"), "1")
        ' Mctc1AliasExists is true here before any ReadFromFile call.
        Assert.True(back.Mctc1AliasExists)
    End Sub

    <Fact>
    Public Sub L16a_SearchesListTheVehiclesOfALaneWithoutRepeatingTwins()
        w.Write(".AC2", "Targa=AA111AA")
        w.Write(".ACC", "Targa=AA111AA")
        WriteAs(Date.Now.ToString("yy") & "000002", ".acc", "Targa=BB222BB")
        WriteAs(Date.Now.ToString("yy") & "000003", ".ac2", "Targa=BB222BB", "Linea=2")
        ' Five files: the AA111AA twins, an ACC and an AC2 of BB222BB with different stems, that
        ' AC2 on lane 2, and an AC2 whose name starts with last year's two digits.
        WriteAs(Date.Now.AddYears(-1).ToString("yy") & "000004", ".ac2")
        Dim lane1 As TTListInfoVehicles = New TTSearchAc2File(w.Root).SearchFiles("1")
        ' Lane 1 lists only AA111AA; with no lane, two of the three AC2 files are counted.
        Assert.Equal({"AA111AA"}, lane1.Cast(Of TTVehicle).Select(Function(v) v.Plate).ToArray())
        Assert.Equal(2, New TTSearchAc2File(w.Root).SearchFiles().Count)
        Dim acc As TTVehicle = New TTSearchAc1File(w.Root, w.CheckDir).SearchFiles("1").Cast(Of TTVehicle).Single(Function(v) v.Plate = "BB222BB")
        Assert.Equal({"1", TTVehicle.enVehicleType.LIGHT_VEHICLE.ToString(), "AUTOVETTURA"}, {acc.LaneNumber, acc.Type.ToString(), acc.DescriptionValue})

        Dim all As TTListInfoVehicles = Utilities.SearchAllAccAndAc2Files(w.Root)
        ' The AA111AA twins are listed once, while the two BB222BB files, having different stems,
        ' appear twice.
        Assert.Equal({"AA111AA", "BB222BB", "BB222BB"}, all.Cast(Of TTVehicle).Select(Function(v) v.Plate).OrderBy(Function(p) p).ToArray())
        Dim doubles As TTListInfoVehicles = Utilities.GetDoublePlates(all)
        ' GetDoublePlates returns the vehicles whose plate repeats and removes them from the list
        ' it is given.
        Assert.Equal({"BB222BB", "BB222BB"}, doubles.Cast(Of TTVehicle).Select(Function(v) v.Plate).ToArray())
        Assert.Equal({"AA111AA"}, all.Cast(Of TTVehicle).Select(Function(v) v.Plate).ToArray())
        Dim plates As New TTListInfoVehicles
        For Each p In {"A", "A", "B", "B", "C"}
            Dim v As New TTVehicle
            GetType(TTVehicle).GetProperty("Plate").SetValue(v, p, Nothing)
            plates.Add(v)
        Next
        ' With plates set through reflection, A, A, B, B, C gives back B, B, A, A, and C alone
        ' stays in the list.
        Assert.Equal({"B", "B", "A", "A"}, Utilities.GetDoublePlates(plates).Cast(Of TTVehicle).Select(Function(v) v.Plate).ToArray())
        Assert.Equal({"C"}, plates.Cast(Of TTVehicle).Select(Function(v) v.Plate).ToArray())

        w.Write(".PR2")
        WriteAs(MctcFiles.Stem.Substring(0, 2) & "9" & MctcFiles.Stem.Substring(3), ".pre")
        WriteAs(Date.Now.ToString("yy") & "000005", ".PRE", "Linea=2")
        Assert.Equal(1, New TTSearchPr2File(w.Root).SearchFiles("1").Count)
        Assert.Equal(1, New TTSearchPr1File(w.Root, w.CheckDir).SearchFiles("2").Count)
        ' Of the three booking files, lane 1 finds one PR2, a lane-2 PRE search finds one, and the
        ' combined search counts two.
        Assert.Equal(2, Utilities.SearchAllPreAndPr2Files(w.Root).Count)
    End Sub

    <Fact>
    Public Sub L16b_ViewerListsChecksAndStoresAValue()
        Dim ac2 As String = w.Write(".ac2")
        w.Write(".acc")
        Dim view As New TTViewFileMCTC(ac2, w.CheckDir, w.MctcIni, TTVehicle.enVehicleType.LIGHT_VEHICLE)
        Assert.Equal(TTViewFileMCTC.enErrorLoadFile.OK, view.ErrorViewFile)
        Assert.True(view.CanModify)
        Assert.Contains("Vis_Freni", view.GetSections().Cast(Of String))
        Assert.Equal("BLU", view("DatiLibrettoVeicolo", "Colore"))

        view.CreateDataEntry("Colore")
        ' Colore's predefined values are ROSSO and BLU; VerifyNewValue rejects VERDE and accepts
        ' ROSSO.
        Assert.Equal({"ROSSO", "BLU"}, view.ListPredefinedValues.Cast(Of String).ToArray())
        Assert.False(view.VerifyNewValue("VERDE"))
        Assert.True(view.VerifyNewValue("ROSSO"))
        view.CreateDataEntry("TipoVeicolo")
        view.GetPossibleValuesLst("TipoVeicolo")
        ' For a light vehicle, the TipoVeicolo choices match the LEGGERO line of the rules file.
        Assert.Equal({"AUTOVETTURA", "AUTOCARRO"}, view.ListPredefinedValuesAcc.Cast(Of String).ToArray())

        ' The entry is created again because the last one made was TipoVeicolo, and the new value
        ' is meant for Colore.
        view.CreateDataEntry("Colore")
        view.SetNewValue("ROSSO")
        view.WriteToFile()
        view.CloseFile()
        Assert.Contains("Colore=ROSSO" & vbCrLf, File.ReadAllText(ac2))
        Dim back As New TTAc2File(ac2, w.CheckDir, "1", w.MctcIni)
        back.ReadFromFile()
        ' Reading the saved AC2 back yields no error codes, so the written file still passes its
        ' checks.
        Assert.Empty(MctcFiles.Codes(back))
        ' A booking is saved too.
        Dim pr2 As String = w.Write(".pr2")
        Dim booking As New TTViewFileMCTC(pr2, w.CheckDir, w.MctcIni, TTVehicle.enVehicleType.LIGHT_VEHICLE)
        Assert.True(booking.CanModify)
        booking.CreateDataEntry("Colore")
        booking.SetNewValue("ROSSO")
        booking.WriteToFileAndClose()
        Assert.Contains("Colore=ROSSO" & vbCrLf, File.ReadAllText(pr2))

        ' A type-Q entry lists the constants C1..Cn of its mctc.ini section.
        MctcFiles.Save(w.MctcIni, "[IdentificazioneProtocollo]|Data=01012020|[Colori]|NumeroCostanti=2|C1=BIANCO|C2=ROSSO|")
        Dim checks As String = Path.Combine(w.CheckDir, "Check_a.ac2")
        ' Colore's check line switches from type P to Q, and a PredefinedMCTCValues section points
        ' Colore at the Colori section, whose NumeroCostanti=2 gives C1 and C2.
        File.WriteAllText(checks, File.ReadAllText(checks).Replace("Colore=0,P,", "Colore=0,Q,") & "[PredefinedMCTCValues]" & vbCrLf & "Colore=Colori" & vbCrLf)
        Dim q As New TTViewFileMCTC(ac2, w.CheckDir, w.MctcIni, TTVehicle.enVehicleType.LIGHT_VEHICLE)
        q.CreateDataEntry("Colore")
        Assert.Equal({"BIANCO", "ROSSO"}, q.ListPredefinedValues.Cast(Of String).ToArray())
        ' Its check of ROSSO, stored above, closed mctc.ini; a new value is checked against it again.
        Assert.True(q.VerifyNewValue("BIANCO"))
        Assert.False(q.VerifyNewValue("BLU"))
        ' Rejecting BLU leaves exactly one ERR_MCTC_VALUE_FORMAT in FileErrorsList.
        Assert.Equal({TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT}, MctcFiles.Codes(q.FileErrorsList))
    End Sub
End Class
