Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the forms under test on one message-loop thread, and gives the tests a working folder
''' made from the AxoNet stand-in's sample (OK_Services.xml, AsanetServices.txt, DMS).
''' </summary>
Public Module Ui
    ''' <summary>
    ''' Control living on the message-loop thread; its handle is what lets Invoke and BeginInvoke
    ''' run delegates there, and all callers in the process share it.
    ''' </summary>
    Private marshal As Control

    Private Sub Start()
        If marshal IsNot Nothing Then Exit Sub
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                marshal = New Control
                                marshal.CreateControl()
                                ' Reading Handle forces the window handle to be made on this
                                ' thread before ready is set, since Invoke needs it.
                                Dim h = marshal.Handle
                                ready.Set()
                                ' A message loop with no form keeps running; the background flag
                                ' lets the test process exit anyway.
                                Application.Run()
                            End Sub)
        ' WinForms controls need a single-threaded apartment.
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    Public Function Run(Of T)(f As Func(Of T)) As T
        Start()
        Return CType(marshal.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Start()
        marshal.Invoke(a)
    End Sub

    ''' <summary>Starts an action that may open a modal dialog, without waiting for it.</summary>
    Public Sub Post(a As Action)
        Start()
        ' BeginInvoke returns at once, so a ShowDialog inside the action does not block the test.
        marshal.BeginInvoke(a)
    End Sub

    ''' <summary>
    ''' Polls cond on the UI thread every 100 ms until the deadline and returns False on timeout;
    ''' the default 15 s allows about 150 polls.
    ''' </summary>
    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            If Run(cond) Then Return True
            Thread.Sleep(100)
        End While
        Return False
    End Function

    Public Function OpenForm(Of T As Form)() As T
        Dim found As T = Nothing
        WaitFor(Function()
                    ' Only visible forms count; after the timeout found stays Nothing.
                    found = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                    Return found IsNot Nothing
                End Function)
        Return found
    End Function

    ''' <summary>Clicks a button that a form holds as a Friend WithEvents member, on this thread.</summary>
    Public Sub Click(form As Form, button As String)
        ' WithEvents members are exposed as properties, and Friend ones need the NonPublic flag;
        ' PerformClick must run on the UI thread, which Press arranges.
        Dim p As PropertyInfo = form.GetType().GetProperty(button, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        CType(p.GetValue(form, Nothing), Button).PerformClick()
    End Sub

    Public Sub Press(form As Form, button As String)
        Run(Sub() Click(form, button))
    End Sub

    Public Function RepoRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test binaries until a folder holding "stubs" is found.
        While Not Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    Public Function NewWorkFolder() As String
        Dim work As String = Path.Combine(Path.GetTempPath(), "acasahost-" & Guid.NewGuid().ToString("N"))
        Dim sample As String = Path.Combine(RepoRoot(), "stubs", "AxoNet", "sample")
        For Each f In Directory.GetFiles(sample, "*", SearchOption.AllDirectories)
            ' Keeps each file's path relative to sample, so the copy has the same layout inside a
            ' new GUID-named folder.
            Dim target As String = Path.Combine(work, f.Substring(sample.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        Return work
    End Function
End Module
