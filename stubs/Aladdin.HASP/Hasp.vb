' Stand-in for the HASP dongle API (Aladdin.HASP), with only the members JalbeTra calls. The
' dongle is a licence device that cannot be had here: this stand-in always answers that no key
' is present, so every login, encryption, decryption and file read fails with HaspNotFound.
Namespace Aladdin.HASP

    Public Enum HaspStatus
        StatusOk = 0
        HaspNotFound = 7
    End Enum

    Public Enum FeatureOptions
        [Default] = 0
        NotRemote = 1
    End Enum

    Public Enum HaspFiles
        Main = 0
    End Enum

    Public Structure HaspFeature
        Public ReadOnly Feature As Integer
        Public Options As FeatureOptions

        Private Sub New(ByVal feature As Integer)
            Me.Feature = feature
        End Sub

        Public Shared ReadOnly Property ProgNumDefault As HaspFeature
            Get
                Return New HaspFeature(0)
            End Get
        End Property

        Public Shared Function FromProgNum(ByVal progNum As Integer) As HaspFeature
            Return New HaspFeature(progNum)
        End Function

        Public Sub SetOptions(ByVal add As FeatureOptions, ByVal remove As FeatureOptions)
            Options = (Options Or add) And Not remove
        End Sub
    End Structure

    Public Class HaspFile
        Public Function Read(ByVal buffer As Byte(), ByVal offset As Integer, ByVal length As Integer) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function
    End Class

    Public Class Hasp
        Implements IDisposable

        Public Sub New(ByVal feature As HaspFeature)
        End Sub

        Public Function Login(ByVal vendorCode As Byte()) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Logout() As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Encrypt(ByVal data As Byte()) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Decrypt(ByVal data As Byte()) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function GetFile(ByVal file As HaspFiles) As HaspFile
            Return New HaspFile
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
