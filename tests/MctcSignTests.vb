Imports System.Reflection
Imports System.Security.Cryptography
Imports JalbeTra.CyreZo

''' <summary>LorvoTor's MCTC signature: with an external key pair, and with the dongle alone.</summary>
Public Class MctcSignTests
    ''' <summary>LorvoTor builds its key holder once per process; each case starts afresh.</summary>
    Friend Shared Function FreshSigner(external As Boolean, Optional keys As RSACryptoServiceProvider = Nothing) As LorvoTor
        ' MYRsa is shared and built once per process; clearing it through reflection makes the New
        ' LorvoTor() below build it again from these settings.
        GetType(LorvoTor).GetField("MYRsa", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, Nothing)
        LorvoTor.UseExternalKeyFile = external
        If keys IsNot Nothing Then
            ' A GUID-named temporary folder per call keeps cases from sharing key files.
            Dim dir As String = Path.Combine(Path.GetTempPath(), "sign-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            LorvoTor.PublicPrivateKeyFileName = Path.Combine(dir, "PublicPrivate.xml")
            LorvoTor.PublicKeyFileName = Path.Combine(dir, "Public.xml")
            File.WriteAllText(LorvoTor.PublicPrivateKeyFileName, keys.ToXmlString(True))
            File.WriteAllText(LorvoTor.PublicKeyFileName, keys.ToXmlString(False))
        End If
        Return New LorvoTor()
    End Function

    <Fact>
    Public Sub L15c_SignatureWithAnExternalKeyPair()
        Dim keys As New RSACryptoServiceProvider(1024)
        Dim text As String = "[DatiVeicolo]" & vbCrLf & "Targa=AB123CD" & vbCrLf
        Dim sum As String = FreshSigner(True, keys).CalulateSPXCheckSum(text, TTResult2File.Collegamento.RETE)
        Assert.Equal(LorvoTor.TypeError.NONE, LorvoTor.ErrorCode)
        ' A 1024-bit key signs in 128 bytes, which Base64 writes as 172 characters (43 groups of
        ' 4), so the suffix starts at index 172.
        Assert.Equal(LorvoTor.CODICE_REGISTRAZIONE_CHIAVE_PUBBLICA & LorvoTor.DATA_REGISTRAZIONE_CHIAVE_PUBBLICA & "1" & LorvoTor.CODICE_OMOLOGAZIONE, sum.Substring(172))
        Assert.True(sum.Length <= 236)
        ' One byte per character code of the ASCII text, then SHA-256; the public key must accept
        ' the first 172 characters of the sum as its signature over that hash.
        Dim hash As Byte() = SHA256.Create().ComputeHash(text.Select(Function(c) CByte(AscW(c))).ToArray())
        Assert.True(keys.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA256"), Convert.FromBase64String(sum.Substring(0, 172))))
    End Sub

    <Fact>
    Public Sub L15c_WithoutKeyFilesTheDongleIsNotFoundAndNothingIsSigned()
        Dim signer As LorvoTor = FreshSigner(False)
        ' Building the signer without key files already sets HASP_NOT_FOUND in the shared
        ' ErrorCode, and signing then returns an empty string.
        Assert.Equal(LorvoTor.TypeError.HASP_NOT_FOUND, LorvoTor.ErrorCode)
        Assert.Equal("", signer.CalulateSPXCheckSum("x", TTResult2File.Collegamento.RETE))
    End Sub
End Class
