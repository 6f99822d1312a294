Imports System.Math

Namespace LorraNix

    ''' <summary>
    ''' Shared helpers for device registration. They build the RC4 key, encrypt it with RSA and
    ''' assemble the RS registration string.
    ''' </summary>
    Public Module RsUtility

#Region " Constant and Fields "

        ' Dimensione modulo RSA
        Private Const RSA_BIT_SIZE As Integer = 1024

        ' Stringa di esclusione caratteri non supportati
        Friend Const Regexx20x255String As String = "\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178"

#End Region

        ''' <summary>
        ''' Crea la chiave RC4 a partire da un stringa di 40 byte RAW
        ''' </summary>
        ''' <param name="BaseString">Stringa di 40 byte Raw</param>
        ''' <returns>Restituisce la chiave RC4 (5 byte)</returns>
        Public Function CreateRC4Key(ByVal BaseString As String) As String

            ' Any length other than 40 gives an empty string, not an exception, so callers must
            ' treat an empty result as failure.
            If BaseString.Length <> 40 Then Return String.Empty

            Dim ConvertedRC4Key As String

            Try
                ' The capacity of 13 matches the thirteen characters appended below.
                Dim sb As New System.Text.StringBuilder(13)

                ' Each step reads two characters as a hex pair and appends the character with that
                ' code. For example "4A" gives 74, which is 'J'.
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(1) & BaseString(2), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(4) & BaseString(5), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(7) & BaseString(8), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(10) & BaseString(11), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(13) & BaseString(14), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(16) & BaseString(17), 16)))
                ' From here the two digits are not adjacent, and the character between them (20,
                ' 23, 26, ...) is never read. Changing any position changes every key built from
                ' the same raw string.
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(19) & BaseString(21), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(22) & BaseString(24), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(25) & BaseString(27), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(28) & BaseString(30), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(31) & BaseString(33), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(34) & BaseString(36), 16)))
                sb.Append(System.Convert.ToChar(System.Convert.ToInt32(BaseString(37) & BaseString(39), 16)))

                ConvertedRC4Key = sb.ToString()
            Catch ex1 As FormatException
                ' A character that is not a hex digit in any read position ends here, with the
                ' same empty result as a wrong length.
                ConvertedRC4Key = String.Empty
            Catch ex2 As OverflowException
                ConvertedRC4Key = String.Empty
            End Try

            Return ConvertedRC4Key

        End Function

        ''' <summary>
        ''' Crea una chiave RC4 (5 byte)
        ''' </summary>
        ''' <returns>Restituisce la chiave RC4 (5 byte)</returns>
        ''' <remarks>Genera una chiave RAW di 40 byte prima di calcolare quella vera e propria</remarks>
        Public Function CreateRC4Key() As String

            Dim rc4RawKey As String = String.Empty

            Dim m As Integer = 0

            Using rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
                ' Two random bytes per pass give one 16-bit value.
                Dim randomBytes(1) As Byte

                ' m runs from 0 to 9, so ten passes of four characters give the 40 characters the
                ' other overload requires.
                While (m <= 9)
                    rng.GetBytes(randomBytes)
                    ' The padding keeps each block at four characters. For example, the value 266
                    ' becomes "10A" and then "010A". Without it the total length would drop below
                    ' 40 and the key would come back empty.
                    rc4RawKey += BitConverter.ToUInt16(randomBytes, 0).ToString("X").PadLeft(4, "0"c)
                    m += 1
                End While
            End Using

            Return CreateRC4Key(rc4RawKey)

        End Function

        ''' <summary>
        ''' Crea la stringa password per la codifica del numero di serie dell'apparato
        ''' </summary>
        ''' <param name="RC4Key">Chiave RC4</param>
        ''' <param name="ModuleBase64String">Modulo della chiave RSA</param>
        ''' <param name="ExponentBase64String">Esponente della chiave RSA</param>
        ''' <returns>Restituisce la string area contenente la chiave codificata dell'apparato</returns>
        ''' <remarks>Chiamare prima la funzione GetModuleAndExponentEncoded e ottene la coppia chiave pubblica/chiave privata</remarks>
        Public Function CreatePassword(ByVal RC4Key As String, ByVal ModuleBase64String As String, ByVal ExponentBase64String As String) As String

            Dim sdata() As Byte
            Dim encrypted() As Byte
            ' Invalid Base64 in either argument throws FormatException, which is not caught here.
            Dim Modulus As Byte() = Convert.FromBase64String(ModuleBase64String)
            Dim Exponent As Byte() = Convert.FromBase64String(ExponentBase64String)

            Using RsaAlgorithm As New System.Security.Cryptography.RSACryptoServiceProvider(RSA_BIT_SIZE)
                Dim param As New System.Security.Cryptography.RSAParameters()

                param.Modulus = Modulus
                param.Exponent = Exponent

                ' Only modulus and exponent are imported, so this instance can encrypt but cannot
                ' decrypt.
                RsaAlgorithm.ImportParameters(param)
                ReDim sdata(RC4Key.Length - 1)

                For m As Integer = 0 To RC4Key.Length - 1
                    ' Convert.ToByte throws OverflowException for characters above 255. Keys from
                    ' CreateRC4Key only hold codes 0 to 255.
                    sdata(m) = Convert.ToByte(RC4Key.Chars(m))
                Next

                ' False selects PKCS#1 v1.5 padding, not OAEP, and the decrypting side must match.
                ' With a 128-byte modulus at most 117 bytes fit, and the result is 128 bytes, or 172
                ' Base64 characters.
                encrypted = RsaAlgorithm.Encrypt(sdata, False)
            End Using

            Return Convert.ToBase64String(encrypted)

        End Function

        ''' <summary>
        ''' Calcola il checksum di una stringa
        ''' </summary>
        ''' <param name="Command">Stringa da controllare, detto comando</param>
        Friend Function ComputeCheckSum(ByVal Command As String) As String

            Dim iChkSum As Integer = 0

            ' The loop starts at 1, so the first character never counts. An empty or one-character
            ' string gives "00".
            For k As Integer = 1 To Command.Length - 1
                iChkSum += Convert.ToInt32(Command.Chars(k))
            Next

            ' Only the low byte is kept. For example, a sum of 419 (0x1A3) becomes 0xA3, "A3".
            iChkSum = iChkSum And 255

            Return iChkSum.ToString("X2")

        End Function

        ''' <summary>
        ''' Crea il checksum del comando RS
        ''' </summary>
        ''' <param name="Hash">Hash ricevuto (20 byte)</param>
        ''' <param name="PublicKey">Chiave pubblica (5 byte)</param>
        ''' <param name="RegistrationDate">Data di registrazione dell'apparato (YYYYMMDD)</param>
        ''' <param name="HomologationNumber">Numero di omologazione dell'apparato</param>
        ''' <param name="DeviceProtocol">Protocollo di comunicazione dell'apparato</param>
        ''' <returns>Restituisce il checksum calcolato dalla libreria</returns>
        ''' <remarks>La procedura calcola il checksum e lo restituisce come una stringa</remarks>
        Public Function CreateChecksumRs(ByVal Hash As String, ByVal PublicKey As String, ByVal RegistrationDate As String, ByVal HomologationNumber As String, ByVal DeviceProtocol As CyreZo.TTResult2File.Collegamento) As String

            ' Only lengths are checked. An empty HomologationNumber passes, and a non-hex
            ' character in Hash throws FormatException below, which is not caught.
            If Hash.Length <> 40 Or PublicKey.Length <> 5 Or RegistrationDate.Length <> 8 Or HomologationNumber.Length > 50 Then Return String.Empty

            Dim abyte(19) As Byte

            ' Each pair of hex characters becomes one byte, so 40 characters give 20 bytes.
            abyte(0) = Convert.ToByte(Convert.ToInt32(Hash(0) & Hash(1), 16))
            abyte(1) = Convert.ToByte(Convert.ToInt32(Hash(2) & Hash(3), 16))
            abyte(2) = Convert.ToByte(Convert.ToInt32(Hash(4) & Hash(5), 16))
            abyte(3) = Convert.ToByte(Convert.ToInt32(Hash(6) & Hash(7), 16))
            abyte(4) = Convert.ToByte(Convert.ToInt32(Hash(8) & Hash(9), 16))
            abyte(5) = Convert.ToByte(Convert.ToInt32(Hash(10) & Hash(11), 16))
            abyte(6) = Convert.ToByte(Convert.ToInt32(Hash(12) & Hash(13), 16))
            abyte(7) = Convert.ToByte(Convert.ToInt32(Hash(14) & Hash(15), 16))
            abyte(8) = Convert.ToByte(Convert.ToInt32(Hash(16) & Hash(17), 16))
            abyte(9) = Convert.ToByte(Convert.ToInt32(Hash(18) & Hash(19), 16))
            abyte(10) = Convert.ToByte(Convert.ToInt32(Hash(20) & Hash(21), 16))
            abyte(11) = Convert.ToByte(Convert.ToInt32(Hash(22) & Hash(23), 16))
            abyte(12) = Convert.ToByte(Convert.ToInt32(Hash(24) & Hash(25), 16))
            abyte(13) = Convert.ToByte(Convert.ToInt32(Hash(26) & Hash(27), 16))
            abyte(14) = Convert.ToByte(Convert.ToInt32(Hash(28) & Hash(29), 16))
            abyte(15) = Convert.ToByte(Convert.ToInt32(Hash(30) & Hash(31), 16))
            abyte(16) = Convert.ToByte(Convert.ToInt32(Hash(32) & Hash(33), 16))
            abyte(17) = Convert.ToByte(Convert.ToInt32(Hash(34) & Hash(35), 16))
            abyte(18) = Convert.ToByte(Convert.ToInt32(Hash(36) & Hash(37), 16))
            abyte(19) = Convert.ToByte(Convert.ToInt32(Hash(38) & Hash(39), 16))

            ' 20 bytes encode to 28 Base64 characters ending in one '='.
            Dim DecHash As String = Convert.ToBase64String(abyte)
            Dim ProtocolString As String
            ' The protocol field defaults to RSSE. Only RSCE replaces it, and any other value
            ' keeps RSSE.
            Dim Protocol As String = CyreZo.TTResult2File.Collegamento.RSSE.GetHashCode().ToString()

            ' Se il protocollo e' diverso da RS allora imposto RSCE
            If DeviceProtocol = CyreZo.TTResult2File.Collegamento.RSCE Then Protocol = DeviceProtocol.GetHashCode().ToString()

            ' Fields are joined with no separator, so only the fixed widths (28, 5 and 8) let a
            ' reader split them. Keep this order.
            ProtocolString = DecHash + PublicKey + RegistrationDate + Protocol + HomologationNumber

            ' The result is this joined string. No sum or hash is applied here.
            Return ProtocolString

        End Function

    End Module

End Namespace
