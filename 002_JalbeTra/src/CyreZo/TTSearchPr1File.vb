Namespace CyreZo

#Region "Class TTSearchPr1File"
    ''' <summary>
    ''' Classe che consente di ricercare i veicoli negli pre mctc 1.0
    ''' </summary>
    ''' <remarks>Pre DL 29/02/2012</remarks>
    <CLSCompliant(True)> Public Class TTSearchPr1File
        Inherits TTSearchAccPre1File

#Region "Costanti"

        Private Const EXTENSION As String = ".PRE"

#End Region

#Region "Metodi"

        ''' <summary>
        ''' An empty check path leaves PredefinedValues as Nothing, so non-heavy vehicles keep their
        ''' description but get no Type.
        ''' </summary>
        Public Sub New(ByVal FilePathValue As String, ByVal PathFileCheck As String)
            MyBase.New(FilePathValue, PathFileCheck, EXTENSION)
        End Sub

#End Region

    End Class
#End Region

End Namespace
