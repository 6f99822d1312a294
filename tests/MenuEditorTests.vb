Imports System.Drawing
Imports JalbeTra.CyreZo
Imports JalbeTra.ObroLor
Imports JalbeTra.ValsaTra

''' <summary>JalbeTra's menu tiles, list editor, bench set-up and vehicle picker on a form.</summary>
Public Class MenuEditorTests
    ''' <summary>
    ''' Each instance works in its own temp folder with a GUID name, created by the constructor
    ''' before each test.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "menus-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    ''' <summary>A shell script that adds its name to ran.txt.</summary>
    Private Function Script(name As String) As String
        ' The script appends its own name as a line to ran.txt in the test folder and is marked
        ' executable with chmod, so it needs /bin/sh and chmod.
        Dim file As String = Path.Combine(dir, name & ".sh")
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo " & name & " >> " & Path.Combine(dir, "ran.txt") & vbLf)
        Process.Start("chmod", "+x " & file).WaitForExit()
        Return file
    End Function

    ''' <summary>Writes a file of CRLF lines in the folder.</summary>
    Private Function Lines(name As String, ParamArray text As String()) As String
        Dim file As String = Path.Combine(dir, name)
        ' Lines are joined with CRLF, and the file ends with one, the line end the INI reader
        ' expects.
        IO.File.WriteAllText(file, String.Join(vbCrLf, text) & vbCrLf)
        Return file
    End Function

    Private Function Ran() As String
        Dim file As String = Path.Combine(dir, "ran.txt")
        ' The lines of ran.txt are joined with spaces and trimmed, so "only\nsecond\n" reads "only
        ' second". With no file yet, the result is "".
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file).Replace(vbLf, " ").Trim(), "")
    End Function

    ''' <summary>Shows the controls on a form and saves a screenshot of it when SHOTS names a folder.</summary>
    Private Shared Function Stage(name As String, size As Size, ParamArray controls As Control()) As Form
        ' The form sits at the screen origin so that Shot can copy the screen from its Location.
        Dim f As New Form With {.Text = name, .ClientSize = size, .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
        f.Controls.AddRange(controls)
        f.Show()
        Shot(f, name)
        Return f
    End Function

    Private Shared Sub Shot(f As Form, name As String)
        ' Settle runs even without SHOTS, so callers always get a painted, idle form.
        DisplayTests.Settle()
        If Environment.GetEnvironmentVariable("SHOTS") Is Nothing Then Exit Sub
        Using bmp As New Bitmap(f.Width, f.Height), g As Graphics = Graphics.FromImage(bmp)
            ' The whole window, frame included, is copied from the screen at the form's position.
            g.CopyFromScreen(f.Location, Point.Empty, f.Size)
            bmp.Save(Path.Combine(Environment.GetEnvironmentVariable("SHOTS"), name & ".png"))
        End Using
    End Sub

    ''' <summary>Clicks a menu item as the mouse does: the menu reports it, and the item runs.</summary>
    Private Shared Sub Choose(menu As ToolStrip, index As Integer)
        ' ItemClicked is raised through the protected OnItemClicked, as a mouse click would raise
        ' it, and then PerformClick runs the item's own Click.
        menu.GetType().GetMethod("OnItemClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(menu, {New ToolStripItemClickedEventArgs(menu.Items(index))})
        menu.Items(index).PerformClick()
    End Sub

    <Fact>
    Public Sub L10_TilesStartTheirProgramOrOpenAMenuAndKeepTheChoice()
        ' Single has one item, so its tile runs that item at once. Tools has three items: two
        ' SPX_USE entries handled by the caller and one program. Info's second field is plain text
        ' for Single and a message ID for Tools.
        Dim ini As String = Lines("menu.ini", "[Single]", "Info=SPX|Single|Item1", "ImgPath=", "Item1=SPX|Only|" & Script("only"),
            "[Tools]", "Info=SPX|1300|", "ImgPath=", "Item1=SPX_USE|Notes", "Item2=SPX|Second|" & Script("second"), "Item3=SPX_USE|Help")
        Dim cfg As New TTConfigurationFile(ini)
        cfg.ReadFromFile()
        ' The menu items load IMG/ok.ico from the working folder, the library's folder.
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim used As New List(Of String)
        ' UserItemClicked is a shared event, so the handler is removed in Finally to keep it from
        ' firing in other tests.
        Dim onUse As TTButtonMenu.UserItemClickedEventHandler = Sub(id) used.Add(id)
        AddHandler TTButtonMenu.UserItemClicked, onUse
        Try
            Run(Sub()
                    Dim english As New RenvoNia(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MsgJalbeTra.ENG"))
                    Dim one As New TTButtonMenu("Single", cfg, english)
                    Dim tools As New TTButtonMenu("Tools", cfg, english)
                    Dim f As Form = Stage("L10", New Size(1100, 560), one, tools)
                    ' The second tile is laid out on the same row, 205 pixels to the right of the
                    ' first.
                    Assert.Equal(one.Top, tools.Top)
                    Assert.Equal(one.Left + 205, tools.Left)
                    ' Single shows its text as written, and Tools shows the English message file's
                    ' text for its ID.
                    Assert.Equal({"Single", "No vehicles found"}, {one.Text, tools.Text})

                    one.PerformClick()
                    Assert.Equal("only", Ran())

                    tools.PerformClick()
                    Dim menu As ContextMenuStrip = tools.ContextMenuStrip
                    Assert.True(menu.Visible)
                    Assert.Equal({"Notes", "Second", "Help"}, menu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
                    Shot(f, "L10-menu")
                    ' Choosing the item at index 1 runs the script, so ran.txt lists both runs,
                    ' and the chosen item's name is written into Info's third field.
                    Choose(menu, 1)
                    Assert.Equal("only second", Ran())
                    ' The message ID is kept, not its translation.
                    Assert.Equal("SPX|1300|Item2", cfg("Tools", "Info"))
                    ' SPX_USE items run nothing. Each raises UserItemClicked with its own text.
                    Choose(menu, 0)
                    Choose(menu, 2)
                    Assert.Equal({"Notes", "Help"}, used.ToArray())
                    f.Close()
                End Sub)
        Finally
            RemoveHandler TTButtonMenu.UserItemClicked, onUse
        End Try
    End Sub

    ''' <summary>The list view inside the editor.</summary>
    Private Shared Function Rows(list As TTEditListView) As ListView
        ' MyList is a non-public property of the editor, read through reflection.
        Return CType(GetType(TTEditListView).GetProperty("MyList", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(list, Nothing), ListView)
    End Function

    ''' <summary>Presses Enter in the editor, as the keyboard does.</summary>
    Private Shared Sub PressEnter(list As TTEditListView)
        ' OnKeyPress on Control is protected, so it is invoked through reflection on the editor
        ' with Enter, code 13.
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(list, {New KeyPressEventArgs(ChrW(13))})
    End Sub

    ''' <summary>Clicks the value column of a row, as the mouse does, and gives the combo it opens.</summary>
    Private Shared Function EditRow(list As TTEditListView, entry As String) As ComboBox
        Dim row As ListViewItem = list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = entry)
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Rows(list).Focus()
        ' The point lies 20 pixels into the second column and 3 pixels below the top of the row,
        ' where a click opens the value editor. ComboToShowColumn1 is the combo that editor uses.
        GetType(Control).GetMethod("OnMouseDown", flags).Invoke(list, {New MouseEventArgs(MouseButtons.Left, 1, list.Columns(0).Width + 20, row.Bounds.Y + 3, 0)})
        Return CType(GetType(TTEditListView).GetProperty("ComboToShowColumn1", flags).GetValue(list, Nothing), ComboBox)
    End Function

    Private Shared Function NewList() As TTEditListView
        ' Three columns are set up: entry, value and the MCTC 1 twin value, with changes allowed.
        Dim list As New TTEditListView With {.Size = New Size(700, 500), .Location = New Point(10, 10), .CanModify = True}
        list.ColumnsHeaderAdd("Entry", 250)
        list.ColumnsHeaderAdd("Value", 250)
        list.ColumnsHeaderAdd("MCTC 1", 150)
        list.ModificableColumn = 2
        Return list
    End Function

    <Fact>
    Public Sub L11_ListEditorChangesAnIniValueInPlaceAndSavesIt()
        Dim ini As String = Lines("bench.ini", "[Main]", "Name=Bench", "Port=1", "[Mode]", "Demo=N")
        Run(Sub()
                Dim list As TTEditListView = NewList()
                list.PredefinedValues.Add("2")
                Dim f As Form = Stage("L11", New Size(720, 520), list)
                ' The generic loader lists rows in file order, with each section as a row of its
                ' own followed by its entries.
                list.LoadGenericFileListView(ini)
                Assert.Equal({"Main", "Name", "Port", "Mode", "Demo"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                ' A section row has no value cell: neither a click on the value column nor Enter opens the editor on it.
                Dim combo As ComboBox = EditRow(list, "Main")
                Assert.False(combo.Visible)
                list.Items(0).Selected = True
                PressEnter(list)
                Assert.False(combo.Visible)
                combo = EditRow(list, "Port")
                Assert.True(combo.Visible)
                ' The combo offers the row's current value followed by the predefined values.
                Assert.Equal({"1", "2"}, combo.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
                ' Enter commits the combo text and hides the combo. SaveAllData returns the errors
                ' it finds, none here, and the file later holds Port=2 with Name untouched.
                combo.Text = "2"
                PressEnter(list)
                Assert.False(combo.Visible)
                Assert.Empty(list.SaveAllData().Cast(Of TTErrorClass))
                ' A row a caller adds has a cell in each column. Past a hundred rows and a resize, the wheel still reaches the last ones.
                For i = 1 To 120
                    list.ItemsAdd("Row" & i)
                Next
                ' A row added with ItemsAdd gets subitems for all three columns.
                Assert.Equal(3, list.Items(list.Items.Count - 1).SubItems.Count)
                ' The height change makes the editor redo its layout, now with 125 rows.
                list.Height -= 10
                Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                Dim view As ListView = Rows(list)
                view.EnsureVisible(view.Items.Count - 1)
                ' The last row is brought into view, and then one wheel notch down (delta -120)
                ' goes to the inner list view. Its top row must be past 100, and the editor's own
                ' scroll bar must follow it.
                GetType(Control).GetMethod("OnMouseWheel", flags).Invoke(view, {New MouseEventArgs(MouseButtons.None, 0, 10, 10, -120)})
                Assert.True(view.TopItem.Index > 100)
                Assert.Equal(view.TopItem.Index, CType(GetType(TTEditListView).GetProperty("VScrollBar1", flags).GetValue(list, Nothing), VScrollBar).Value)
                f.Close()
            End Sub)
        Assert.Contains("Port=2" & vbCrLf, File.ReadAllText(ini))
        Assert.Contains("Name=Bench" & vbCrLf, File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub L11_ListEditorShowsAnMctcFileWithItsChecks()
        Dim w As New MctcFiles()
        MctcSignTests.FreshSigner(True, New Security.Cryptography.RSACryptoServiceProvider(1024))
        Dim ac2 As String = w.Write(".ac2", "Colore=VERDE")
        Run(Sub()
                Dim list As TTEditListView = NewList()
                list.ListType = TTEditListView.ListTypeEn.ACC_AC2
                Dim f As Form = Stage("L11-ac2", New Size(720, 520), list)
                ' Against the check folder and the MCTC ini, Colore=VERDE is marked with a red
                ' row, and Vis_Freni is not listed.
                list.LoadAccFileListView(ac2, w.CheckDir, w.MctcIni, TTVehicle.enVehicleType.LIGHT_VEHICLE)
                Assert.Equal(Color.Red, list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Colore").BackColor)
                Assert.DoesNotContain(list.Items.Cast(Of ListViewItem), Function(i) i.Text = "Vis_Freni")
                Dim combo As ComboBox = EditRow(list, "Colore")
                ' The combo offers VERDE, ROSSO and BLU, yet SaveAllData reports
                ' ERR_MCTC_VALUE_FORMAT for Colore.
                Assert.Equal({"VERDE", "ROSSO", "BLU"}, combo.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
                Shot(f, "L11-ac2")
                Assert.Contains(list.SaveAllData().Cast(Of TTErrorClass), Function(e) e.ErrorCode = TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT AndAlso e.EntryName = "Colore")
                list.CloseFile()
                ' A result file shown without its check folder is kept.
                Dim result As String = MctcFiles.Save(Path.Combine(w.Root, "r.res"), MctcFiles.Text(".acc"))
                NewList().LoadAccFileListView(result, "", "", TTVehicle.enVehicleType.LIGHT_VEHICLE)
                Assert.True(File.Exists(result))
                f.Close()
            End Sub)
        ' With its MCTC 1 twin, a date whose year goes to the twin may be shorter than a full date, and a digit sum skips a letter.
        Dim t As New MctcFiles()
        ' The shared TTCommonAccPre settings point at this second set of files. In the compare
        ' file, "|" marks line breaks. It gives DataAccettazione a YEAR rule and Linea a
        ' DIGITS_SUM rule, and pairs each entry with its twin in SpecialComparerSection.
        TTCommonAccPre.CheckFileDirAcc = t.CheckDir
        TTCommonAccPre.CheckFileDirAc2 = t.CheckDir
        TTCommonAccPre.MctcIniFileName = t.MctcIni
        TTCommonAccPre.FileCompareAccAc2Path = MctcFiles.Save(Path.Combine(t.Root, "CompareAccAc2.txt"), "[Prenotazione_DataAccettazione]|@YEAR=|[Prenotazione_Linea]|@DIGITS_SUM=|[SpecialComparerSection]|Prenotazione_DataAccettazione=DatiLibrettoVeicolo_Anno|Prenotazione_Linea=Prenotazione_Linea|")
        ' Both the AC2 file and its ACC twin are written.
        Dim twinned As String = t.Write(".AC2")
        t.Write(".ACC")
        Run(Sub()
                Dim list As TTEditListView = NewList()
                list.ListType = TTEditListView.ListTypeEn.ACC_AC2
                Dim f As Form = Stage("L11-twin", New Size(720, 520), list)
                list.LoadAccFileListView(twinned, t.CheckDir, t.MctcIni, TTVehicle.enVehicleType.LIGHT_VEHICLE)
                Dim combo As ComboBox = EditRow(list, "DataAccettazione")
                ' "0101" is accepted for the date and copied unchanged to the twin column.
                combo.Text = "0101"
                PressEnter(list)
                Assert.Equal("0101", list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "DataAccettazione").SubItems(2).Text)
                combo = EditRow(list, "Linea")
                ' The twin column gets the digit sum of "1x2": 1 + 2 = 3, with the x skipped.
                combo.Text = "1x2"
                PressEnter(list)
                Assert.Equal("3", list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Linea").SubItems(2).Text)
                list.CloseFile()
                f.Close()
            End Sub)
    End Sub

    ''' <summary>
    ''' Unlike Member in DisplayTests, only properties are looked up here, public or not.
    ''' </summary>
    Private Shared Function Part(Of T)(owner As Object, name As String) As T
        Return CType(owner.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(owner, Nothing), T)
    End Function

    <Fact>
    Public Sub L12_BenchSetUpLoadsItsChoicesAndSavesThem()
        Dim txt As String = Path.Combine(dir, "Txt")
        Directory.CreateDirectory(txt)
        ' Each Tests entry gives a procedure's shown name and then its language, so ITALY uses ITA
        ' and GERMANY uses ENG. Languages gives the shown language names.
        Dim tests As String = Lines("Tests.cfg", "[Tests]", "ITA=ITALY;ITA", "DEU=GERMANY;ENG", "[Languages]", "ITA=ITALIANO", "ENG=ENGLISH")
        ' Bench.mdl models the main file and Bench plus the procedure code models each
        ' per-procedure file. The message files are left empty.
        Lines("Txt/Bench.mdl", "[OfficialTest]", "TestProcedure=S;Default:ITA;ALL_OTHER_VALUES;")
        For Each proc In {"ITA", "DEU"}
            Lines("Txt/Bench" & proc & ".mdl", "[Language]", "ProgramLanguage=S;Default:ITA;ALL_OTHER_VALUES;", "PrintLanguage=S;Default:ITA;ALL_OTHER_VALUES;",
                  "[WorkMode]", "Demo=S;Default:N;Y;", "[Communication]", "Com=S;Default:1;ALL_OTHER_VALUES;", "[Device]", "Name=S;Default:DevB;ALL_OTHER_VALUES;")
        Next
        Lines("Txt/MsgBenchITA.ITA", "")
        Lines("Txt/MsgBenchDEU.ENG", "")
        TTDeviceConfig.GetSerialPorts()
        Dim read As String = Nothing
        Dim saved As New List(Of Boolean)
        Run(Sub()
                Dim bench As New TTDeviceConfig With {.FullPathName_TestCfgFile = tests, .FullPath_TxtDirectory = txt, .ApplicationName_WithoutExt = "Bench", .Location = New Point(0, 0),
                    .SectionName_DeviceConfigured = "Device", .EntryName_DeviceConfigured = "Name", .Text_ForRdBtnDevices = New Specialized.StringCollection From {"DevA", "DevB"}}
                ' The handlers record the device read from the file, copy the checked device's
                ' name into EntryValue_DeviceSelected, and collect the result of each save.
                AddHandler bench.DeviceReadInCfgFile, Sub(v) read = v
                AddHandler bench.CheckedChange_DeviceColumn1, Sub(i, name) bench.EntryValue_DeviceSelected = name
                AddHandler bench.ConfigurationSavingStatus, Sub(sender, ok, recreate) saved.Add(ok)
                Dim f As Form = Stage("L12", New Size(bench.Width, bench.Height), bench)
                ' Loading fills the combos and creates CFG/Bench.ini and CFG/BenchITA.ini in the
                ' test folder, beside the Txt folder.
                bench.LoadDeviceConfig()
                Shot(f, "L12")
                Dim items = Function(combo As String) Part(Of ComboBox)(bench, combo).Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
                Assert.Equal({"ITALY", "GERMANY"}, items("CmbProcedure"))
                Assert.Equal("ITALY", Part(Of ComboBox)(bench, "CmbProcedure").Text)
                Assert.Equal({"ITALIANO"}, items("CmbLanguage"))
                ' Each serial port name becomes a COM name from its tenth character on, plus one,
                ' so "/dev/ttyS0" gives "COM1".
                Assert.Equal(IO.Ports.SerialPort.GetPortNames().Select(Function(n) "COM" & (CInt(n.Substring(9)) + 1)).ToArray(), items("CmbSerialPortDevice1"))
                Assert.True(Part(Of RadioButton)(bench, "RdBtnWork").Checked)
                Assert.Equal("DevB", read)
                Assert.Equal({"DevA", "DevB"}, {Part(Of RadioButton)(bench, "RdBtn1").Text, Part(Of RadioButton)(bench, "RdBtn2").Text})
                Assert.True(File.Exists(Path.Combine(dir, "CFG", "Bench.ini")))
                Assert.True(File.Exists(Path.Combine(dir, "CFG", "BenchITA.ini")))

                ' With nothing changed the level is NO_PWD. Turning Demo on raises it to the first
                ' level, and changing the procedure raises it to the second.
                bench.CalculatePasswordLevel()
                Assert.Equal(TTDeviceConfig.LEVEL_PASSWORD.NO_PWD, CType(bench.PasswordLevel, TTDeviceConfig.LEVEL_PASSWORD))
                Part(Of RadioButton)(bench, "RdBtnDemo").Checked = True
                bench.CalculatePasswordLevel()
                Assert.Equal(TTDeviceConfig.LEVEL_PASSWORD.PWD_FIRST_LEVEL, CType(bench.PasswordLevel, TTDeviceConfig.LEVEL_PASSWORD))
                Part(Of ComboBox)(bench, "CmbProcedure").SelectedIndex = 1
                ' Picking GERMANY switches the language list to that procedure's ENGLISH.
                Assert.Equal({"ENGLISH"}, items("CmbLanguage"))
                bench.CalculatePasswordLevel()
                Assert.Equal(TTDeviceConfig.LEVEL_PASSWORD.PWD_SECOND_LEVEL, CType(bench.PasswordLevel, TTDeviceConfig.LEVEL_PASSWORD))
                ' RdBtn1 holds DevA, and its handler makes DevA the device to save.
                Part(Of RadioButton)(bench, "RdBtn1").Checked = True
                bench.SaveDeviceConfigurations()
                ' On a machine without serial ports the port list is empty: the save goes on and keeps the stored port.
                Part(Of ComboBox)(bench, "CmbSerialPortDevice1").Items.Clear()
                bench.SaveDeviceConfigurations()
                ' A column shows at most its five buttons.
                Dim six As New Specialized.StringCollection From {"A", "B", "C", "D", "E", "F"}
                bench.Text_ForRdBtnDevices = six
                bench.Text_ForRdBtnColumn2 = six
                Assert.Equal("E", Part(Of RadioButton)(bench, "RdBtn5").Text)
                f.Close()
            End Sub)
        ' Without its test file, a click on the language label changes nothing.
        Run(Sub()
                ' This set-up has no test file, and neither loading it nor clicking its label
                ' raises a save: only the two saves above are recorded.
                Dim bare As New TTDeviceConfig With {.FullPathName_TestCfgFile = Path.Combine(dir, "none.cfg"), .FullPath_TxtDirectory = txt, .ApplicationName_WithoutExt = "Bench"}
                Dim f As Form = Stage("L12-bare", New Size(bare.Width, bare.Height), bare)
                bare.LoadDeviceConfig()
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Part(Of Label)(bare, "LblLanguage"), {EventArgs.Empty})
                f.Close()
            End Sub)
        ' The saved files show the DEU procedure in Bench.ini, and English, demo mode, the kept
        ' port and DevA in BenchDEU.ini.
        Assert.Equal({True, True}, saved.ToArray())
        Assert.Contains("TestProcedure=DEU" & vbCrLf, File.ReadAllText(Path.Combine(dir, "CFG", "Bench.ini")))
        Dim deu As String = File.ReadAllText(Path.Combine(dir, "CFG", "BenchDEU.ini"))
        For Each line In {"ProgramLanguage=ENG", "Demo=Y", "Com=1", "Name=DevA"}
            Assert.Contains(line & vbCrLf, deu)
        Next
    End Sub

    ''' <summary>The first visible form of a library-internal type, by its name.</summary>
    Private Shared Function OpenOf(typeName As String) As Form
        Dim found As Form = Nothing
        ' WaitFor repeats the search of the open forms until one of that type name is visible. If
        ' none appears, found stays Nothing.
        WaitFor(Function()
                    found = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = typeName)
                    Return found IsNot Nothing
                End Function)
        Return found
    End Function

    <Fact>
    Public Sub L8b_VehiclePickerListsTodaysAc2AndReadsTheChosenOne()
        Dim w As New MctcFiles()
        MctcSignTests.FreshSigner(True, New Security.Cryptography.RSACryptoServiceProvider(1024))
        Dim folder As String = Path.Combine(w.Root, "ac2")
        Directory.CreateDirectory(folder)
        ' Files are named by the two-digit year, a number and .ac2. Two carry today's acceptance
        ' date and one an older date, and only the two from today are listed.
        For Each v In {("000001", "AA111AA", MctcFiles.Today), ("000002", "BB222BB", MctcFiles.Today), ("000003", "CC333CC", "01012001")}
            File.Move(w.Write(".ac2", "Targa=" & v.Item2, "DataAccettazione=" & v.Item3), Path.Combine(folder, Date.Now.ToString("yy") & v.Item1 & ".ac2"))
        Next
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim picker As New JalbeTra.PriraLix.TTMCTCNetAc2(bin, "ENG", "Bench", False)
        Dim chosen As TTVehicle = Nothing
        ' The call is posted. The test then waits for its list window and, after the F1 click, for
        ' chosen to be set.
        Post(Sub() chosen = picker.SelectAc2File(folder, "1", True, False, Nothing))
        Dim list As Form = OpenOf("VehiclesList")
        Assert.NotNull(list)
        Run(Sub()
                Dim plates As ListView = Part(Of ListView)(list, "PlateList")
                Assert.Equal({"AA111AA", "BB222BB"}, plates.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).OrderBy(Function(t) t).ToArray())
                Shot(list, "L8b")
                Dim second As ListViewItem = plates.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = "BB222BB")
                second.Selected = True
                ' F1 confirms the selected row, BB222BB.
                Part(Of Button)(list, "F1").PerformClick()
            End Sub)
        Assert.True(WaitFor(Function() chosen IsNot Nothing))
        Assert.Equal("BB222BB", chosen.Plate)
        ' The picker keeps the chosen file's name, and ReadSelectedAc2File then reads that file.
        Assert.Equal(chosen.FileName, picker.SelectedFileName)

        Dim wanted As New JalbeTra.PriraLix.TTListOfMCTCSection
        ' Entries are requested by section and name, and the read fills in Targa and Colore from
        ' the chosen file.
        wanted.Add("DatiLibrettoVeicolo", "Targa")
        wanted.Add("DatiLibrettoVeicolo", "Colore")
        Assert.True(Run(Function() picker.ReadSelectedAc2File(wanted, w.CheckDir)))
        Assert.Equal({"BB222BB", "BLU"}, {wanted.Item("DatiLibrettoVeicolo", "Targa"), wanted.Item("DatiLibrettoVeicolo", "Colore")})

        Dim empty As String = Path.Combine(w.Root, "none")
        Directory.CreateDirectory(empty)
        ' An empty folder gives a message window whose first info line is "No vehicles found", and
        ' the test then closes it.
        Post(Sub() picker.SelectAc2File(empty, "1", True, False, Nothing))
        Dim popup As Form = OpenOf("MsgWindow")
        Assert.NotNull(popup)
        Dim infos As Specialized.StringCollection = Run(Function() Part(Of Specialized.StringCollection)(popup, "Infos"))
        Assert.Equal("No vehicles found", infos(0))
        Run(Sub() popup.Close())
    End Sub
End Class
