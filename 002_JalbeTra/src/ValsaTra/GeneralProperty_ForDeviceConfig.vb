' Holds three shared settings: a demo flag, a procedure name and a language. Each setter raises
' the shared PropertyChanged event after storing its value. Subscribers receive the PropertyType
' member as an Integer and must read the property again to get the new value. Because the fields
' and the event are Shared, every listener in the process sees the same state.
Namespace ValsaTra
Public Class GeneralProperty_ForDeviceConfig
    Public Enum PropertyType
        GENERAL_DEMOCHECKED
        GENERAL_PROCEDURE
        GENERAL_LANGUAGE
    End Enum
    Public Delegate Sub PropertyChangedEventHandler(ByVal info As Integer)
    Public Shared Event PropertyChanged As PropertyChangedEventHandler

    Private Shared General_DemoChecked_Var As Boolean = False
    Public Shared Property General_DemoChecked() As Boolean
        Get
            Return General_DemoChecked_Var
        End Get
        Set(ByVal value As Boolean)
            General_DemoChecked_Var = value
            NotifyPropertyChanged(PropertyType.GENERAL_DEMOCHECKED)
        End Set
    End Property

    Private Shared General_Procedure_Var As String = String.Empty
    Public Shared Property General_Procedure() As String
        Get
            Return General_Procedure_Var
        End Get
        Set(ByVal value As String)
            General_Procedure_Var = value
            NotifyPropertyChanged(PropertyType.GENERAL_PROCEDURE)
        End Set
    End Property

    Private Shared General_Language_Var As String = String.Empty
    Public Shared Property General_Language() As String
        Get
            Return General_Language_Var
        End Get
        Set(ByVal value As String)
            General_Language_Var = value
            NotifyPropertyChanged(PropertyType.GENERAL_LANGUAGE)
        End Set
    End Property

    ''' <summary>
    ''' Public, so other code can raise the event with any integer, not only a PropertyType value.
    ''' RaiseEvent does nothing when no handler is attached.
    ''' </summary>
    Public Shared Sub NotifyPropertyChanged(ByVal info As Integer)
        RaiseEvent PropertyChanged(info)
    End Sub
End Class
End Namespace
