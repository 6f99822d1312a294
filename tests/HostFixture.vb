Imports System.Reflection
Imports ACAsaHost

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One ACAsaHost main window for the whole "host" collection, started as the program starts it:
''' from a working folder, through frmMain's Load. Its station search runs, so the tests run
''' inside a network namespace (see the README).
''' </summary>
Public Class HostFixture
    Implements IDisposable

    Public ReadOnly Work As String
    Public ReadOnly Host As frmMain

    Public Sub New()
        Work = NewWorkFolder()
        File.WriteAllText(Path.Combine(Work, "9_9_Y_AsanetResult.xml"), "<left/>")
        Environment.CurrentDirectory = Work
        Host = Run(Function() New frmMain)
        Run(Sub() Host.Show())
        WaitFor(Function() Lines().Length > 0)
    End Sub

    Public ReadOnly Property Dms As String
        Get
            Return Path.Combine(Work, "DMS")
        End Get
    End Property

    ''' <summary>The lines of AsanetServices.txt as the program last wrote them.</summary>
    Public Function Lines() As String()
        Try
            Return File.ReadAllLines(Path.Combine(Work, "AsanetServices.txt"))
        Catch ex As IOException
            Return New String() {}
        End Try
    End Function

    ''' <summary>Puts an order file into the DMS folder. It is written aside and moved in, as the client
    ''' may open a new order file before the writer has it.</summary>
    Public Sub PutOrder(name As String, text As String)
        File.WriteAllText(Path.Combine(Dms, name & ".new"), text)
        File.Move(Path.Combine(Dms, name & ".new"), Path.Combine(Dms, name))
    End Sub

    Public Function Answer(order As String) As String
        Dim f As String = Path.Combine(Dms, "Answers", order & ".xml")
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    ''' <summary>Ends the program's threads the way its X button does, without ending the process.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Run(Sub()
                GEN_DisconnectAll()
                Dim search = CType(GetType(frmMain).GetField("ThreadSearch", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Host), Threading.Thread)
                If search IsNot Nothing Then search.Abort()
                cliRentadexAsaHostBroadCast.Close()
                If UDP_ThreadReceive IsNot Nothing Then UDP_ThreadReceive.Abort()
                Host.AwnOrderClient1.Active = False
                Host.NotifyIcon.Visible = False
                Host.Dispose()
            End Sub)
    End Sub
End Class

<CollectionDefinition("host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class
