Imports System.Text.RegularExpressions

Namespace LorraNix

    ''' <summary>
    ''' The CRC check of a protected RS reply. The reply's fields are: field 0, the salt (three
    ''' bytes as six hex digits, which prefix the RC4 key); the data fields, already decrypted by
    ''' the caller; and last, the CRC field. The CRC is the CRC-32 (IEEE 802.3, reflected, as in
    ''' ZIP) of the data fields' text joined without separator, one byte per character. Its eight
    ''' upper-case hex digits are RC4-encrypted with the key (salt and device key) and sent as
    ''' sixteen hex digits.
    ''' </summary>
    <CLSCompliant(True)> Public Class Crc32

        ''' <summary>
        ''' True when the last field holds the CRC of the fields between the first and the last.
        ''' HexPattern is the start of the hex pattern, which the field's length completes. It
        ''' never throws: a malformed reply is only a wrong CRC.
        ''' </summary>
        Public Function IsCRC32Ok(ByVal Values As Collections.Specialized.StringCollection, ByVal HexPattern As String, ByVal Cipher As Rc4, ByVal Key As String) As Boolean
            Try
                If Values Is Nothing OrElse Values.Count < 2 Then Return False
                Dim Field As String = Values(Values.Count - 1)
                If Not Regex.IsMatch(Field, HexPattern & "{16}$") Then Return False
                Dim Data As New Text.StringBuilder
                For Index As Integer = 1 To Values.Count - 2
                    Data.Append(Values(Index))
                Next
                Return String.Equals(Cipher.Decrypt(Key, Field), Compute(Data.ToString()).ToString("X8"))
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The CRC-32 of the text, one byte per character.</summary>
        Private Shared Function Compute(ByVal Text As String) As UInteger
            Dim Crc As UInteger = &HFFFFFFFFUI
            For Each Character As Char In Text
                Crc = Crc Xor (CUInt(AscW(Character)) And &HFFUI)
                For Bit As Integer = 1 To 8
                    Crc = If((Crc And 1UI) = 1UI, (Crc >> 1) Xor &HEDB88320UI, Crc >> 1)
                Next
            Next
            Return Not Crc
        End Function

    End Class

End Namespace
