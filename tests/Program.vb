Imports ACAsaHost

''' <summary>
''' "start &lt;folder&gt;": starts ACAsaHost there through its own Main, as the program starts, and
''' plays its user: closes the warning of a missing service file ("warning"), prints how many pixels
''' of its text colour each caption of the shown main window has ("captions N N"), presses X and
''' answers Yes. The exit code is the program's.
''' </summary>
Public Module Program
    Public Function Main(args As String()) As Integer
        If args.Length < 2 OrElse args(0) <> "start" Then Return 2
        Environment.CurrentDirectory = args(1)
        Dim seen As Integer = 0
        Dim user As New Timer With {.Interval = 500, .Enabled = True}
        AddHandler user.Tick, Sub()
                                  Dim shown = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList()
                                  Dim warning = shown.FirstOrDefault(Function(f) f.Text = "RENTADEXAsaHost")
                                  Dim box = shown.OfType(Of msgBox).FirstOrDefault()
                                  Dim host = shown.OfType(Of frmMain).FirstOrDefault()
                                  If warning IsNot Nothing Then
                                      Console.WriteLine("warning")
                                      warning.Close()
                                  ElseIf box IsNot Nothing Then
                                      Click(box, "F1")
                                  ElseIf host IsNot Nothing Then
                                      seen += 1
                                      If seen <> 3 Then Exit Sub
                                      Console.WriteLine("captions " & Text(host.Label1) & " " & Text(host.Label2))
                                      host.BeginInvoke(Sub() host.btnESC.PerformClick())
                                  End If
                              End Sub
        Global.ACAsaHost.My.MyApplication.Main(args)
        Return 0
    End Function

    ''' <summary>How many pixels of the control on the screen have its text colour.</summary>
    Private Function Text(c As Control) As Integer
        Return DisplayTests.Count(DisplayTests.Capture(c), c.ForeColor)
    End Function
End Module
