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
            ' WriteLine ends lines with CRLF, as the readers expect, also where the system's
            ' new line is LF alone.
            NewLine = vbCrLf
        End Sub

    End Class
End Namespace
