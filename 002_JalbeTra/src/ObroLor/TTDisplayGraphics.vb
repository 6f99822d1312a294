' Two licence checks against a local HASP key follow the same steps. Each builds a feature from
' the given program number, logs in with BrireRen.Position.Code, and disposes the device before
' every return. The Boolean overload reports only whether login and logout both succeed. The
' String overload also has the key encrypt the bytes of ColorAsString. It then XORs those
' encrypted bytes with ArrayForMethod to rebuild a text, and returns BrireRen.SetColor's result
' for that text. Any failing HASP status returns an empty string instead.
Imports System.Text
Imports Aladdin.HASP

Namespace ObroLor
''' <summary>
''' Licence checks against a Sentinel HASP key, logged in with BrireRen.Position.Code.
''' NotRemote restricts them to locally attached keys.
''' </summary>
Public Class TTDisplayGraphics

    Enum colors
        lime
        cyan
        yellow
        lightgreen
        red
        gray
        violet
        black
        white
        blue
        darkblue
        green
        darkgreen
        darkcyan
    End Enum

    Function Test(ByVal Color As Integer, ByVal ColorAsString As String, ByVal ArrayForMethod As Byte()) As String
        Dim arrColorAsString As Byte() = Encoding.Default.GetBytes(ColorAsString)

        Dim _Feature As HaspFeature = HaspFeature.FromProgNum(Color)
        _Feature.SetOptions(FeatureOptions.NotRemote, FeatureOptions.Default)
        Dim _Device As Hasp = New Hasp(_Feature)
        Dim _Status As HaspStatus = _Device.Login(BrireRen.Position.Code)
        If _Status <> HaspStatus.StatusOk Then
            _Device.Dispose()
            Return String.Empty
        End If

        ' Encrypt works on arrColorAsString in place, so after a successful call the array holds
        ' the key-encrypted bytes that the loop below combines with ArrayForMethod.
        _Status = _Device.Encrypt(arrColorAsString)
        If _Status <> HaspStatus.StatusOk Then
            _Device.Dispose()
            Return String.Empty
        End If

        ' Logout comes before the XOR loop because the encrypted bytes are already in the local
        ' array and the session is no longer needed.
        _Status = _Device.Logout()
        If _Status <> HaspStatus.StatusOk Then
            _Device.Dispose()
            Return String.Empty
        End If

        _Device.Dispose()

        '---- START OF CODE THAT CALL DISPLAY GRAPHIC FOR INITIALIZE VARIABLE -----

        Dim i As Integer = -1
        Dim ArrayForDraw As Byte() = ArrayForMethod
        Dim ArrayForChar(0) As Char
        Dim StringDecrypt = String.Empty

        ' The loop runs over the length of ArrayForMethod, so arrColorAsString must be at least
        ' that long. Each character is one byte XOR one encrypted byte, e.g. 0x41 Xor 0x03 gives
        ' 0x42, the character "B".
        For i = 0 To ArrayForDraw.Length - 1
            ReDim Preserve ArrayForChar(i)
            ArrayForChar(i) = Convert.ToChar(ArrayForDraw(i) Xor arrColorAsString(i))
            StringDecrypt = StringDecrypt & System.Convert.ToString(ArrayForChar(i))
        Next

        Dim DisplayGraphicsGraph = New BrireRen
        Return DisplayGraphicsGraph.SetColor(StringDecrypt)

        '---- END OF CODE THAT CALL DISPLAY GRAPHIC FOR INITIALIZE VARIABLE -----        
    End Function

    ''' <summary>
    ''' Only checks that the feature can be logged into and out of on a local key; no data passes
    ''' through the key.
    ''' </summary>
    Function Test(ByVal Color As Integer) As Boolean
        Dim _Feature As HaspFeature = HaspFeature.FromProgNum(Color)
        _Feature.SetOptions(FeatureOptions.NotRemote, FeatureOptions.Default)
        Dim _Device As Hasp = New Hasp(_Feature)
        Dim _Status As HaspStatus = _Device.Login(BrireRen.Position.Code)
        If _Status <> HaspStatus.StatusOk Then
            _Device.Dispose()
            Return False
        End If

        _Status = _Device.Logout()
        If _Status <> HaspStatus.StatusOk Then
            _Device.Dispose()
            Return False
        End If

        _Device.Dispose()

        Return True
    End Function

End Class
End Namespace
