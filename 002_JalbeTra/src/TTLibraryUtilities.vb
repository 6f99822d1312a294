' Saves a form's state, disables it while a modal popup is shown, then restores that state
' afterwards. DisableForm stores one Disable entry per form in DisableObjects: the form's
' KeyPreview, then the Enabled flag of each top-level control in order, plus the control that had
' focus. EnableForm finds that entry, writes the flags back, refocuses the saved control and
' removes the entry. CreatePopUpMessage is the shared path behind every DisplayErrorMessage
' overload. It optionally disables the container's active MDI child, sizes and configures a
' MsgWindow, shows it modally, re-enables the child and returns the key pressed.
Imports System.Windows.Forms
Imports System.Drawing

#Region "TTLibraryUtilities"

''' <summary>
''' Classe delle funzioni per la gestione del layer grafico specifico
''' </summary>
''' <remarks></remarks>
Friend Module TTLibraryUtilities

#Region "Enumerators"

    ''' <summary>
    ''' Struttura utilizzata per disabilitare tutti i controlli contenuti in uno specifico Form 
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure Disable
        ''' <summary>
        '''  Form disabilitato
        ''' </summary>
        ''' <remarks></remarks>
        Dim DisabledForm As Form
        ''' <summary>
        ''' Lista dei controlli contenuti nel Form 
        ''' </summary>
        ''' <remarks></remarks>
        Dim AreControlsEnabled As List(Of Boolean)
        ''' <summary>
        ''' Control that held focus when the form was disabled, found by FindControlFocused and
        ''' given focus again by ResetFocus; Nothing if no control had focus.
        ''' </summary>
        Dim FocusedControl As Control
    End Structure

#End Region

#Region "Variables"

    ''' <summary>
    ''' Lista dei controlli contenuti nel Form per la disabilitazione
    ''' </summary>
    ''' <remarks></remarks>
    Private DisableObjects As List(Of Disable)

    ''' <summary>
    ''' False after a DisableForm call that did nothing (null form or form already disabled), so the
    ''' matching EnableForm call is skipped and the earlier, outer disable stays in force.
    ''' </summary>
    Private isLastDisableDone As Boolean

    ''' <summary>
    ''' Only the popup currently being built; each CreatePopUpMessage call replaces it and disposes
    ''' it after reading PressedKey.
    ''' </summary>
    Private TTMsgWindow As MsgWindow

#End Region

#Region "DisableForm"

    ''' <summary>
    ''' Metodo per disabilitare tuto il contenuto di un Form
    ''' </summary>
    ''' <param name="DisabledForm">Nome Form</param>
    ''' <remarks></remarks>
    Friend Sub DisableForm(ByVal DisabledForm As Form)
        ' A null form records nothing, and the flag makes the next EnableForm a no-op.
        If DisabledForm Is Nothing Then
            isLastDisableDone = False
            Exit Sub
        End If

        ' The list is created on first use.
        If DisableObjects Is Nothing Then
            DisableObjects = New List(Of Disable)
        End If

        Dim iIndex As Integer
        ' A form can have only one saved entry; a second disable would otherwise overwrite the
        ' saved Enabled flags with the already-disabled ones.
        For iIndex = 0 To DisableObjects.Count - 1
            If DisableObjects.Item(iIndex).DisabledForm Is DisabledForm Then
                isLastDisableDone = False 'è già disabilitato
                Exit Sub
            End If
        Next

        Dim MyDisable As New Disable
        Dim num As Integer = 0

        MyDisable.DisabledForm = DisabledForm
        If MyDisable.AreControlsEnabled Is Nothing Then
            MyDisable.AreControlsEnabled = New List(Of Boolean)
        Else
            MyDisable.AreControlsEnabled.Clear()
        End If

        ' Entry 0 of AreControlsEnabled is always KeyPreview; control i of Controls is stored at
        ' entry i+1, which EnableForm depends on.
        MyDisable.AreControlsEnabled.Add(MyDisable.DisabledForm.KeyPreview)
        MyDisable.DisabledForm.KeyPreview = False

        ' The focused control is recorded before any control is disabled.
        FindControlFocused(MyDisable.DisabledForm, MyDisable)

        ' Only direct children are walked; nested controls follow their disabled parent. The two
        ' display types keep their state, but it is still recorded so list positions stay aligned
        ' with the Controls indexes.
        For i As Integer = 0 To MyDisable.DisabledForm.Controls.Count - 1
            'queste due vengono disabilitate per via del controllo dello scroll del mouse
            If TypeName(MyDisable.DisabledForm.Controls(i)) = "TTDisplayValue" Or _
                TypeName(MyDisable.DisabledForm.Controls(i)) = "TTHorizontalDisplayValue" Then

                num += 1
                MyDisable.AreControlsEnabled.Add(MyDisable.DisabledForm.Controls(i).Enabled)
            Else
                num += 1
                MyDisable.AreControlsEnabled.Add(MyDisable.DisabledForm.Controls(i).Enabled)
                MyDisable.DisabledForm.Controls(i).Enabled = False
            End If
        Next

        ' Disable is a structure, so it is copied into the list only after every field is filled.
        DisableObjects.Add(MyDisable)
        isLastDisableDone = True

        ' Pending window messages are processed so the disabled look is painted before the caller
        ' continues.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Depth-first search that stops at the first focused control. Each unfocused node resets
    ''' FocusedControl to Nothing, so a non-Nothing value after a child call means the focused
    ''' control was found below it.
    ''' </summary>
    Private Sub FindControlFocused(ByVal MyControl As Control, ByRef MyDisable As Disable)

        If MyControl.Focused Then
            MyDisable.FocusedControl = MyControl
            Exit Sub
        Else
            MyDisable.FocusedControl = Nothing
        End If

        For i As Integer = 0 To MyControl.Controls.Count - 1

            FindControlFocused(MyControl.Controls.Item(i), MyDisable)

            If MyDisable.FocusedControl IsNot Nothing Then
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Depth-first search for the saved control, giving it focus and returning True to stop the
    ''' search. When FocusedControl is Nothing nothing matches, and focus is left unchanged.
    ''' </summary>
    Private Function ResetFocus(ByVal MyControl As Control, ByVal FocusedControl As Control) As Boolean

        If MyControl Is FocusedControl Then
            MyControl.Focus()
            Return True
        End If

        For i As Integer = 0 To MyControl.Controls.Count - 1
            If ResetFocus(MyControl.Controls.Item(i), FocusedControl) Then
                Return True
            End If
        Next

        Return False

    End Function

#End Region

#Region "EnableForm"
    ''' <summary>
    ''' Metodo che abilita tutti i controlli contenuti in un Form specifico
    ''' </summary>
    ''' <param name="DisabledForm">nome Form</param>
    ''' <remarks></remarks>
    Friend Sub EnableForm(ByVal DisabledForm As Form)
        If DisabledForm IsNot Nothing Then

            If DisableObjects.Count = 0 Then Exit Sub

            ' Consumes the flag set by a skipped DisableForm call, leaving the outer disable
            ' untouched.
            If Not isLastDisableDone Then
                isLastDisableDone = True
                Exit Sub
            End If

            Dim index As Integer

            Dim i As Integer
            For index = 0 To DisableObjects.Count - 1
                If DisabledForm Is DisableObjects.Item(index).DisabledForm Then Exit For
            Next

            ' The loop runs past the end only when the form has no saved entry.
            If index = DisableObjects.Count Then Exit Sub

            Dim num As Integer = 0

            ' num runs one ahead of i, so control 0 reads entry 1, skipping the KeyPreview at
            ' entry 0. An exception while setting Enabled is swallowed and the loop moves on.
            For i = 0 To DisableObjects.Item(index).DisabledForm.Controls.Count - 1
                num += 1

                If num <= DisableObjects.Item(index).AreControlsEnabled.Count Then
                    Try


                        DisableObjects.Item(index).DisabledForm.Controls(i).Enabled = DisableObjects.Item(index).AreControlsEnabled.Item(num)

                    Catch ex As Exception
                    End Try
                End If
            Next

            ResetFocus(DisableObjects.Item(index).DisabledForm, DisableObjects.Item(index).FocusedControl)

            DisableObjects.Item(index).DisabledForm.Enabled = True
            ' KeyPreview comes back from entry 0, which DisableForm cleared.
            DisableObjects.Item(index).DisabledForm.KeyPreview = DisableObjects.Item(index).AreControlsEnabled.Item(0)

            ' Removing the entry allows the same form to be disabled and saved again later.
            DisableObjects.RemoveAt(index)

            System.Windows.Forms.Application.DoEvents()
        End If

    End Sub
#End Region

#Region "CreatePopUpMessage"

    ''' <summary>
    ''' Metodo che richiama la funzione di creazione di un popup di Errore
    ''' </summary>
    ''' <param name="Message">Messaggio da visualizzare</param>
    ''' <remarks></remarks>
    Friend Sub DisplayErrorMessage(ByVal Message As String)
        ' A fixed 5000 ms timed popup; with no container form, nothing is disabled around it.
        CreatePopUpMessage(Message, 5000, ValsaTra.TTMsgWindow.enTypeMsgWindow.ERRORWINDOW, Nothing)
    End Sub

    ''' <summary>
    ''' Metodo che mostra una messaggio di errore verde in forma automatica su un container specifico
    ''' </summary>
    ''' <param name="MsgID">Identificativo del messaggio da cercare nel database</param>
    ''' <param name="Interval">Intervallo dopo il quale il messaggio deve scomparire</param>
    ''' <param name="ContainerForm">Oggetto base sul quale creare il messaggio di errore</param>
    ''' <param name="myTranslator">Oggetto TranslatorMessages per la ricerca del messaggio nel database</param>
    ''' <remarks></remarks>
    Friend Sub DisplayErrorMessage(ByVal MsgID As String, ByVal Interval As Integer, ByVal ContainerForm As Form, ByVal myTranslator As ObroLor.RenvoNia)
        Dim mymsg As String = String.Empty

        ' Without a translator the popup shows an empty message.
        If myTranslator IsNot Nothing Then mymsg = myTranslator.TranslateMessage(MsgID)

        CreatePopUpMessage(mymsg, Interval, ValsaTra.TTMsgWindow.enTypeMsgWindow.ERRORWINDOW, ContainerForm)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Metodo che mostra una messaggio di errore verde in forma manuale su un container specifico
    ''' </summary>
    ''' <param name="Messages">Collection dei messaggi</param>
    ''' <param name="Buttons">Collection dei pulsanti</param>
    ''' <param name="ContainerForm">Oggetto base sul quale creare il messaggio di errore manuale</param>
    ''' <remarks></remarks>
    Friend Sub DisplayErrorMessage(ByVal Messages As Specialized.StringCollection, ByVal Buttons As Specialized.StringCollection, ByVal ContainerForm As Form)
        ' Interval -1 and Height -1 make CreatePopUpMessage choose its defaults; the first button
        ' (index 0) starts selected.
        CreatePopUpMessage(Messages, -1, _
                           Buttons, 0, MsgWindow.enTypePopUp.BUTTONS, _
                           -1, New Font("Arial", 28, FontStyle.Bold), ContentAlignment.MiddleCenter, _
                           True, ValsaTra.TTMsgWindow.enTypeMsgWindow.ERRORWINDOW, ContainerForm)
    End Sub


    ''' <summary>
    ''' Wraps a single message into a collection and shows it as a TIMED popup with automatic
    ''' height.
    ''' </summary>
    Private Function CreatePopUpMessage(ByVal Message As String, ByVal interval As Integer, ByVal TypeMessage As ValsaTra.TTMsgWindow.enTypeMsgWindow, ByVal ContainerForm As Form) As MsgWindow.enPressedKey
        Dim Messages As New Specialized.StringCollection
        Messages.Add(Message)

        Return CreatePopUpMessage(Messages, interval, _
                                  Nothing, 0, MsgWindow.enTypePopUp.TIMED, -1, _
                                  New Font("Arial", 28, FontStyle.Bold), ContentAlignment.MiddleCenter, True, TypeMessage, ContainerForm)
    End Function

    Private Function CreatePopUpMessage(ByVal Messages As Specialized.StringCollection, ByVal interval As Integer, _
                                        ByVal Buttons As Specialized.StringCollection, ByVal SelectedButton As Integer, ByVal TypeForm As MsgWindow.enTypePopUp, _
                                        ByVal Height As Integer, ByVal MyFont As Font, ByVal MyAlign As ContentAlignment, _
                                        ByVal MustDisableForm As Boolean, ByVal TypeMessage As ValsaTra.TTMsgWindow.enTypeMsgWindow, ByVal ContainerForm As Form) As MsgWindow.enPressedKey

        If MustDisableForm Then
            ' Only the container's active MDI child is disabled, not the container itself.
            If ContainerForm IsNot Nothing AndAlso ContainerForm.ActiveMdiChild IsNot Nothing Then
                DisableForm(ContainerForm.ActiveMdiChild)
            End If
        End If

        TTMsgWindow = New MsgWindow
        TTMsgWindow.TypeMsgWindow = TypeMessage
        TTMsgWindow.NumberInfos = Messages.Count
        TTMsgWindow.Infos = Messages
        TTMsgWindow.InfosFont = MyFont

        ' A Height of -1 means the height is computed from the measured text.
        If Height <> -1 Then
            TTMsgWindow.Height = Height
        Else
            Dim MyGraphics As Graphics

            Dim G As New PictureBox
            MyGraphics = G.CreateGraphics
            Dim Altezza As Single = 0
            Dim sizeString As SizeF

            For i As Integer = 0 To Messages.Count - 1
                sizeString = MyGraphics.MeasureString(Messages.Item(i), MyFont)

                ' Text wider than the window minus a 20-pixel margin is counted as several lines.
                ' For example, with a 600-pixel window (580 usable) and a string 1300 wide, DivRem
                ' gives 2 remainder 140, rounded up to 3 lines of that string's height.
                If sizeString.Width > TTMsgWindow.Width - 20 Then
                    Dim locQuoz, locRemain As Integer
                    locQuoz = Math.DivRem(Convert.ToInt32(sizeString.Width), TTMsgWindow.Width - 20, locRemain)

                    If locRemain > 0 Then
                        locQuoz += 1
                    End If

                    Altezza += locQuoz * sizeString.Height
                Else
                    Altezza += sizeString.Height
                End If
            Next

            MyGraphics.Dispose()
            G.Dispose()
            ' 130 pixels are added on top of the text height.
            TTMsgWindow.Height = (Convert.ToInt32(System.Math.Round(Altezza, 0)) + 130)
        End If

        TTMsgWindow.InfosTextAlign = MyAlign
        Select Case TypeForm
            Case MsgWindow.enTypePopUp.TIMED
                TTMsgWindow.NumberButtons = 0
                ' -1 selects the 5000 ms default.
                If interval = -1 Then
                    interval = 5000
                End If
                TTMsgWindow.IntervalTimer = interval
                TTMsgWindow.TypePopUp = MsgWindow.enTypePopUp.TIMED

            Case MsgWindow.enTypePopUp.YES_OR_NO
                TTMsgWindow.EnableTimer = False
                ' For YES_OR_NO the selected button is set only when positive; BUTTONS below
                ' always assigns it.
                If SelectedButton > 0 Then
                    TTMsgWindow.SelectedButton = SelectedButton
                End If

                TTMsgWindow.TypePopUp = MsgWindow.enTypePopUp.YES_OR_NO
                ' 100 pixels are added for the button row.
                TTMsgWindow.Height += 100
            Case MsgWindow.enTypePopUp.BUTTONS
                TTMsgWindow.EnableTimer = False
                TTMsgWindow.NumberButtons = Buttons.Count
                TTMsgWindow.SelectedButton = SelectedButton
                TTMsgWindow.ButtonsText = Buttons
                TTMsgWindow.TypePopUp = MsgWindow.enTypePopUp.BUTTONS
                TTMsgWindow.Height += 100

        End Select
        TTMsgWindow.ShowInTaskbar = False
        ' ShowDialog blocks until the popup closes, so the form stays disabled for the whole time
        ' it is shown.
        TTMsgWindow.ShowDialog()

        If MustDisableForm Then
            ' ActiveMdiChild is read again after the dialog closes; EnableForm does nothing for a
            ' form that has no saved entry.
            If ContainerForm IsNot Nothing AndAlso ContainerForm.ActiveMdiChild IsNot Nothing Then
                EnableForm(ContainerForm.ActiveMdiChild)
            End If
        End If

        ' PressedKey is read before Dispose, so the result survives the window.
        Dim Pressed As MsgWindow.enPressedKey = TTMsgWindow.PressedKey
        TTMsgWindow.Dispose()
        Return Pressed

    End Function

#End Region

End Module

#End Region
