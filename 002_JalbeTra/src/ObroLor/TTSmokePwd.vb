' Turns an encoded string into a password by one of two schemes picked by the constructor's level,
' leaving the text in BuiltPwd and the outcome in ErrorPwd. Level 2 reads two-character pairs and
' mixes each with a 16-bit running value; level 3 shifts each character by its position.
Imports System.Text
Namespace ObroLor

    Friend Class TTSmokePwd

#Region "Member"

        Private LevelVar As Integer
        Private BuiltPwdVar As String
        Private ErrorPwdVar As enErrorPwd

#End Region


#Region "Proprietà"

        'Proprietà che descrive l'errore occorso per il calcolo della pwd
        Public ReadOnly Property ErrorPwd() As enErrorPwd
            Get
                Return ErrorPwdVar
            End Get
        End Property

        Public ReadOnly Property BuiltPwd() As String
            Get
                Return BuiltPwdVar
            End Get
        End Property

#End Region

#Region "Metodi"

        'Costruttore
        Public Sub New()
            LevelVar = 2
            BuiltPwdVar = String.Empty
            ErrorPwdVar = enErrorPwd.OK
        End Sub

        'Costruttore
        Public Sub New(ByVal strDecrypt As String, ByVal newLevel As Integer)
            ' Levels below 2 set WRONG_LEVEL; levels above 3 match no case, so BuiltPwd stays
            ' Nothing and ErrorPwd keeps its default UNUSED.
            If newLevel >= 2 Then
                Select Case newLevel
                    Case 2
                        CreatePwdLevel2(strDecrypt)
                    Case 3
                        CreatePwdLevel3(strDecrypt)
                End Select
            Else
                BuiltPwdVar = String.Empty
                ErrorPwdVar = enErrorPwd.WRONG_LEVEL
            End If
        End Sub

        Private Sub CreatePwdLevel2(ByVal strDecrypt As String)
            Dim sourceString As New StringBuilder(strDecrypt)
            Dim targetString As New StringBuilder

            ' The first pair only seeds the running value and produces no character; each later
            ' pair yields one output character.
            Dim up As Integer = get_byte(sourceString)
            sourceString = sourceString.Remove(0, 2)
            Dim current As Integer = 0
            Dim err As Boolean = False
            Do
                Dim down As Integer = get_byte(sourceString)
                ' A pair with a character below '0' ends decoding; the characters built so far are
                ' still stored, and ErrorPwd is set to OK.
                If down < 0 Then
                    err = True
                    Exit Do
                End If
                Dim divd As Integer
                ' DivRem hands back the remainder in divd, so up becomes (up * 5737 + 1) mod
                ' 65536, which stays within 0..65535 while up is non-negative; a seed of -1 from
                ' get_byte gives a negative remainder, and ToUInt16 then throws OverflowException.
                Math.DivRem(up * 5737 + 1, 65536, divd)  'up = up * 5737 + 1
                'divd sempre minore di up
                up = Convert.ToUInt16(divd)

                targetString.Append(Convert.ToChar(Convert.ToUInt16(up >> 8) Xor down))
                If sourceString.Length <= 2 Then
                    Exit Do
                Else
                    sourceString = sourceString.Remove(0, 2)
                    current = current + 1
                End If
            Loop While Not err
            BuiltPwdVar = targetString.ToString
            ErrorPwdVar = enErrorPwd.OK
        End Sub

        Private Function get_byte(ByVal source As StringBuilder) As Short
            ' A first character above 'Z' is moved down by 32 ('z' minus 'Z') in place in the
            ' caller's builder, so lowercase letters read as uppercase.
            If source.Chars(0) > "Z"c Then source(0) = Convert.ToChar(Convert.ToInt32(source.Chars(0)) - _
                                               (Convert.ToInt32("z"c) - Convert.ToInt32("Z"c)))
            If (source.Chars(0) < "0"c) Or (source.Chars(1) < "0"c) Then Return -1
            ' The value is (first - 'A') + ('9' - second) * 26; e.g. "B8" gives 1 + 1 * 26 = 27.
            Return Convert.ToInt16(Convert.ToInt32(source.Chars(0)) - _
                                  Convert.ToInt32("A"c) + (Convert.ToInt32("9"c) - Convert.ToInt32(source.Chars(1))) _
                                  * (Convert.ToInt32("Z"c) - Convert.ToInt32("A"c) + 1))
        End Function

        Private Sub CreatePwdLevel3(ByVal strDecrypt As String)
            Dim targetString As New StringBuilder
            Dim pos As Integer

            For pos = 0 To strDecrypt.Length - 1
                ' The character at position pos is lowered by pos + 1: "BCD" gives "AAA".
                targetString.Append(Convert.ToChar(Convert.ToInt32(strDecrypt.Chars(pos)) - pos - 1))
            Next
            BuiltPwdVar = targetString.ToString
            ErrorPwdVar = enErrorPwd.OK
        End Sub

#End Region

#Region "Enum"

        Public Enum enErrorPwd As Integer
            UNUSED = 0
            OK = 1
            WRONG_LEVEL = 2
        End Enum

#End Region

    End Class

End Namespace
