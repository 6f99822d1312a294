Imports System.IO

Namespace CyreZo
    ''' <summary>
    ''' Classe che permette il caricamento di un file di configurazione criptato
    ''' </summary>
    <CLSCompliant(True)>
    Public Class DaldaRex

#Region "Constants"
        Public Enum enErrorCode
            UNUSED
            OK
            ERR_FILE_READ
            ERR_FILE_NOT_FOUND
            ERR_INDEX_NOT_FOUND
        End Enum

#End Region

#Region "Costructors"
        ''' <summary>
        ''' Decodes the whole file up front; on a missing or unreadable file it exits early with
        ''' AllValues left as Nothing, so callers should check ErrorCode first.
        ''' </summary>
        Public Sub New(ByVal FilePath As String)
            FileNameVar = FilePath
            ErrorCodeVar = enErrorCode.OK
            If Not IO.File.Exists(FileNameVar) Then
                ErrorCodeVar = enErrorCode.ERR_FILE_NOT_FOUND
                Exit Sub
            End If
            Dim sr As StreamReader = Nothing
            Dim t As String = String.Empty
            Try
                sr = New MyStreamReader(FileNameVar)
                t = sr.ReadToEnd()
            Catch exp As SystemException
                ' Any SystemException while reading maps to ERR_FILE_READ, and the Finally block
                ' still closes a reader that was opened.
                ErrorCodeVar = enErrorCode.ERR_FILE_READ
            Finally
                If Not (sr Is Nothing) Then
                    sr.Close()
                End If
            End Try
            If ErrorCodeVar <> enErrorCode.OK Then
                Exit Sub
            End If
            ' Splitting only on CRLF with None keeps empty lines, so entry i matches file line i,
            ' and a trailing CRLF adds one empty entry.
            Dim st(0) As String
            st(0) = vbCrLf
            Dim t0 As String()
            t0 = t.Split(st, StringSplitOptions.None)
            AllValues = New System.Collections.Specialized.StringCollection
            For i As Integer = 0 To t0.Length - 1
                AllValues.Add(Decrypt(t0(i)))
            Next
        End Sub

#End Region

#Region "Variables"
        Private FileNameVar As String
        ''' <summary>
        ''' Never reset to OK after construction, so an ERR_INDEX_NOT_FOUND set by the indexer stays
        ''' visible afterwards.
        ''' </summary>
        Private ErrorCodeVar As enErrorCode
        Private AllValues As System.Collections.Specialized.StringCollection
#End Region

#Region "Method"
        Public ReadOnly Property ErrorCode() As enErrorCode
            Get
                Return (ErrorCodeVar)
            End Get
        End Property

        ''' <summary>
        ''' Zero-based; an out-of-range or unloaded lookup returns String.Empty, which looks the
        ''' same as a real empty line unless ErrorCode is read.
        ''' </summary>
        Default Public ReadOnly Property Datif(ByVal index As Integer) As String
            Get
                If AllValues Is Nothing Then
                    ErrorCodeVar = enErrorCode.ERR_INDEX_NOT_FOUND
                    Return (String.Empty)
                End If
                If index < 0 OrElse AllValues.Count <= index Then
                    ErrorCodeVar = enErrorCode.ERR_INDEX_NOT_FOUND
                    Return (String.Empty)
                End If
                Return (AllValues(index))
            End Get
        End Property

        ''' <summary>
        ''' Keystream state shared by Decrypt and caso; each line's first pair reseeds it, so lines
        ''' decode independently of each other.
        ''' </summary>
        Private seme As Integer
        ''' <summary>
        ''' The first pair is the seed, and each later pair is one value XORed with the next caso
        ''' byte; decoding stops at the end of the line or at the first pair GetByte rejects.
        ''' </summary>
        Private Function Decrypt(ByVal line As String) As String
            If line.Length = 0 Then
                Return (line)
            End If
            seme = GetByte(line)
            If line.Length >= 2 Then
                line = line.Remove(0, 2)
            Else
                Return (String.Empty)
            End If
            If line.Length = 0 Then
                Return (line)
            End If
            Dim bb As Integer
            Dim t As String = String.Empty
            Do
                bb = GetByte(line)
                If bb >= 0 Then
                    t &= Convert.ToChar(bb Xor caso()).ToString
                End If
                If line.Length >= 2 Then
                    line = line.Remove(0, 2)
                End If
            Loop Until line.Length = 0 OrElse bb < 0
            Return (t)
        End Function

        ''' <summary>
        ''' A first letter above 'Z' is shifted down by 32, then value = (first - 'A') + ('9' -
        ''' second) * 26, so "B8" gives 1 + 1 * 26 = 27; a character below '0' gives -1.
        ''' </summary>
        Private Function GetByte(ByVal line As String) As Integer
            Dim sb As New System.Text.StringBuilder(line)
            If sb(0) > "Z"c Then
                sb(0) = Convert.ToChar(Convert.ToInt32(sb(0)) - (Convert.ToInt32("z"c) - Convert.ToInt32("Z"c)))
            End If
            If sb(0) < "0"c Or sb(1) < "0"c Then
                Return (-1)
            End If
            Return ((Convert.ToInt32(sb(0)) - Convert.ToInt32("A"c)) + ((Convert.ToInt32("9"c) - Convert.ToInt32(sb(1))) * (Convert.ToInt32("Z"c) - Convert.ToInt32("A"c) + 1)))
        End Function

        ''' <summary>
        ''' Steps seme to (seme * 5737 + 1) mod 65536 and returns its high byte: seme 27 gives
        ''' 154900, remainder 23828, result 93.
        ''' </summary>
        Private Function caso() As UInt16
            Dim qq, rr As Int32
            qq = seme * 5737 + 1
            System.Math.DivRem(qq, 65536, rr)
            seme = Convert.ToUInt16(rr)
            Return (Convert.ToUInt16(seme >> 8))
        End Function

#End Region


    End Class
End Namespace
