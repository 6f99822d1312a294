' Signs and checks text files with 1024-bit RSA over a SHA-256 hash. The key XML comes either from
' two key files or from byte arrays decrypted by an Aladdin HASP dongle. The LorvoTor constructor
' first stores the encrypted key bytes through GetKeyForThisSw, then builds the MctcRSA_1024
' helper, whose constructor loads both keys and records any failure in ErrorCode.
' CalulateSPXCheckSum gets a Base64 signature from that helper and appends fixed registration
' fields and a link code to it. Failures show up as an empty string or False together with an
' ErrorCode value.
Imports JalbeTra.CyreZo.LorvoTor
Imports System.Runtime.InteropServices
Imports Aladdin.HASP
Imports System.IO
Imports JalbeTra.FuzzyCore
Imports System.Security.Cryptography
Imports System.Text

Namespace CyreZo
Partial Public Class LorvoTor

  ''' <summary>
  ''' Hands the dongle-encrypted key pair of the given software type to SetInternalVariablesKey.
  ''' That key store is not part of this code base, so there is nothing to hand on: the keys stay
  ''' empty and the dongle step reports HASP_NOT_FOUND. UseExternalKeyFile signs without it.
  ''' </summary>
  Private Shared Sub GetKeyForThisSw(ByVal SwType As SW_TYPE_FOR_KEY)
    SetInternalVariablesKey(New Byte() {}, New Byte() {})
  End Sub

  'permette di settare le chiavi direttamente in memoria
  Private Shared Sub SetInternalVariablesKey(ByVal KeyPubPriv() As Byte, ByVal keyPub() As Byte)
    ' The arrays are stored exactly as given; the MctcRSA_1024 constructor decrypts them later, so
    ' this must run before that constructor.
    ReDim PublicPrivateKey_ByteCrypted(KeyPubPriv.Length - 1)
    PublicPrivateKey_ByteCrypted = KeyPubPriv

    ReDim PublicKey_ByteCrypted(keyPub.Length - 1)
    PublicKey_ByteCrypted = keyPub

  End Sub

  Public Sub New()
    ' Keys are loaded only while MYRsa is Nothing, so later instances reuse the helper built
    ' first. ErrorCode is reset here and then set again by the key loading.
    If MYRsa Is Nothing Then
      ErrorCode = TypeError.NONE
      GetKeyForThisSw(KeyRsaType)
      MYRsa = New MctcRSA_1024
    End If
  End Sub
  Public Function CalulateSPXCheckSum(ByVal FileCompleteAsString As String, ByVal Collegamento As TTResult2File.Collegamento) As String
    'Gestione checksum nuova
    'Primi 172 caratteri Checksum
    Dim CodeChk As String = MYRsa.GetFileChecksum(FileCompleteAsString)
    ' A 1024-bit signature is 128 bytes, which Base64 turns into 43 groups of 4 = 172 characters.
    ' An empty result from a missing key fails this test, so nothing is appended to it.
    If CodeChk.Length <> LEN_BASE64 Then Return String.Empty

    ' The link value enters the checksum as the decimal text of its hash code.
    Dim con As String = Collegamento.GetHashCode.ToString
    Dim FinalChk As String = CodeChk & CODICE_REGISTRAZIONE_CHIAVE_PUBBLICA & DATA_REGISTRAZIONE_CHIAVE_PUBBLICA & con & CODICE_OMOLOGAZIONE
    ' The whole entry, signature plus fixed fields plus link code, must fit the checksum entry
    ' limit of the file format, or nothing is returned.
    If FinalChk.Length > TTMCTCFile.MAXLEN_CHECKSUM_ENTRY Then Return String.Empty
    Return FinalChk
  End Function

  ''' <summary>
  ''' Owns the two key XML strings for its lifetime and opens a fresh dongle session for each
  ''' encrypt or decrypt call.
  ''' </summary>
  Private Class MctcRSA_1024
    Private Const HASH_ALG_NAME As String = "SHA256"
    Private Const RSA_BIT_SIZE As Integer = 1024
    Private feature As HaspFeature
    Private PublicPrivateKey As String
    Private PublicKey As String

    Public Sub New()
      feature = HaspFeature.ProgNumDefault
      ' Key files are read whole as text, because FromXmlString later expects the RSA key XML
      ' itself. A missing private key file stops the loading before the public key is read.
      If UseExternalKeyFile Then
        If File.Exists(PublicPrivateKeyFileName) Then
          Dim srPubPriv As New StreamReader(PublicPrivateKeyFileName)
          PublicPrivateKey = srPubPriv.ReadToEnd
          srPubPriv.Close()
        Else
          PublicPrivateKey = String.Empty
          ErrorCode = TypeError.PUBL_PRIV_KEY_FILE_NOT_FOND
          Exit Sub
        End If
        If File.Exists(PublicKeyFileName) Then
          Dim srPub As New StreamReader(PublicKeyFileName)
          PublicKey = srPub.ReadToEnd
          srPub.Close()
        Else
          PublicKey = String.Empty
          ErrorCode = TypeError.PUBL_KEY_FILE_NOT_FOND
          Exit Sub
        End If
      Else
        ' Both keys are decrypted with the same dongle feature. An empty result for either one
        ' means login or decryption failed.
        PublicPrivateKey = GetAladdinDecryptedString(PublicPrivateKey_ByteCrypted)
        PublicKey = GetAladdinDecryptedString(PublicKey_ByteCrypted)
        If PublicPrivateKey = "" OrElse PublicKey = "" Then
          ErrorCode = TypeError.HASP_NOT_FOUND
          Exit Sub
        End If
      End If
    End Sub

    Private Function ComputeFileHash_SHA256(ByVal OriginalMessage As String) As Byte()
      Dim ByteArr(OriginalMessage.Length - 1) As Byte
      Dim MessageBytes() As Byte
      Dim Sha As SHA256Managed
      For i As Integer = 0 To OriginalMessage.Length - 1
        ' Each character becomes one byte, so any character above 255 makes Convert.ToByte throw
        ' an OverflowException instead of producing a hash.
        ByteArr(i) = Convert.ToByte(OriginalMessage(i))
      Next
      MessageBytes = ByteArr
      Sha = New SHA256Managed
      Return Sha.ComputeHash(MessageBytes)
    End Function

    ''' <summary>
    ''' Returns Nothing when either the login or the encryption fails. Every exit path logs out and
    ''' disposes the session.
    ''' </summary>
    Public Function GetAladdinEncryptedString(ByVal OriginalStr As String) As Byte()
      Dim Data() As Byte
      Dim Result() As Byte
      Dim Myhasp As New Hasp(feature)
      Dim Status As HaspStatus = Myhasp.Login(Encoding.Default.GetBytes(vendorCode))
      If HaspStatus.StatusOk <> Status Then
        HaspLogout(Myhasp)
        Return Nothing
      End If
      Data = Encoding.Default.GetBytes(OriginalStr)
      ' The dongle encrypts the array in place, so Result is simply the same buffer after the
      ' call.
      Status = Myhasp.Encrypt(Data)
      Result = Data
      If Status <> HaspStatus.StatusOk Then
        HaspLogout(Myhasp)
        Return Nothing
      End If
      HaspLogout(Myhasp)
      Return Result
    End Function

    ''' <summary>
    ''' The string is turned into bytes with the system ANSI code page before decryption, and the
    ''' result is decoded with that same code page.
    ''' </summary>
    Public Function GetAladdinDecryptedString(ByVal CryptedStr As String) As String
      Dim Data() As Byte
      Dim Result As String
      Dim Myhasp As New Hasp(feature)
      Dim Status As HaspStatus = Myhasp.Login(Encoding.Default.GetBytes(vendorCode))
      If HaspStatus.StatusOk <> Status Then
        HaspLogout(Myhasp)
        Return String.Empty
      End If
      Data = Encoding.Default.GetBytes(CryptedStr)
      Status = Myhasp.Decrypt(Data)
      Result = Encoding.Default.GetString(Data)
      If Status <> HaspStatus.StatusOk Then
        HaspLogout(Myhasp)
        Return String.Empty
      End If
      HaspLogout(Myhasp)
      Return Result
    End Function

    ''' <summary>
    ''' This is the overload the constructor uses for the stored key bytes. Any failure returns an
    ''' empty string, which the constructor treats as no dongle.
    ''' </summary>
    Public Function GetAladdinDecryptedString(ByVal CryptedByte() As Byte) As String
      Dim Data() As Byte
      Dim Result As String
      Dim Myhasp As New Hasp(feature)
      Dim Status As HaspStatus = Myhasp.Login(Encoding.Default.GetBytes(vendorCode))
      If HaspStatus.StatusOk <> Status Then
        HaspLogout(Myhasp)
        Return String.Empty
      End If
      Data = CryptedByte
      Status = Myhasp.Decrypt(Data)
      Result = Encoding.Default.GetString(Data)
      If Status <> HaspStatus.StatusOk Then
        HaspLogout(Myhasp)
        Return String.Empty
      End If
      HaspLogout(Myhasp)
      Return Result
    End Function

    ''' <summary>
    ''' This is also called after a failed login, so every session object is disposed whatever the
    ''' status.
    ''' </summary>
    Private Sub HaspLogout(ByVal Myhasp As Hasp)
      Myhasp.Logout()
      Myhasp.Dispose()
    End Sub

    Public Function GetFileChecksum(ByVal FileAsString As String) As String
      Dim HashValue() As Byte
      Dim RSA As RSACryptoServiceProvider
      Dim RSAFormatter As RSAPKCS1SignatureFormatter
      Dim SignedHashValue() As Byte
      ' The signature is computed only over the text before an existing Checksum= entry. Pos - 1
      ' requires the marker not to sit at index 0, otherwise Remove gets a negative start and
      ' throws.
      If FileAsString.IndexOf("Checksum=") <> -1 Then
        Dim Pos As Integer = FileAsString.IndexOf("Checksum=")
        FileAsString = FileAsString.Remove(Pos - 1, FileAsString.Length - Pos)
      End If
      RSA = New RSACryptoServiceProvider(RSA_BIT_SIZE)
      ' A missing private key sets the error and returns an empty string, which
      ' CalulateSPXCheckSum then rejects through its length check.
      If PublicPrivateKey.Length = 0 Then
        ErrorCode = TypeError.PUBL_PRIV_KEY_FILE_NOT_FOND
        Return String.Empty
      End If
      RSA.FromXmlString(PublicPrivateKey)
      RSAFormatter = New RSAPKCS1SignatureFormatter(RSA)
      RSAFormatter.SetHashAlgorithm(HASH_ALG_NAME)
      HashValue = ComputeFileHash_SHA256(FileAsString)
      ' Produces a PKCS#1 v1.5 signature of the SHA-256 hash, 128 bytes for this key size.
      SignedHashValue = RSAFormatter.CreateSignature(HashValue)
      Return Convert.ToBase64String(SignedHashValue)
    End Function

    ''' <summary>
    ''' Unlike GetFileChecksum, this method strips no Checksum= entry, so the caller must pass the
    ''' text exactly as it was signed.
    ''' </summary>
    Public Function VerifyFileChecksum(ByVal FileAsString As String, ByVal Checksum As String) As Boolean
      Dim ByteArr(FileAsString.Length - 1) As Byte
      Dim SignedHashValue() As Byte
      Dim MessageBytes() As Byte
      Dim HashValue() As Byte
      Dim RSADeformatter As RSAPKCS1SignatureDeformatter
      Dim RSA As RSACryptoServiceProvider
      For i As Integer = 0 To FileAsString.Length - 1
        ByteArr(i) = Convert.ToByte(FileAsString(i))
      Next
      MessageBytes = ByteArr
      ' A checksum that is not valid Base64 throws a FormatException here, before the key is
      ' checked.
      SignedHashValue = Convert.FromBase64String(Checksum)
      RSA = New RSACryptoServiceProvider(RSA_BIT_SIZE)
      If PublicKey.Length = 0 Then
        ErrorCode = TypeError.PUBL_KEY_FILE_NOT_FOND
        Return False
      End If
      RSA.FromXmlString(PublicKey)
      RSADeformatter = New RSAPKCS1SignatureDeformatter(RSA)
      RSADeformatter.SetHashAlgorithm(HASH_ALG_NAME)
      HashValue = ComputeFileHash_SHA256(FileAsString)
      ' Verification uses only the public key, so it works without the private key.
      If RSADeformatter.VerifySignature(HashValue, SignedHashValue) Then
        Return True
      End If
      Return False
    End Function
  End Class

  ''' <summary>
  ''' The values are fixed explicitly, so they can be stored or compared as numbers. GetKeyForThisSw
  ''' receives one of them but does not branch on it.
  ''' </summary>
  Public Enum SW_TYPE_FOR_KEY As Integer
    PCS = 0
    FON = 1
    FAR = 2
    GAS = 3
    OPA = 4
    PFR_RUL_AUTO = 5
    PFR_RUL_MOTO = 6
    PFR_RUL_34R = 7
    PFR_PLA_AUTO = 8
    PFR_PLA_MOTO = 9
    PFR_PLA_34R = 10
  End Enum

  ''' <summary>
  ''' NONE is set by the LorvoTor constructor. The other values are set when key loading, signing or
  ''' verification finds a missing key.
  ''' </summary>
  Public Enum TypeError
    NONE
    HASP_NOT_FOUND
    PUBL_PRIV_KEY_FILE_NOT_FOND
    PUBL_KEY_FILE_NOT_FOND
  End Enum

End Class


End Namespace
