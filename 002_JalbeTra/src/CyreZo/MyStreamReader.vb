' A StreamReader for a file path that decodes text with code page 1252 instead of UTF-8.
Imports System.IO
Imports System.Text

Namespace CyreZo
    Friend Class MyStreamReader
        Inherits StreamReader

        Private Const CODE_PAGE As Integer = 1252

        Public Sub New(ByVal FilePath As String)
            MyBase.New(FilePath, Encoding.GetEncoding(CODE_PAGE))
        End Sub

    End Class
End Namespace
