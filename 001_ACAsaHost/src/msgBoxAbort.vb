Imports System.Collections.Specialized
Imports JalbeTra.ValsaTra

''' <summary>
''' Yes/No question on the library's message window: Esc answers No, F1 answers Yes.
''' Confirms the abort of the selected order.
''' </summary>
Public Class msgBoxAbort
    Inherits TTMsgWindow

    Public Sub New()
        Me.New("Abort the selected order?")
    End Sub

    Protected Sub New(ByVal question As String)
        MyBase.New()
        Dim texts As New StringCollection
        Title = AppTitle
        TypeMsgWindow = enTypeMsgWindow.WARNINGWINDOW
        AutomaticallyRecomputeHeigh = True
        NumberButtons = 2
        texts.AddRange(New String() {"No", "Yes"})
        ButtonsText = texts
        NumberInfos = 1
        texts = New StringCollection
        texts.Add(question)
        Infos = texts
    End Sub

    Private Sub msgBoxAbort_EscClick() Handles Me.EscClick
        DialogResult = Windows.Forms.DialogResult.No
    End Sub

    Private Sub msgBoxAbort_F1Click() Handles Me.F1Click
        DialogResult = Windows.Forms.DialogResult.Yes
    End Sub
End Class

''' <summary>
''' The exit confirmation: Yes sets gblnCloseAll.
''' </summary>
Public Class msgBox
    Inherits msgBoxAbort

    Public Sub New()
        MyBase.New("Close " & AppName & "?")
    End Sub

    Private Sub msgBox_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        gblnCloseAll = (DialogResult = Windows.Forms.DialogResult.Yes)
    End Sub
End Class
