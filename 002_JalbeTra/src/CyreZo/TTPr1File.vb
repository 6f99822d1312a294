Namespace CyreZo

    ''' <summary>
    ''' Booking file of MCTC 1 (PRE): checked like an ACC against the check file of its folder.
    ''' </summary>
    <CLSCompliant(True)> Public Class TTPr1File

        Inherits TTAccPre1File

        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal NumberLane As String)
            MyBase.New(FileName, CheckFileDir, NumberLane)
        End Sub

        Public Sub New(ByVal FileName As String, ByVal CheckFileDir As String)
            MyBase.New(FileName, CheckFileDir)
        End Sub

        Public Shadows Sub WriteToFile()
            MyBase.WriteToFile()
        End Sub

    End Class

End Namespace
