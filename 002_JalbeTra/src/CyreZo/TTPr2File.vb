Namespace CyreZo

    ''' <summary>
    ''' Booking file of MCTC 2 (PR2): checked like an AC2 against the check file and MCTC.INI.
    ''' </summary>
    <CLSCompliant(True)> Public Class TTPr2File
        Inherits TTAccPre2File

        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal NumberLane As String, ByVal MctcIniFile As String)
            MyBase.New(FileName, CheckFileDir, NumberLane, MctcIniFile)
        End Sub

        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal MctcIniFile As String)
            MyBase.New(FileName, CheckFileDir, MctcIniFile)
        End Sub

    End Class

End Namespace
