Namespace CyreZo

    ''' <summary>
    ''' Result file of MCTC 1, created by TTAccPreFile.ConvertPreIntoAcc for an .acc.
    ''' </summary>
    <CLSCompliant(True)> Public Class TTResult1File
        Inherits TTResultFile

        Public Sub New(ByVal FileName As String)
            MyBase.New(FileName)
            MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_1
        End Sub

    End Class

End Namespace
