Imports JalbeTra.CyreZo

''' <summary>JalbeTra's INI classes, on files each test makes in its own folder.</summary>
Public Class ConfigurationFileTests
    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named by a GUID in "N" form (32 hex
    ''' digits, no dashes), so the files of one test never meet those of another.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "jalbetra-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the folder exists before any Write call in
    ''' that test.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    ''' <summary>
    ''' Files are stored with CRLF line ends, because each LF in the text becomes CRLF:
    ''' "[Main]\nX=1\n" is written as "[Main]\r\nX=1\r\n". Text that already holds CRLF would gain a
    ''' second CR.
    ''' </summary>
    Private Function Write(name As String, text As String) As String
        Dim f As String = Path.Combine(dir, name)
        File.WriteAllText(f, text.Replace(vbLf, vbCrLf))
        Return f
    End Function

    <Fact>
    Public Sub L13a_IniFileIsReadChangedWrittenAndReadBack()
        ' The file has two sections. After the round trip, Port holds the new value and the whole
        ' Old section is gone.
        Dim f As String = Write("a.ini", "[Main]" & vbLf & "Name=Bench" & vbLf & "Port=COM1" & vbLf & "[Old]" & vbLf & "X=1" & vbLf)
        Dim ini As New TTConfigurationFile(f)
        ini.ReadFromFile()
        Assert.False(ini.ContainsErrorsOrWarnings())
        Assert.Equal("Bench", ini("Main", "Name"))
        ' GetSections and GetEntries give their names in file order, and Cast turns the
        ' collections into arrays for comparison.
        Assert.Equal({"Main", "Old"}, ini.GetSections().Cast(Of String).ToArray())
        Assert.Equal({"Name", "Port"}, ini.GetEntries("Main").Cast(Of String).ToArray())
        ini("Main", "Port") = "/dev/ttyS0"
        ini.RemoveSection("Old")
        ' WriteToFileAndClose saves the edits and releases the file, so a second object can read
        ' it.
        ini.WriteToFileAndClose()

        Dim back As New TTConfigurationFile(f)
        back.ReadFromFile()
        Assert.False(back.ContainsErrorsOrWarnings())
        Assert.Equal("/dev/ttyS0", back("Main", "Port"))
        Assert.Equal({"Main"}, back.GetSections().Cast(Of String).ToArray())
        back.CloseFile()
        ' The written file ends with a CRLF after its last entry, which ReadFromFile requires, as
        ' the next test shows.
        Assert.EndsWith(vbCrLf, File.ReadAllText(f))
    End Sub

    <Fact>
    Public Sub L13a_MissingFileSectionOrEntryAndMissingCrLfAreReportedNotThrown()
        ' A file that does not exist is reported as ERR_FIND_FILE in the object's error list
        ' rather than by an exception.
        Dim missing As New TTConfigurationFile(Path.Combine(dir, "none.ini"))
        missing.ReadFromFile()
        Assert.Contains(TTErrorClass.enErrorCode.ERR_FIND_FILE, MctcFiles.Codes(missing))
        ' The file is rewritten so its last entry has no CRLF after it. ReadFromFile then reports
        ' ERR_FILE_FORMAT.
        Dim noCrLf As New TTConfigurationFile(Write("b.ini", "[Main]" & vbLf & "Name=Bench"))
        File.WriteAllText(noCrLf.FileName, "[Main]" & vbCrLf & "Name=Bench")
        noCrLf.ReadFromFile()
        Assert.Contains(TTErrorClass.enErrorCode.ERR_FILE_FORMAT, MctcFiles.Codes(noCrLf))
        Dim good As New TTConfigurationFile(Write("b2.ini", "[Main]" & vbLf & "Name=Bench" & vbLf))
        good.ReadFromFile()
        ' A missing section or entry reads as an empty string and adds one code each. The exact
        ' two-element list shows that each lookup adds nothing else and that codes keep the order
        ' of the calls.
        Assert.Equal("", good("Nope", "Name"))
        Assert.Equal("", good("Main", "Nope"))
        Assert.Equal({TTErrorClass.enErrorCode.ERR_SECTION_NOT_FOUND, TTErrorClass.enErrorCode.ERR_ENTRY_NOT_FOUND}, MctcFiles.Codes(good))
    End Sub

    <Fact>
    Public Sub L13b_ModelAddsMissingEntriesAndRemovesUnknownOnes()
        ' Model entries have the form type;Default:value;allowed values; and ALL_OTHER_VALUES lets
        ' any value stand. Lang is missing from the file, Mode holds FAST, which the model does
        ' not list, and Extra and the section Gone are absent from the model.
        Dim model As String = Write("m.mdl", "[Main]" & vbLf & "Name=S;Default:Bench;ALL_OTHER_VALUES;" & vbLf & "Lang=S;Default:ENG;ITA;" & vbLf & "Mode=S;Default:WORK;DEMO;" & vbLf)
        Dim f As String = Write("c.ini", "[Main]" & vbLf & "Name=Mine" & vbLf & "Mode=FAST" & vbLf & "Extra=1" & vbLf & "[Gone]" & vbLf & "Y=2" & vbLf)
        Dim ini As New TTConfigurationFile(f, model)
        ini.ReadFromFile()
        Assert.False(ini.ContainsErrorsOrWarnings(), String.Join(",", MctcFiles.Codes(ini)))
        ' Name keeps the file's value because any value is allowed. Lang is added with its
        ' default, and Mode, being outside WORK and DEMO, falls back to WORK.
        Assert.Equal("Mine", ini("Main", "Name"))
        Assert.Equal("ENG", ini("Main", "Lang"))
        Assert.Equal("WORK", ini("Main", "Mode"))
        Assert.Equal({"Main"}, ini.GetSections().Cast(Of String).ToArray())
        ' Added and removed names are recorded per section. ReadFromFile has already rewritten the
        ' file on disk, as the text read back shows.
        Assert.Contains("Lang", ini.UpdatedSectionsAndEnitres.GetValues("Main"))
        Assert.NotNull(ini.RemovedSectionsAndEnitres.GetValues("Gone"))
        Dim text As String = File.ReadAllText(f)
        Assert.Contains("Lang=ENG" & vbCrLf, text)
        Assert.DoesNotContain("Extra", text)

        ' A model entry without its ";" fields is a faulty model.
        Dim broken As New TTConfigurationFile(Write("g.ini", "[Main]" & vbLf & "Name=Mine" & vbLf), Write("b.mdl", "[Main]" & vbLf & "Name=S" & vbLf))
        broken.ReadFromFile()
        Assert.Contains(TTErrorClass.enErrorCode.ERR_INI_MODEL_FILE, MctcFiles.Codes(broken))
    End Sub

    <Fact>
    Public Sub L13a_WriteWithoutReadMergesIntoTheFile()
        ' The file spells its section "[main]" and its entry "name" in lower case, while the
        ' caller writes "Main" and "Name".
        Dim f As String = Write("d.ini", "[main]" & vbLf & "name=Old" & vbLf & "Keep=1" & vbLf & "[Other]" & vbLf & "Z=9" & vbLf)
        Dim ini As New TTConfigurationFile(f)
        ini("Main", "Name") = "New"
        ini("Main", "Added") = "2"
        ini("Fresh", "A") = "B"
        ' With no ReadFromFile first, WriteToFile merges into what is on disk. The section is
        ' matched whatever its case and keeps its header, and the entry takes the caller's
        ' spelling and value. Existing entries keep their place, new entries go at the end of
        ' their section, and new sections go at the end of the file.
        ini.WriteToFile()
        Assert.False(ini.ContainsErrorsOrWarnings())
        Assert.Equal("[main]" & vbCrLf & "Name=New" & vbCrLf & "Keep=1" & vbCrLf & "Added=2" & vbCrLf & "[Other]" & vbCrLf & "Z=9" & vbCrLf & "[Fresh]" & vbCrLf & "A=B" & vbCrLf, File.ReadAllText(f))

        ' When the file does not exist yet, WriteToFile creates it holding only the section and
        ' entry that were set.
        Dim created As New TTConfigurationFile(Path.Combine(dir, "new.ini"))
        created("S", "K") = "V"
        created.WriteToFile()
        Assert.Equal("[S]" & vbCrLf & "K=V" & vbCrLf, File.ReadAllText(created.FileName))
    End Sub

    ''' <summary>A line in DaldaRex's format: a seed, then each character XOR-ed with its generator.</summary>
    Private Shared Function DaldaRexLine(text As String, seed As Integer) As String
        ' pair turns v into two characters: "A" plus v mod 26, then "9" minus v \ 26. For the seed
        ' 17 that gives "R9", and for 201 it gives "T2" (201 = 7 × 26 + 19). Any v below 260 gives
        ' a digit as the second character.
        Dim pair As Func(Of Integer, String) = Function(v) ChrW(65 + v Mod 26) & ChrW(57 - v \ 26)
        Dim line As String = pair(seed)
        For Each c As Char In text
            ' The seed advances before each character, and only its upper eight bits (0 to 255)
            ' are XOR-ed with the character code.
            seed = (seed * 5737 + 1) Mod 65536
            line &= pair(AscW(c) Xor (seed >> 8))
        Next
        Return line
    End Function

    <Fact>
    Public Sub L13c_ModelTakesValuesFromConfigDat()
        ' The dat file holds "first" and then "Workshop 7", and the model's Config_Dat entry gives
        ' Main/Name the value "Workshop 7" from it.
        Dim model As String = Write("n.mdl", "[Main]" & vbLf & "Name=S;Default:Bench;ALL_OTHER_VALUES;" & vbLf & "[Config_Dat]" & vbLf & "1=Main-Name-1-([0,250,S])[VALORE]" & vbLf)
        Dim dat As String = Path.Combine(dir, "config.dat")
        File.WriteAllText(dat, DaldaRexLine("first", 17) & vbCrLf & DaldaRexLine("Workshop 7", 201) & vbCrLf)
        Dim ini As New TTConfigurationFile(Write("e.ini", "[Main]" & vbLf), model, dat)
        ini.ReadFromFile()
        Assert.Equal("Workshop 7", ini("Main", "Name"))

        ' Without the dat file, the model's default Bench applies.
        Dim noDat As New TTConfigurationFile(Write("f.ini", "[Main]" & vbLf), model, Path.Combine(dir, "none.dat"))
        noDat.ReadFromFile()
        Assert.Equal("Bench", noDat("Main", "Name"))

        ' A four-digit-year date takes the target's separators, with no format letters in it.
        File.WriteAllText(dat, DaldaRexLine("first", 17) & vbCrLf & DaldaRexLine("31122025", 201) & vbCrLf)
        Dim dated As New TTConfigurationFile(Write("i.ini", "[Main]" & vbLf), Write("d.mdl", "[Main]" & vbLf & "Day=S;Default:none;ALL_OTHER_VALUES;" & vbLf & "[Config_Dat]" & vbLf & "1=Main-Day-1-([0,8,ddMMyyyy])[DIVENTA][dd/MM/yy]" & vbLf), dat)
        dated.ReadFromFile()
        ' Only the day and month are checked, as the prefix "31/12/".
        Assert.StartsWith("31/12/", dated("Main", "Day"))
    End Sub

    <Fact>
    Public Sub L13d_SafeIniCarriesItsIntegrityCode()
        Dim f As String = Path.Combine(dir, "safe.ini")
        ' Written without a prior read, the safe file gets an IntegrityChecks section placed first
        ' with a hex IntegrityCode, and a blank line at the very end.
        Dim safe As New TTSafeConfigurationFile(f)
        safe("Main", "Level") = "3"
        safe.WriteToFile()
        Assert.False(safe.ContainsErrorsOrWarnings(), String.Join(",", MctcFiles.Codes(safe)))
        Assert.Matches("^\[IntegrityChecks\]\r\nIntegrityCode=[0-9A-F]+\r\n\[Main\]\r\nLevel=3\r\n\r\n$", File.ReadAllText(f))

        Dim back As New TTSafeConfigurationFile(f)
        back.ReadFromFile()
        Assert.False(back.ContainsErrorsOrWarnings(), String.Join(",", MctcFiles.Codes(back)))
        Assert.Equal("3", back("Main", "Level"))
        ' Changing a value through the class and writing again keeps the code valid, so a fresh
        ' read finds no errors.
        back("Main", "Level") = "4"
        back.WriteToFileAndClose()
        Dim again As New TTSafeConfigurationFile(f)
        again.ReadFromFile()
        Assert.False(again.ContainsErrorsOrWarnings(), String.Join(",", MctcFiles.Codes(again)))

        ' A hand edit that bypasses the class leaves the stored code stale, and reading then
        ' reports ERR_CHECKSUM_ERROR.
        File.WriteAllText(f, File.ReadAllText(f).Replace("Level=4", "Level=9"))
        Dim edited As New TTSafeConfigurationFile(f)
        edited.ReadFromFile()
        Assert.Contains(TTErrorClass.enErrorCode.ERR_CHECKSUM_ERROR, MctcFiles.Codes(edited))
    End Sub

    ''' <summary>
    ''' The member's name is what the registry is queried by, either as a string or as the enum
    ''' value.
    ''' </summary>
    Public Enum Alias1
        BenchIni
    End Enum

    <Fact>
    Public Sub L13e_AliasRegistryFindsTheOpenFile()
        Dim f As String = Write("g.ini", "[Main]" & vbLf & "Name=Bench" & vbLf)
        Dim byAlias As New TTConfigFileByAlias(f, "", False, Alias1.BenchIni, False)
        byAlias.ReadFromFile()
        ' After ReadFromFile the alias finds this very object, by name or by enum value. After
        ' WriteToFileAndClose it finds nothing.
        Assert.Same(byAlias, Common.GetIniByAlias("BenchIni"))
        Assert.Same(byAlias, Common.GetIniByAlias(Alias1.BenchIni))
        Assert.Equal("Bench", Common.GetIniByAlias(Alias1.BenchIni)("Main", "Name"))
        byAlias("Main", "Name") = "Other"
        byAlias.WriteToFileAndClose()
        Assert.Null(Common.GetIniByAlias("BenchIni"))
        Assert.Contains("Name=Other" & vbCrLf, File.ReadAllText(f))
    End Sub

    <Fact>
    Public Sub L18b_SectionTextParsesBackToTheSameSection()
        ' SameAs ignores the order of entries but not their values. ToString gives text that
        ' parses back to an equal section.
        Dim section As New TTSection("[Dati]" & vbCrLf & "Targa=AB123CD" & vbCrLf & "Km=100" & vbCrLf)
        Assert.True(section.SameAs("[Dati]" & vbCrLf & "Km=100" & vbCrLf & "Targa=AB123CD" & vbCrLf))
        Assert.False(section.SameAs("[Dati]" & vbCrLf & "Targa=AB123CD" & vbCrLf & "Km=101" & vbCrLf))
        Assert.True(New TTSection(section.ToString()).SameAs(section))
    End Sub

    <Fact>
    Public Sub L18b_PathValuesResolveHere()
        Dim work As String = Environment.CurrentDirectory
        Dim bin As String = Path.Combine(dir, "app", "bin")
        Directory.CreateDirectory(bin)
        Try
            ' CreatePathValue resolves against the current directory, so the test moves into
            ' app/bin and restores the old directory in Finally. "**" is the parent of the current
            ' folder (bin → app) and "*" its root, so "**\Cfg\a.ini" gives dir/app/Cfg/a.ini.
            Environment.CurrentDirectory = bin
            Assert.Equal(Path.Combine(dir, "app", "Cfg", "a.ini"), Path.GetFullPath(Utilities.CreatePathValue("**\Cfg\a.ini")))
            Assert.Equal(Path.Combine(dir, "Fluent"), Path.GetFullPath(Utilities.CreatePathValue("**\..\Fluent")))
            Assert.Equal(Path.GetPathRoot(bin) & "tmp", Utilities.CreatePathValue("*\tmp"))
        Finally
            Environment.CurrentDirectory = work
        End Try
    End Sub

    <Fact>
    Public Sub L18b_VerifyListOfFileComparesTheCopies()
        Dim a As String = Write("h1.ini", "[Main]" & vbLf & "Name=Bench" & vbLf)
        Directory.CreateDirectory(Path.Combine(dir, "copy"))
        Dim same As String = Path.Combine(dir, "copy", "h1.ini")
        File.WriteAllText(same, "[Main]" & vbCrLf & "Name=Bench" & vbCrLf)
        Dim other As String = Path.Combine(dir, "copy", "h2.ini")
        File.WriteAllText(other, "[Main]" & vbCrLf & "Name=Other" & vbCrLf)
        ' h1 in the test folder and copy/h1 hold the same CRLF text, so the list verifies.
        ' Replacing the second entry with a file holding another value makes it fail.
        Dim list As New Specialized.StringCollection
        list.AddRange({a, same})
        Assert.True(Utilities.VerifyListOfFile(list))
        list(1) = other
        Assert.False(Utilities.VerifyListOfFile(list))
    End Sub
End Class
