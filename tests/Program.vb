Imports ACAsaHost

''' <summary>
''' "close-yes &lt;folder&gt;": starts frmMain there, presses X and answers Yes. The X button ends
''' the process with code 0; were it to return, this exits with 3.
''' </summary>
Public Module Program
    Public Function Main(args As String()) As Integer
        If args.Length < 2 OrElse args(0) <> "close-yes" Then Return 2
        Environment.CurrentDirectory = args(1)
        Dim host As New frmMain
        host.Show()
        Dim answer As New Timer With {.Interval = 500, .Enabled = True}
        AddHandler answer.Tick, Sub()
                                    Dim box = Application.OpenForms.OfType(Of msgBox).FirstOrDefault(Function(f) f.Visible)
                                    If box IsNot Nothing Then Click(box, "F1")
                                End Sub
        Application.DoEvents()
        host.btnESC.PerformClick()
        Return 3
    End Function
End Module
