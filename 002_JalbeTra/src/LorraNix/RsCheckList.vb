Imports System.Text

Namespace LorraNix
#Region " RC4 encryption "
  ''' <summary>
  ''' RC4 encryption and decryption of strings and byte arrays.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class Rc4
    Private S(255) As Integer
    Private index1 As Integer
    Private index2 As Integer

    Public Function Encrypt(ByVal pwd As String, ByVal Message As String) As String
      Dim Result As New StringBuilder()
      Initialize(pwd)
      Dim i As Integer
      For i = 0 To Message.Length - 1
        Result.Append(Convert.ToChar(Convert.ToInt32(Message(i)) Xor Rc_Output()))
      Next
      Return Result.ToString()
    End Function

    Public Function Decrypt(ByVal pwd As String, ByVal CryptMessageHex As String) As String
      Dim CryptMessage As String
      Dim Result As New StringBuilder()
      Initialize(pwd)
      CryptMessage = String.Empty
      Dim i As Integer
      Dim j As Integer
      Dim Value As Integer
      For i = 0 To CryptMessageHex.Length - 1 Step 2
        CryptMessage &= Convert.ToChar(Convert.ToInt32(CryptMessageHex(i) & CryptMessageHex(i + 1), 16))
      Next
      For j = 0 To CryptMessage.Length - 1
        Value = Convert.ToInt32(CryptMessage(j)) Xor Rc_Output()
        If Value <> 0 Then
          Result.Append(Convert.ToChar(Value))
        ElseIf Value = 0 And Result.ToString().Length > 0 Then
          Result.Append(Convert.ToChar(Value))
        End If
      Next
      Return Result.ToString()
    End Function

    Public Function Decrypt(ByVal pwd As String, ByVal ByteArr() As Byte) As String
      Dim Result As New StringBuilder()
      Initialize(pwd)
      Dim i As Integer
      For i = 0 To ByteArr.Length - 1
        Result.Append(Convert.ToChar(Convert.ToInt32(ByteArr(i)) Xor Rc_Output()))
      Next
      Return Result.ToString()
    End Function

    Public Function DecryptAsByte(ByVal pwd As String, ByVal ByteArr() As Byte) As Byte()
      Dim Result(ByteArr.Length - 1) As Byte
      Initialize(pwd)
      Dim i As Integer
      For i = 0 To ByteArr.Length - 1
        Result(i) = Convert.ToByte(Convert.ToInt32(ByteArr(i)) Xor Rc_Output())
      Next
      Return Result
    End Function

    Private Sub Initialize(ByVal pwd As String)
      For index1 = 0 To 255
        S(index1) = index1
      Next
      index2 = 0
      For index1 = 0 To 255
        Dim Remainder As Integer
        Math.DivRem(index1, pwd.Length, Remainder)
        index2 = (index2 + Convert.ToInt32(pwd(Remainder)) + S(index1)) And 255
        Dim Temp As Integer = S(index1)
        S(index1) = S(index2)
        S(index2) = Temp
      Next
      index1 = 0
      index2 = 0
    End Sub

    Private Function Rc_Output() As Integer
      index1 = (index1 + 1) And 255
      index2 = (index2 + S(index1)) And 255
      Dim Temp As Integer = S(index1)
      S(index1) = S(index2)
      S(index2) = Temp
      Return S((S(index1) + S(index2)) And 255)
    End Function
  End Class
#End Region

#Region " Structure to describe a command "
  ''' <summary>
  ''' This structure contains informations about the commands of devices/instruments.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class Command
    Private CommandNameVar As String
    Private isProtectedCommandVar As Boolean
    Private VersionListVar As System.Collections.Specialized.StringCollection
    Private CheckValuesVar As List(Of RsValues)
    ''' <summary>
    ''' Gets or sets the name of the command.
    ''' </summary>
    ''' <value>Name of command.</value>
    ''' <returns>Nome of command.</returns>
    Public Property CommandName() As String
      Get
        Return CommandNameVar
      End Get
      Set(ByVal Value As String)
        CommandNameVar = Value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the if the command can be read on written.
    ''' <list type="bullet">
    ''' <item>Ie.: CAIL is a command that can't be changed, is forbidden to define a value.</item>
    ''' </list>
    ''' </summary>
    ''' <value>If is TRUE means that the command is protected.</value>
    ''' <returns>TRUE if the command is protected. FALSE if the command can be modified.</returns>
    Public Property isProtectedCommand() As Boolean
      Get
        Return isProtectedCommandVar
      End Get
      Set(ByVal Value As Boolean)
        isProtectedCommandVar = Value
      End Set
    End Property

    ''' <summary>
    ''' Set or return the list of possible version that can be used for the same command.
    ''' </summary>
    ''' <value>String that can be inserted. Separator must be "."</value>
    ''' <returns>String. if the lis is empty means that the command works with all version.</returns>
    Public Property VersionList() As System.Collections.Specialized.StringCollection
      Get
        Return VersionListVar
      End Get
      Set(ByVal Value As System.Collections.Specialized.StringCollection)
        VersionListVar = Value
      End Set
    End Property

    ''' <summary>
    ''' If the command has defined parameters, CheckValues contains the defined list.
    ''' </summary>
    ''' <value>List of RsValues that indicates the parameters of command.</value>
    ''' <returns>List of RsValues</returns>
    Public Property CheckValues() As List(Of RsValues)
      Get
        Return CheckValuesVar
      End Get
      Set(ByVal Value As List(Of RsValues))
        CheckValuesVar = Value
      End Set
    End Property


    Public Sub New()
      VersionListVar = New System.Collections.Specialized.StringCollection()
      CheckValues = New List(Of RsValues)
    End Sub
  End Class
#End Region

#Region " Collection of command "
  ''' <summary>
  ''' List of all device/instrument commands.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class RsCommands : Inherits List(Of Command)
    Public Sub New()
    End Sub
  End Class
#End Region

#Region " Structure to describe a value of a command "
  ''' <summary>
  ''' This structure describe a single value of command.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class RsValues
    Private NameValueVar As String
    Private isMandatoryValueVar As Boolean
    Private TypeValueVar As Char
    Private isProtectedValueVar As Boolean
    Private isManualValueVar As Boolean
    Private NumCharacterValueVar As Integer
    Private NumDecimalCharacterValueVar As Integer
    Private PredefinedListValuesVar As System.Collections.Specialized.StringCollection

    Private CheckTypeVar As enCheckType
    Private ListOfPossibleSectionsVar As List(Of SectionStruct)

    Public Enum enCheckType
      VALUE
      SECTION
    End Enum

    Public Sub New()
      PredefinedListValuesVar = New System.Collections.Specialized.StringCollection()
      ListOfPossibleSectionsVar = New List(Of SectionStruct)()
    End Sub
    
    Public Property CheckType() As enCheckType
      Get
        Return CheckTypeVar
      End Get
      Set(ByVal Value As enCheckType)
        CheckTypeVar = Value
      End Set
    End Property

    Public Property ListOfPossibleSections As List(Of SectionStruct)
      Set(value As List(Of SectionStruct))
        ListOfPossibleSectionsVar = value
      End Set
      Get
        Return ListOfPossibleSectionsVar
      End Get
    End Property

    Default Public ReadOnly Property SectionCheck(ByVal SectionName As String) As SectionStruct
      Get
        Dim Index As Int32
        For Index = 0 To ListOfPossibleSectionsVar.Count - 1
          If String.Equals(SectionName, ListOfPossibleSectionsVar(Index).Section) Then
            Return ListOfPossibleSectionsVar(Index)
          End If
        Next
        Return Nothing
      End Get
    End Property

    Public ReadOnly Property ContainsSection(ByVal SectionName As String) As Boolean
      Get
        Dim Index As Int32
        For Index = 0 To ListOfPossibleSectionsVar.Count - 1
          If String.Equals(SectionName, ListOfPossibleSectionsVar(Index).Section) Then
            Return True
          End If
        Next
        Return False
      End Get
    End Property

    Public Property NameValue() As String
      Get
        Return NameValueVar
      End Get
      Set(ByVal Value As String)
        NameValueVar = Value
      End Set
    End Property

    Public Property IsMandatoryValue() As Boolean
      Get
        Return isMandatoryValueVar
      End Get
      Set(ByVal Value As Boolean)
        isMandatoryValueVar = Value
      End Set
    End Property

    Public Property TypeValue() As Char
      Get
        Return TypeValueVar
      End Get
      Set(ByVal Value As Char)
        TypeValueVar = Value
      End Set
    End Property

    Public Property IsProtectedValue() As Boolean
      Get
        Return isProtectedValueVar
      End Get
      Set(ByVal Value As Boolean)
        isProtectedValueVar = Value
      End Set
    End Property

    Public Property IsManualValue() As Boolean
      Get
        Return isManualValueVar
      End Get
      Set(ByVal Value As Boolean)
        isManualValueVar = Value
      End Set
    End Property

    Public Property NumCharacterValue() As Integer
      Get
        Return NumCharacterValueVar
      End Get
      Set(ByVal Value As Integer)
        NumCharacterValueVar = Value
      End Set
    End Property

    Public Property NumDecimalCharacterValue() As Integer
      Get
        Return NumDecimalCharacterValueVar
      End Get
      Set(ByVal Value As Integer)
        NumDecimalCharacterValueVar = Value
      End Set
    End Property

    Public Property PredefinedListValues() As System.Collections.Specialized.StringCollection
      Get
        Return PredefinedListValuesVar
      End Get
      Set(ByVal Value As System.Collections.Specialized.StringCollection)
        PredefinedListValuesVar = Value
      End Set
    End Property
  End Class
#End Region

#Region " Collection for the instrument RS check "
  ''' <summary>
  ''' Contains the list of all devices/instruments of JalbeTra and the kit of commands availables.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class RsCheckList : Inherits Dictionary(Of Device, RsCommands)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Set and return the default command kit for the specified instrument.
    ''' </summary>
    ''' <param name="DeviceName">Definition of device</param>
    ''' <returns>List of commands available for the instrument.</returns>
    Default Public Overloads Property Item(ByVal DeviceName As String) As RsCommands
      Get
        For Each key As Device In Me.Keys
          If String.Equals(key.DeviceType, DeviceName) Then
            Return Me.Item(key)
          End If
        Next
        Return Nothing
      End Get
      Set(ByVal Value As RsCommands)
        For Each key As Device In New List(Of Device)(Me.Keys)
          If String.Equals(key.DeviceType, DeviceName) Then
            Me.Item(key) = Value
          End If
        Next
      End Set
    End Property

    Public Shadows Function ContainsKey(ByVal NameDevice As String) As Boolean
      For Each key As Device In Me.Keys
        If String.Equals(key.DeviceType, NameDevice) Then
          Return True
        End If
      Next
      Return False
    End Function
  End Class
#End Region

End Namespace
