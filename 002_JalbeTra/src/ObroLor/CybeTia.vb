Namespace ObroLor

    ''' <summary>
    ''' The password of an access level for the password dialog. The level passwords themselves are
    ''' the product's own access secret, which this code base does not hold: without a decrypt
    ''' string the password is empty, which the dialog never accepts. With one, the password is the
    ''' one TTSmokePwd builds from it for the level.
    ''' </summary>
    Friend Class CybeTia
        Private ReadOnly PasswordVar As String = String.Empty

        Public Sub New(ByVal Level As Integer)
        End Sub

        Public Sub New(ByVal Level As Integer, ByVal InstrumentType As Password.enInstrumentType)
        End Sub

        Public Sub New(ByVal Level As Integer, ByVal InstrumentType As Password.enInstrumentType, ByVal DecryptString As String)
            PasswordVar = If(New TTSmokePwd(DecryptString, Level).BuiltPwd, String.Empty)
        End Sub

        ''' <summary>The ASTS password of the level.</summary>
        Public Sub New(ByVal Level As Integer, ByVal Asts As Boolean)
        End Sub

        Public ReadOnly Property Password() As String
            Get
                Return PasswordVar
            End Get
        End Property
    End Class

End Namespace
