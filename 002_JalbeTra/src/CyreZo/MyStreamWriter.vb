Imports System.IO
Imports System.Text

Namespace CyreZo
    Friend Class MyStreamWriter
        Inherits StreamWriter

        ''' <summary>
        ''' A fixed code page keeps the output independent of the system locale.
        ''' </summary>
        Private Const CODE_PAGE As Integer = 1252

        Public Sub New(ByVal FileName As String, ByVal Append As Boolean)
            MyBase.New(FileName, Append, Encoding.GetEncoding(CODE_PAGE))
        End Sub

    End Class
End Namespace
