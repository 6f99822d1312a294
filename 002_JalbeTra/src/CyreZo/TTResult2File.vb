Namespace CyreZo

    ''' <summary>
    ''' Result file of MCTC 2, created by TTAccPreFile.ConvertPreIntoAcc for an .ac2, which comes out
    ''' signed.
    ''' </summary>
    <CLSCompliant(True)> Public Class TTResult2File
        Inherits TTResultFile

        ''' <summary>
        ''' How the bench is linked; the value's digit is carried in the checksum ('K' format).
        ''' </summary>
        Public Enum Collegamento
            DIR
            RETE
            RSSE
            RSCE
        End Enum

        ''' <summary>The link that new checksums carry.</summary>
        Public Shared TipoCollegamento As Collegamento = Collegamento.RETE

        Public Sub New(ByVal FileName As String)
            MyBase.New(FileName)
            MCTCTypeProtocol = enResultMCTCType.RESULT_MCTC_2
        End Sub

    End Class

End Namespace
