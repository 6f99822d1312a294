''' <summary>
''' Holds application-wide constants and shared order state, and checks that required configuration
''' files are present. ControlResources stops at the first missing file, shows a warning box and
''' returns False.
''' </summary>
Module modApp

    Public Const AppName As String = "ACAsaHost"
    Public Const AppVers As String = "v1.4"
    Public Const AppTitle As String = "A/C Asanetwork"

    Private Const AWNCLIENT As String = "AwnClient.NET2.dll"
    Private Const AWNCOLLECTION As String = "AwnCollection.NET2.dll"
    Private Const AWNCORE As String = "AwnCore.NET2.dll"
    Private Const AWNCLIENTCONFIG As String = "OK_Services.xml"
    Private Const JALBETRA As String = "JalbeTra.dll"

    Public gblnCloseAll As Boolean = False
    Public StationTcpLock As String = "stationlock"
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is ReDim'd.
    ''' </summary>
    Public OrderStarted() As OrdStart
    Public CountOrderStarted As Integer = 0

    Public Structure OrdStart
        Dim Order As String
        Dim Pos As Integer
        Dim SerialNumber As String
    End Structure

    ''' <summary>
    ''' Checks OK_Services.xml before AsanetServices.txt and returns True only when both exist.
    ''' </summary>
    Public Function ControlResources() As Boolean

        ' The path is built from Environment.CurrentDirectory, so the result depends on the
        ' working directory at call time rather than the executable's folder.
        If Not System.IO.File.Exists(Environment.CurrentDirectory & "\" & AWNCLIENTCONFIG) Then
            MessageBox.Show(AWNCLIENTCONFIG & " file not present. Must be in " & System.Environment.CurrentDirectory, "RENTADEXAsaHost", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
            Return False
        End If
        If Not System.IO.File.Exists(Environment.CurrentDirectory & "\AsanetServices.txt") Then
            MessageBox.Show("AsanetServices.txt file not present. Must be in " & System.Environment.CurrentDirectory, "RENTADEXAsaHost", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
            Return False
        End If

        Return True
    End Function

End Module
