' Shows a licence text and reports whether the user accepted it. When the form's handle is
' created, the file named by FileName is loaded as rich text into Text1. Checking Accept1 enables
' SecondPart and copies the part of the licence after the first run of more than three blank lines
' into Text2. Closing through Esc returns OK only when both Accept1 and Accept2 are checked, and
' F1 raises PrintLicence for subscribers to handle.
Imports JalbeTra.ObroLor.ConstNote
Imports JalbeTra.ObroLor
Imports System.IO

Namespace ValsaTra
Friend Class LicenceWindow
    Inherits FenleNix

    Friend Event PrintLicence()

    '----------------------------------------------------------------------------
    Private FileNameVar As String
    Private myTranslatorVar As RenvoNia
    Public Property MyTranslator() As RenvoNia
        Get
            Return Me.myTranslatorVar
        End Get
        Set(ByVal value As RenvoNia)
            Me.myTranslatorVar = value
        End Set
    End Property
    ''' <summary>
    ''' FileName and MyTranslator must be set before the handle is created, because both are
    ''' dereferenced here.
    ''' </summary>
    Private Sub LicenceWindow_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        MyTranslator.TranslateForm(Me)
        Me.BackColor = SyriZa.BackgroundColor
        ' When the given path is missing, the same path with its extension replaced by ENG is
        ' tried, so licence.ITA becomes licence.ENG.
        If Not File.Exists(Me.FileName) Then
            Me.FileName = Path.ChangeExtension(Me.FileName, "ENG")
        End If
        ' If neither file exists, a translated message is shown and both acceptance boxes are
        ' disabled, so Esc can then only yield Cancel.
        If Me.FileName.Length = 0 OrElse Not IO.File.Exists(Me.FileName) Then
            Me.Text1.Text = MyTranslator.TranslateMessage("7204")
            'Forzo se non c'è la licenza inglese a non mostrare niente
            Me.Accept1.Enabled = False
            Me.Accept2.Enabled = False
            Return
        End If
        Me.Text1.LoadFile(Me.FileName, RichTextBoxStreamType.RichText)
    End Sub

    Private Sub LicenceWindow_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A single Alt, Control or Shift modifier is ignored, while keys with no modifier or with
        ' a combination of modifiers reach the inner Select.
        Select Case e.Modifiers
            Case Keys.Alt, Keys.Control, Keys.Shift
            Case Else
                Select Case e.KeyCode
                    Case Keys.Escape
                        If Me.Esc.Enabled = True Then Me.Esc.Focus()
                    Case Keys.F1
                        If Me.F1.Enabled = True Then Me.F1.Focus()
                End Select
        End Select

    End Sub
    ''' <summary>
    ''' Key down only moves focus to the button and key up performs the click, so one press clicks
    ''' it once.
    ''' </summary>
    Private Sub LicenceWindow_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.Modifiers
            Case Keys.Alt, Keys.Control, Keys.Shift
            Case Else
                Select Case e.KeyCode
                    Case Keys.Escape
                        If Me.Esc.Enabled = True Then Me.Esc.PerformClick()
                    Case Keys.F1
                        If Me.F1.Enabled = True Then Me.F1.PerformClick()
                End Select
        End Select

    End Sub


    Private Sub Esc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Esc.Click
        If Me.Accept1.Checked And Me.Accept2.Checked Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    Private Sub F1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles F1.Click
        RaiseEvent PrintLicence()
    End Sub
    '----------------------------------------------------------------------------
    Private Sub Accept1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Accept1.CheckedChanged
        If Me.Accept1.Checked Then
            Me.SecondPart.Enabled = True
            Dim i As Integer
            Dim empty As Boolean
            Dim IndexCount As Integer
            ' Counts consecutive empty lines in Text1. The first non-empty line after more than
            ' three of them sets empty and ends the loop with i on that line: for lines text, '',
            ' '', '', '', body, the loop stops at i = 5.
            Do
                If Me.Text1.Lines(i).Length = 0 Or String.Equals(Me.Text1.Lines(i), vbCrLf, StringComparison.OrdinalIgnoreCase) Then
                    IndexCount += 1
                    i += 1
                Else
                    If IndexCount > 3 Then
                        empty = True
                    Else
                        IndexCount = 0
                        i += 1
                    End If
                End If
            Loop While IndexCount <= 3 Or Not empty
            ' Every line from i to the end is copied into Text2, each followed by CR LF.
            Dim sb As New System.Text.StringBuilder
            For j As Integer = i To Me.Text1.Lines.Length - 1
                sb.Append(Me.Text1.Lines(j))
                sb.Append(vbCrLf)
            Next
            Me.Text2.Text = sb.ToString
        End If
    End Sub

    Private Sub NoAccept1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NoAccept1.CheckedChanged
        ' Undoes what Accept1 set up: the second section is disabled and its text cleared.
        If Me.NoAccept1.Checked Then
            Me.SecondPart.Enabled = False
            Me.Text2.Clear()
        End If
    End Sub

    Public Property FileName() As String
        Get
            Return Me.FileNameVar
        End Get
        Set(ByVal value As String)
            Me.FileNameVar = value
        End Set
    End Property

End Class
End Namespace
