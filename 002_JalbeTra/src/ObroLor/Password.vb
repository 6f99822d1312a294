Imports System.Text

#Region " Imports Aladdin.Hasp "
Imports Aladdin.HASP
#End Region

Namespace ObroLor
<System.CLSCompliant(True)> _
Public Class Password
  Inherits ValsaTra.FenleNix

#Region " Declaration of password fields "
  <System.CLSCompliant(True)> _
  Public Structure CreatedPwd
    ''' <summary>
    ''' Predefined Password of various levels.
    ''' If Nothing or Empty, the code calculates the password and write it in this field.
    ''' </summary>
    Friend Pwd As String
    ''' <summary>
    ''' Defines the type of passwords considered: 
    ''' standard protection password (GLOBAL_PWD), 
    ''' exclusive passwords (CUSTOM_PWD) or hardware key passwords (HARDWARE_KEY_PWD).
    ''' </summary>
    Public Type As enTypePwd
    ''' <summary>
    ''' Specified protected password level.
    ''' </summary>
    Public Level As Int32
    ''' <summary>
    ''' Used only if Type = [enTypePwd].CUSTOM_PWD and the password is not set by the user.
    ''' If DecryptString is empty or null the password is created from Level and InstrumentType only.
    ''' </summary>
    Public DecryptString As String
    ''' <summary>
    ''' Instrument for that the passwords are valid.
    ''' </summary>
    Public InstrumentType As enInstrumentType
    ''' <summary>
    ''' Flag used to enable the accept of more restrictive level password.
    ''' Es.: if the class must accept a pwd of level 0, if this field is true the class accepts also
    ''' the password of level 1.
    ''' </summary>
    Public isMoreRestrictedPwdAccepted As Boolean
    ''' <summary>
    ''' Value of more resctricted password.
    ''' </summary>
    Friend MoreRestrictedPwd As String
    ''' <summary>
    ''' Indicate if the preliminary test, if gone, have returned a positive result.
    ''' </summary>
    Public isCheckKeyOK As Boolean
    ''' <summary>
    ''' Value of asts password.
    ''' </summary>
    Public ASTSPwd As String
  End Structure

  Private CreatedPassword As String = String.Empty
  Private CreatedPassword_MoreRestrictive As String = String.Empty
  Private isPasswordOk As Boolean
  Private MatchPasswordLevelVar As Int32
  Private MatchPasswordTypeVar As enTypePwd
  Private myTranslatorVar As RenvoNia
  Private Const MSG As String = "MsgJalbeTra"
  Private ListOfPwdVar As List(Of CreatedPwd)
  Private TitleColor As Color
  ''' <summary>
  ''' If it is true verify the value of HaspDateValidaty.  
  ''' Default is false.
  ''' </summary>
  Private CheckHaspKeyValidationVar As Boolean = False
  ''' <summary>
  ''' Return an Enum of code errors.
  ''' </summary>
  Private ErrorCodePwVar As enPasswordError
  <System.CLSCompliant(True)> _
  Public Enum enPasswordError
    OK = 0
    HASP_NOT_FOUND = 1
    HASP_ABILITATION_DATE_EXPIRED = 2
    HASP_HAS_NO_ABILITATION = 3
    ASTS_PW_WRONG = 4
  End Enum

  <System.CLSCompliant(True)> _
  Public Enum enInstrumentType
    NONE = 0
    BRAKES = 1
    GASANALYSIS = 2
    HEADLIGHTADJUSTER = 3
    LANESMANAGER = 4
    MAINMENU = 5
    NOISELEVELMETER = 6
    SMOKEMETER = 7
    SPEEDMETER = 8
    WEATHERSTATION = 9
    OTHERS = 10
  End Enum

  <System.CLSCompliant(True)> _
  Public Enum enTypePwd
    NONE = 0
    GLOBAL_PWD = 1
    CUSTOM_PWD = 2
    HARDWARE_KEY_PWD = 3
  End Enum

  Private Const DEFAULT_INTERVAL As Int32 = 8000
#End Region

  Public Sub New(ByVal PathMessagesFile As String, ByVal LanguageUsed As String)


    'This call is required by the Windows Form Designer
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    Me.BackColor = JalbeTra.ValsaTra.SyriZa.BackgroundColor


    Dim PathFile As String = System.IO.Path.Combine(PathMessagesFile, MSG & "." & LanguageUsed)
    myTranslator = New RenvoNia(PathFile)

    ListOfPwdVar = New List(Of CreatedPwd)()
  End Sub

  Private Sub Password_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
    PasswordText.Text = String.Empty
    PasswordText.Enabled = True
    TimerForClose.Interval = DEFAULT_INTERVAL

    'translates the form
    If myTranslator IsNot Nothing Then myTranslator.TranslateForm(Me)
    isPasswordOk = False

    Dim counter As Integer
    Dim LevelPwProt As Int32 = -1
    For counter = 0 To ListOfPwd.Count - 1
      Dim Pw As CreatedPwd = ListOfPwd(counter)
      If Pw.Type = enTypePwd.GLOBAL_PWD OrElse Pw.Type = enTypePwd.HARDWARE_KEY_PWD Then
        LevelPwProt = Math.Max(LevelPwProt, ListOfPwd(counter).Level)
      End If
    Next
    'changes color according to the protection level of the password chosen
    Select Case LevelPwProt
      Case 0
        Me.TitleColor = Color.Yellow
        Me.Title.ForeColor = Color.Black
      Case 1
        Me.TitleColor = Color.Red
        Me.Title.ForeColor = Color.White
      Case Else
        Me.Title.ForeColor = Color.White
    End Select

    MatchPasswordLevelVar = -1
    MatchPasswordTypeVar = enTypePwd.NONE
    For counter = 0 To ListOfPwdVar.Count - 1
      Dim Pwd As CreatedPwd = ListOfPwdVar(counter)
      Select Case ListOfPwdVar(counter).Type
        Case enTypePwd.CUSTOM_PWD
          If Pwd.Pwd Is Nothing OrElse Pwd.Pwd.Length = 0 Then
            If ListOfPwdVar(counter).DecryptString Is Nothing OrElse ListOfPwdVar(counter).DecryptString.Length = 0 Then
              Pwd.Pwd = (New CybeTia(ListOfPwdVar(counter).Level, ListOfPwdVar(counter).InstrumentType)).Password
            Else
              Pwd.Pwd = (New CybeTia(ListOfPwdVar(counter).Level, ListOfPwdVar(counter).InstrumentType, ListOfPwdVar(counter).DecryptString)).Password
            End If
            Pwd.isMoreRestrictedPwdAccepted = False
            Pwd.MoreRestrictedPwd = String.Empty
          End If
        Case enTypePwd.GLOBAL_PWD
          Pwd.Pwd = (New CybeTia(ListOfPwdVar(counter).Level)).Password
          '  Pwd_More_Restrictive
          If Pwd.Level = 0 Then
            If Pwd.isMoreRestrictedPwdAccepted Then
              Pwd.MoreRestrictedPwd = (New CybeTia(ListOfPwdVar(counter).Level + 1)).Password
            End If
          Else
            Pwd.isMoreRestrictedPwdAccepted = False
            Pwd.MoreRestrictedPwd = String.Empty
          End If

        Case enTypePwd.HARDWARE_KEY_PWD
          Pwd.Pwd = (New CybeTia(ListOfPwdVar(counter).Level)).Password
          Pwd.isMoreRestrictedPwdAccepted = True
          Pwd.MoreRestrictedPwd = (New CybeTia(ListOfPwdVar(counter).Level + 1)).Password
          Pwd.ASTSPwd = (New CybeTia(2, True)).Password
          Me.TitleColor = Color.Green
      End Select
      ListOfPwdVar(counter) = Pwd
    Next

  End Sub

#Region " properties definitions "
  Private Property myTranslator() As RenvoNia
    Get
      Return myTranslatorVar
    End Get
    Set(ByVal Value As RenvoNia)
      myTranslatorVar = Value
    End Set
  End Property

  ''' <summary>
  ''' Set the level password.
  ''' </summary>
  ''' <value>Level of the password. Negative values are set to 0.</value>
  ''' <remarks>
  ''' This is a wrapper of <see cref="ListOfPwd"/>: the list is replaced by a single password of the given level.
  ''' </remarks>
  Public Property LevelPassword() As Int32
    Get
      If ListOfPwdVar IsNot Nothing AndAlso ListOfPwdVar.Count > 0 Then
        Return ListOfPwdVar(0).Level
      Else
        Return -1
      End If
    End Get
    Set(ByVal Value As Int32)
      If Value < 0 Then Value = 0
      If ListOfPwdVar Is Nothing Then
        ListOfPwdVar = New List(Of CreatedPwd)()
      Else
        ListOfPwdVar.Clear()
      End If
      Dim TempPwd As New CreatedPwd
      TempPwd.Level = Value
      If CheckHaspKeyValidationVar Then
        TempPwd.Type = enTypePwd.HARDWARE_KEY_PWD
        TempPwd.isCheckKeyOK = False
      ElseIf Value < 2 Then
        TempPwd.Type = enTypePwd.GLOBAL_PWD
      Else
        TempPwd.Type = enTypePwd.CUSTOM_PWD
      End If
      TempPwd.DecryptString = String.Empty
      TempPwd.InstrumentType = enInstrumentType.NONE
      If TempPwd.Level = 0 Then
        TempPwd.isMoreRestrictedPwdAccepted = True
      Else
        TempPwd.isMoreRestrictedPwdAccepted = False
      End If
      ListOfPwdVar.Add(TempPwd)

      VerifyHaspKey()
    End Set
  End Property

  ''' <summary>
  ''' Pointer to password list.
  ''' </summary>
  ''' <value>Return or set the list of passwords enabled in the class.</value>
  ''' <returns>List of password verified.</returns>
  Public Property ListOfPwd() As List(Of CreatedPwd)
    Get
      Return ListOfPwdVar
    End Get
    Set(ByVal Value As List(Of CreatedPwd))
      ListOfPwdVar = Value
    End Set
  End Property

  ''' <summary>
  ''' Return the value of level password digited.
  ''' </summary>
  ''' <returns>Return level Password</returns>
  Public ReadOnly Property MatchPasswordLevel() As Int32
    Get
      Return MatchPasswordLevelVar
    End Get
  End Property

  ''' <summary>
  ''' Return the type of password digited.
  ''' </summary>
  ''' <returns>Return type Password</returns>
  Public ReadOnly Property MatchPasswordType() As enTypePwd
    Get
      Return MatchPasswordTypeVar
    End Get
  End Property

  ''' <summary>
  ''' Verify if the current hardware key is valid to enable at the software modules.
  ''' </summary>
  ''' <value>True if the verification is true</value>
  Public Property CheckHaspKeyValidation() As Boolean
    Get
      Return CheckHaspKeyValidationVar
    End Get
    Set(ByVal Value As Boolean)
      CheckHaspKeyValidationVar = Value
      VerifyHaspKey()
    End Set
  End Property

  ''' <summary>
  ''' Return the errors occurred during the checking of hardware key.
  ''' </summary>
  Public Property ErrorCodePw() As ObroLor.Password.enPasswordError
    Get
      Return ErrorCodePwVar
    End Get
    Set(ByVal Value As ObroLor.Password.enPasswordError)
      ErrorCodePwVar = Value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Closes the window after an interval defined in TimeForClose
  ''' </summary>
  ''' <param name="sender">.</param>
  ''' <param name="e">.</param>
  Private Sub TimerForClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerForClose.Tick
    ' disable the timer
    TimerForClose.Enabled = False
    ' close the form and return the result according to the user's choice
    CreatedPassword = String.Empty
    CreatedPassword_MoreRestrictive = String.Empty
    If isPasswordOk = False Then
      Me.DialogResult = System.Windows.Forms.DialogResult.Abort
    Else
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End If

    Me.Close()
  End Sub

  ''' <summary>
  ''' Modifies the TimerForClose time interval according to the digits entered
  ''' </summary>
  ''' <param name="sender">.</param>
  ''' <param name="e">.</param>
  ''' <remarks>
  ''' Long time if no digits, short time for exact passwords,
  ''' medium time for wrong passwords
  ''' </remarks>
  Private Sub PasswordText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasswordText.TextChanged
    ' Disables timer
    TimerForClose.Enabled = False
    Dim isGoodPassword As Boolean
    Dim i As Int32

    ' Evaluates the length and contents of the digited text
    If PasswordText.Text.Length <> 0 Then
      For i = 0 To ListOfPwdVar.Count - 1
        If CheckHaspKeyValidation Then
          'If the HASP key check failed only the ASTS password is accepted.
          If Not ListOfPwdVar(i).isCheckKeyOK Then
            If String.Equals(Me.PasswordText.Text, ListOfPwdVar(i).ASTSPwd, StringComparison.OrdinalIgnoreCase) Then
              isGoodPassword = True
              MatchPasswordLevelVar = ListOfPwdVar(i).Level
              MatchPasswordTypeVar = ListOfPwdVar(i).Type
              Me.ErrorCodePwVar = enPasswordError.OK
              Exit For
            Else
              Me.ErrorCodePwVar = enPasswordError.ASTS_PW_WRONG
              Continue For
            End If
          End If
        End If

        If String.Equals(PasswordText.Text, ListOfPwdVar(i).Pwd, StringComparison.OrdinalIgnoreCase) Then
          isGoodPassword = True
          MatchPasswordLevelVar = ListOfPwdVar(i).Level
          MatchPasswordTypeVar = ListOfPwdVar(i).Type
          Exit For
        End If
        If ListOfPwdVar(i).isMoreRestrictedPwdAccepted And String.Equals(PasswordText.Text, ListOfPwdVar(i).MoreRestrictedPwd, StringComparison.OrdinalIgnoreCase) Then
          isGoodPassword = True
          MatchPasswordLevelVar = ListOfPwdVar(i).Level + 1
          MatchPasswordTypeVar = ListOfPwdVar(i).Type
          Exit For
        End If
      Next
    End If

    If isGoodPassword = True Then
      PasswordText.Enabled = False
      ' Shortens the TimerForClose Interval for good passwords
      TimerForClose.Interval = 800
      isPasswordOk = True
      'else If the textbox contains characters, then modify the TimerForClose Interval accordingly
    ElseIf PasswordText.Text.Length > 0 Then
      TimerForClose.Interval = 4000
      'else If the CreatedPassword textbox is empty, a long time is needed
    Else
      TimerForClose.Interval = DEFAULT_INTERVAL
    End If
    ' Restarts timer
    TimerForClose.Enabled = True
  End Sub

  Private Sub Password_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    ' disables password text and cleans the content
    If e.KeyCode = Keys.Escape Then
      PasswordText.Text = String.Empty
      PasswordText.Enabled = False
      ' shortens the TimerForClose time interval
      TimerForClose.Interval = 800
    End If
  End Sub

  Private Sub Password_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    Select Case Me.TitleColor
      Case Color.Red
        ValsaTra.SyriZa.TTGradientFill(ValsaTra.SyriZa.GradientError, New RectangleF(0, 0, Me.Width, 70), e.Graphics, 0, 90)
      Case Color.Yellow
        ValsaTra.SyriZa.TTGradientFill(ValsaTra.SyriZa.GradientWarning, New RectangleF(0, 0, Me.Width, 70), e.Graphics, 0, 90)
      Case Color.Green
        ValsaTra.SyriZa.TTGradientFill(ValsaTra.SyriZa.GradientHelp, New RectangleF(0, 0, Me.Width, 70), e.Graphics, 0, 90)
      Case Else
        ValsaTra.SyriZa.TTGradientFill(ValsaTra.SyriZa.GradientTitle, New RectangleF(0, 0, Me.Width, 70), e.Graphics, 0, 90)
    End Select
  End Sub

  ''' <summary>
  ''' Execute the verify of the date validity writed on HASP Key using the Encoding of Aladdin.Hasp library.
  ''' </summary>
  Private Sub VerifyHaspKey()
    Dim isHaspOK As Boolean
    If CheckHaspKeyValidationVar Then
      Dim HaspDateValidity As String
      Dim Feature As HaspFeature
      Dim hasp As Hasp
      Dim MaxSizeKey As Integer
      Dim index As Integer
      Dim Status As HaspStatus
      Dim buf() As Byte

      Feature = HaspFeature.ProgNumDefault
      hasp = New Hasp(Feature)
      Feature.SetOptions(FeatureOptions.NotRemote, FeatureOptions.Default)
      Status = hasp.Login(Encoding.Default.GetBytes(CyreZo.LorvoTor.vendorCode))

      index = 0
      MaxSizeKey = 10
      ReDim buf(MaxSizeKey - 1)
      Status = hasp.GetFile(HaspFiles.Main).Read(buf, index, buf.GetLength(0))
      If Status = HaspStatus.StatusOk Then
        HaspDateValidity = Encoding.Default.GetString(buf)
        Try
          Dim DateHasp As DateTime = Convert.ToDateTime(HaspDateValidity)
          If DateHasp >= Now.Date Then
            isHaspOK = True
          Else
            Me.ErrorCodePwVar = enPasswordError.HASP_ABILITATION_DATE_EXPIRED
          End If
        Catch ex As Exception
          Me.ErrorCodePwVar = enPasswordError.HASP_HAS_NO_ABILITATION
        Finally
        End Try
      Else
        Me.ErrorCodePwVar = enPasswordError.HASP_NOT_FOUND
      End If
      hasp.Logout()
    End If

    If ListOfPwdVar IsNot Nothing Then
      Dim Pwd As CreatedPwd
      Dim indx As Integer
      For indx = 0 To ListOfPwdVar.Count - 1
        Pwd = ListOfPwdVar(indx)
        Pwd.isCheckKeyOK = isHaspOK
        ListOfPwdVar(indx) = Pwd
      Next
    End If

  End Sub


End Class
End Namespace
