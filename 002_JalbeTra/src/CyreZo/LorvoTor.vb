' Holds LorvoTor's key file names, error code, registration values and RSA helper as Shared
' fields, so every instance and caller reads and changes the same values.
Imports System.Security.Cryptography
Imports System.Xml.XPath
Imports System.Xml
Imports System.Resources


Namespace CyreZo
    Partial Public Class LorvoTor

#Region "Variabili | Costanti"

        Public Shared PublicPrivateKeyFileName As String = "PublicPrivate.xml"
        Public Shared PublicKeyFileName As String = "Public.xml"
        ''' <summary>
        ''' This is public and Shared, so a change made by any caller affects every later read in
        ''' the process.
        ''' </summary>
        Public Shared UseExternalKeyFile As Boolean = False

        Public Shared ErrorCode As TypeError

        ''' <summary>
        ''' The defaults below fit these lengths: the code "12345" has 5 characters and the date
        ''' "01012010" has 8.
        ''' </summary>
        Private Const LEN_NUMERO_CODICE_CHIAVE_PUBBLICA As Integer = 5
        Private Const LEN_DATA_REG_CHIAVE_PUBBLICA As Integer = 8

        Public Shared PublicPrivateKey_ByteCrypted() As Byte
        Public Shared PublicKey_ByteCrypted() As Byte

        Public Shared DATA_REGISTRAZIONE_CHIAVE_PUBBLICA As String = "01012010"
        Public Shared CODICE_REGISTRAZIONE_CHIAVE_PUBBLICA As String = "12345"
        Public Shared CODICE_OMOLOGAZIONE As String = "Codice omologazione xxx"

        Public Shared vendorCode As String = "YOUR_VENDOR_CODE"
        Public Shared KeyRsaType As SW_TYPE_FOR_KEY = SW_TYPE_FOR_KEY.PCS
        Private Shared MYRsa As MctcRSA_1024
        Private Const LEN_BASE64 As Integer = 172

#End Region

    End Class
End Namespace
