Imports System.Drawing
Imports System.Collections.Specialized
Imports System.Reflection
Imports JalbeTra.ObroLor
Imports JalbeTra.ValsaTra
Imports JalbeTra.PriraLix

''' <summary>
''' JalbeTra's windows and dialogs, driven through their keys as a person would, with the English
''' message file that ships beside the library.
''' </summary>
Public Class DialogTests
    ''' <summary>
    ''' Bin is the test output folder. It is passed as the base folder to Note and Password, and it
    ''' locates MsgJalbeTra.ENG.
    ''' </summary>
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' NonPublic is included because the key handlers, ListNotes and PasswordText reached through
    ''' these flags are not public.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Sends a key to a form as the keyboard would: down, then up.</summary>
    Private Shared Sub Key(form As Form, k As Keys)
        Run(Sub()
                ' OnKeyDown and OnKeyUp are protected, so they are invoked by reflection on the
                ' form's actual type. Both calls share one Run, so the down and up arrive as a
                ' pair.
                form.GetType().GetMethod("OnKeyDown", Flags).Invoke(form, {New KeyEventArgs(k)})
                form.GetType().GetMethod("OnKeyUp", Flags).Invoke(form, {New KeyEventArgs(k)})
            End Sub)
    End Sub

    Private Shared Function Texts(ParamArray items As String()) As StringCollection
        Dim c As New StringCollection
        c.AddRange(items)
        Return c
    End Function

    Private Shared Function Translator() As RenvoNia
        Return New RenvoNia(Path.Combine(Bin, "MsgJalbeTra.ENG"))
    End Function

    <Fact>
    Public Sub L5_MessageWindowKeysRaiseTheirButtonsAndTheTimerTicks()
        For Each type As TTMsgWindow.enTypeMsgWindow In [Enum].GetValues(GetType(TTMsgWindow.enTypeMsgWindow))
            Dim pressed As New List(Of Integer)
            ' Every window type gets six buttons and four infos. F3 then Escape must report
            ' ButtonPressedIndex 3, then 0, which are their positions in ButtonsText. The infos
            ' must come back unchanged.
            Dim w As TTMsgWindow = Run(Function() New TTMsgWindow With {.Title = type.ToString, .TypeMsgWindow = type, .NumberButtons = 6, .NumberInfos = 4})
            Run(Sub()
                    w.Infos = Texts("one", "two", "three", "four")
                    w.ButtonsText = Texts("Esc", "F1", "F2", "F3", "F4", "F5")
                    AddHandler w.F3Click, Sub() pressed.Add(w.ButtonPressedIndex)
                    AddHandler w.EscClick, Sub() pressed.Add(w.ButtonPressedIndex)
                    w.Show()
                End Sub)
            Key(w, Keys.F3)
            Key(w, Keys.Escape)
            Assert.Equal({3, 0}, pressed.ToArray())
            Assert.Equal({"one", "two", "three", "four"}, Run(Function() w.Infos.Cast(Of String).ToArray()))
            Run(Sub() w.Close())
        Next

        Dim ticks As Integer
        ' The timer is enabled only after Show. The window must raise at least one TimerTick
        ' before WaitFor gives up.
        Dim timed As TTMsgWindow = Run(Function() New TTMsgWindow With {.IntervalTimer = 100})
        Run(Sub()
                AddHandler timed.TimerTick, Sub() ticks += 1
                timed.Show()
                timed.EnableTimer = True
            End Sub)
        Assert.True(WaitFor(Function() ticks > 0, 5))
        Run(Sub() timed.Close())
    End Sub

    <Fact>
    Public Sub L5_PopupReturnsTheKeyPressed()
        Dim utilities As Type = GetType(RenvoNia).Assembly.GetType("JalbeTra.TTLibraryUtilities")
        ' The method is picked by name and by its 11 parameters. The arguments below are passed by
        ' position in that order, so a change to its signature breaks this call.
        Dim create As MethodInfo = utilities.GetMethods(BindingFlags.Static Or BindingFlags.NonPublic).Single(Function(m) m.Name = "CreatePopUpMessage" AndAlso m.GetParameters().Length = 11)
        ' enTypePopUp is nested in MsgWindow, which reflection writes with "+".
        Dim popupType As Type = GetType(RenvoNia).Assembly.GetType("JalbeTra.MsgWindow+enTypePopUp")
        Dim answer As Object = Nothing
        ' The call is posted because it returns only once the popup is answered. F1 on the visible
        ' MsgWindow makes it return the key pressed, whose name is "F1".
        Post(Sub() answer = create.Invoke(Nothing, {Texts("Delete the file?"), -1, Texts("No", "Yes"), 0, [Enum].Parse(popupType, "BUTTONS"), -1, New Font("Arial", 20), ContentAlignment.MiddleCenter, False, TTMsgWindow.enTypeMsgWindow.WARNINGWINDOW, Nothing}))
        Dim popup As Form = Nothing
        Assert.True(WaitFor(Function()
                                popup = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MsgWindow" AndAlso f.Visible)
                                Return popup IsNot Nothing
                            End Function))
        Key(popup, Keys.F1)
        Assert.True(WaitFor(Function() answer IsNot Nothing))
        Assert.Equal("F1", answer.ToString())
    End Sub

    <Fact>
    Public Sub L6_NotesAreStoredWithF1AndCancelledWithEsc()
        ' The note page runs twice: F1 must store the notes and Esc must cancel them.
        For Each memorize In {True, False}
            Dim page As Note = Run(Function() New Note(Note.enTypeForm.POP_UP, "ENG", Bin))
            Dim values As New NameValueCollection From {{"Speed", "72"}, {"Brake", "450"}}
            ' The two FON values appear as rows, followed by a "General note" row. Before the key,
            ' the last column of every row is overwritten.
            Run(Sub() page.SetValuesToShow("FON", values))
            Post(Sub() page.ShowNotePage())
            Dim form As Form = Nothing
            Assert.True(WaitFor(Function()
                                    form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "TTNote" AndAlso f.Visible)
                                    Return form IsNot Nothing
                                End Function))
            Dim list As Object = form.GetType().GetProperty("ListNotes", Flags).GetValue(form, Nothing)
            Assert.Equal({"Speed", "Brake", "General note"}, Run(Function() CType(list.Items, ListView.ListViewItemCollection).Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray()))
            Run(Sub()
                    For Each item As ListViewItem In CType(list.Items, ListView.ListViewItemCollection)
                        item.SubItems(item.SubItems.Count - 1).Text = "checked by hand"
                    Next
                End Sub)
            Key(form, If(memorize, Keys.F1, Keys.Escape))
            Assert.True(WaitFor(Function() Not form.Visible))
            If memorize Then
                Assert.Equal(Note.enResult.MEMORIZE, page.Result)
                ' After F1, the FON note holds the hand-written text. After Esc, only the result
                ' is checked.
                Assert.Equal("checked by hand", page.ListOfNotes(Note.enFileType.FON))
            Else
                Assert.Equal(Note.enResult.CANCEL, page.Result)
            End If
        Next
    End Sub


    ''' <summary>Shows the password dialog, types the text (Nothing for Esc) and returns how it closed.</summary>
    Private Shared Function Answer(dialog As Password, typed As String) As DialogResult
        Dim result As DialogResult = DialogResult.None
        ' result stays None until the posted ShowDialog returns, so polling for any other value
        ' tells when the dialog closed.
        Post(Sub() result = dialog.ShowDialog())
        Assert.True(WaitFor(Function() dialog.Visible))
        Dim box As TextBox = CType(GetType(Password).GetProperty("PasswordText", Flags).GetValue(dialog, Nothing), TextBox)
        ' For typed text no key is sent. The dialog must close on its own, with OK or Abort,
        ' within the longer wait.
        If typed Is Nothing Then Key(dialog, Keys.Escape) Else Run(Sub() box.Text = typed)
        Assert.True(WaitFor(Function() result <> DialogResult.None, 20))
        Return result
    End Function

    <Fact>
    Public Sub L7_PasswordClosesOkOnlyForTheLevelPassword()
        Dim smoke As Type = GetType(Password).Assembly.GetType("JalbeTra.ObroLor.TTSmokePwd")
        ' BuiltPwd from TTSmokePwd, given the same string and level as the CUSTOM_PWD entry, is
        ' the password the dialog accepts.
        Dim secret As String = CStr(smoke.GetProperty("BuiltPwd").GetValue(Activator.CreateInstance(smoke, "A9C6N7", 2), Nothing))
        Assert.NotEqual("", secret)
        Dim pwd As New Password.CreatedPwd With {.Type = Password.enTypePwd.CUSTOM_PWD, .Level = 2, .DecryptString = "A9C6N7"}
        ' The exact password closes with OK and sets MatchPasswordLevel to 2. An extra character
        ' or Esc closes with Abort.
        For Each typed In {secret, secret & "x", Nothing}
            Dim dialog As Password = Run(Function() New Password(Bin, "ENG") With {.ListOfPwd = New List(Of Password.CreatedPwd) From {pwd}})
            Dim expected As DialogResult = If(typed = secret, DialogResult.OK, DialogResult.Abort)
            Assert.Equal(expected, Answer(dialog, typed))
            If typed = secret Then Assert.Equal(2, dialog.MatchPasswordLevel)
        Next

        Dim levelOne As New Password.CreatedPwd With {.Type = Password.enTypePwd.GLOBAL_PWD, .Level = 1}
        Dim dongle As Password = Run(Function() New Password(Bin, "ENG") With {.ListOfPwd = New List(Of Password.CreatedPwd) From {levelOne}})
        ' Turning on the HASP check sets ErrorCodePw to HASP_NOT_FOUND here. The dialog then
        ' closes with Abort even for typed text.
        Run(Sub() dongle.CheckHaspKeyValidation = True)
        Assert.Equal(Password.enPasswordError.HASP_NOT_FOUND, dongle.ErrorCodePw)
        Assert.Equal(DialogResult.Abort, Answer(dongle, "anything"))
    End Sub

    <Fact>
    Public Sub L8a_WarningsListTheTranslatedErrorsOfAFile()
        ' myTranslator is shared, so setting it affects every later use of VehicleWarnings.
        VehicleWarnings.myTranslator = Translator()
        Dim ini As New JalbeTra.CyreZo.TTConfigurationFile(Path.Combine(Bin, "none.ini"))
        ini.ReadFromFile()
        ' Reading a missing file leaves an error first in ErrorsList, whose translated warning is
        ' "File not found".
        Dim err As JalbeTra.CyreZo.TTErrorClass = ini.ErrorsList(0)
        Assert.Equal("File not found", VehicleWarnings.WarningString(err))
        Dim window As VehicleWarnings = Run(Function() New VehicleWarnings(ini.ErrorsList, "none.ini"))
        Run(Sub() window.Show())
        ' The ListView is searched for only among the window's controls and their direct children.
        Dim list As ListView = Run(Function() window.Controls.OfType(Of Control).SelectMany(Function(c) New Control() {c}.Concat(c.Controls.Cast(Of Control))).OfType(Of ListView).First())
        Assert.Contains(Run(Function() list.Items.Cast(Of ListViewItem).SelectMany(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem)).Select(Function(s) s.Text).ToArray()), Function(t) t.Contains("File not found"))
        Run(Sub() window.Close())
    End Sub

    <Fact>
    Public Sub L9_TranslatorGivesTextsAndTranslatesTaggedControls()
        Dim t As RenvoNia = Translator()
        ' Codes are four-digit strings. An unknown code gives "Msg 9999 not found" rather than
        ' throwing.
        Assert.Equal("Yes", t.TranslateMessage("0410"))
        Assert.Equal("Msg 9999 not found", t.TranslateMessage("9999"))
        Run(Sub()
                Dim form As New Form
                Dim label As New Label With {.Tag = "0411", .Text = "x"}
                Dim display As New TTDisplayValue With {.Tag = "0410"}
                Dim panel As New Panel
                Dim inner As New Button With {.Tag = "0400"}
                panel.Controls.Add(inner)
                form.Controls.AddRange(New Control() {label, display, panel})
                ' TranslateForm sets Text from each control's Tag, including controls inside a
                ' panel. The TTDisplayValue is tagged yet must not receive the translated text.
                t.TranslateForm(form)
                Assert.Equal("No", label.Text)
                Assert.Equal("OK", inner.Text)
                Assert.NotEqual("Yes", display.Text)
            End Sub)
    End Sub
End Class
