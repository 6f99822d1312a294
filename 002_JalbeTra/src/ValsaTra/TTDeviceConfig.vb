' Lets a user view and change one application's device settings, which are kept in INI files in a
' CFG folder and built, when missing, from .mdl templates in the TXT folder. The settings are the
' test procedure in the application's own INI file, and the language, demo or work mode, up to two
' serial ports and up to three columns of radio-button choices in a per-procedure INI file. The
' host sets paths, names, column texts and section and entry names, calls GetSerialPorts and then
' LoadDeviceConfig, which reads the files, fills the controls and records each starting selection
' as a baseline. Later changes are painted red against those baselines and reported through
' events, and the save button works out a password level before raising BtnSaveCfg_Click.
' SaveDeviceConfigurations writes the choices back and reports through ConfigurationSavingStatus,
' while any read failure replaces the control's contents with an error text.
Option Strict On
Imports JalbeTra.CyreZo
Imports System.Drawing
Imports JalbeTra.ValsaTra.GeneralProperty_ForDeviceConfig
Imports System.IO.Ports

Namespace ValsaTra
Public Class TTDeviceConfig
    ''' <summary>
    ''' Values stored in PasswordLevel_Var by CalculatePasswordLevel; NO_PWD (-1) means no change
    ''' needing a password was found, and which of the two levels is set depends on which setting
    ''' differs from its loaded value.
    ''' </summary>
    Enum LEVEL_PASSWORD
        NO_PWD = -1
        PWD_FIRST_LEVEL = 0
        PWD_SECOND_LEVEL = 1
    End Enum
    ''' <summary>
    ''' Chooses which radio-button array CheckRdBtn_ByText and GetSelectedRdBtn work on: arrDevice,
    ''' arrType1 or arrType2, in that order.
    ''' </summary>
    Public Enum RadioBtnType
        RdBtnDevice = 0
        RdBtnType1Column2 = 1
        RdBtnType2Column3 = 2
    End Enum
    ''' <summary>
    ''' Codes passed to SetTextByError; ERR1 to ERR3 each append their own message, while NONE and
    ''' ERR4 add nothing beyond the free text the caller passes.
    ''' </summary>
    Public Enum ErrorCodeTTDevice
        NONE = 0
        ERR1 = 1
        ERR2 = 2
        ERR3 = 3
        ERR4 = 4
    End Enum
    ''' <summary>
    ''' Fore color for any setting whose current selection differs from its baseline index; matching
    ''' selections are painted black.
    ''' </summary>
    Private WarningColor As Drawing.Color = Drawing.Color.Red
    ''' <summary>
    ''' Baselines recorded while loading: the index each combo or radio column had when the
    ''' configuration was read. -1 means no baseline, so any selection differs from it; for example,
    ''' with Init_Device_ind still -1, checking RdBtn1 (index 0) paints the device column red and,
    ''' for a GAS application, raises the password level.
    ''' </summary>
    Private Init_Procedure_ind As Integer = -1
    Private Init_Language_ind As Integer = -1
    Private Init_Device_ind As Integer = -1
    Private Init_Type1Column2_ind As Integer = -1
    Private Init_Type2Column3_ind As Integer = -1
    Private Init_SerialPort1_ind As Integer = -1
    Private Init_SerialPort2_ind As Integer = -1
    ''' <summary>
    ''' Demo mode as read from the WorkMode section; RdBtnDemo_CheckedChanged and
    ''' CalculatePasswordLevel compare the demo button against it.
    ''' </summary>
    Private Init_IsDemo As Boolean

    ''' <summary>
    ''' Its PropertyChanged event, handled by GenProperty_PropertyChanged, pushes demo, procedure
    ''' and language values into the controls.
    ''' </summary>
    Private WithEvents GenProperty As New GeneralProperty_ForDeviceConfig


    'DEVICE
    'type column2
    'type column3
    Private NumOfDevicesVar As Integer = 0
    ''' <summary>
    ''' Counts of shown radio buttons in the second and third columns, set through
    ''' NumOfRadioButtonColumn2 and NumOfRadioButtonColumn3 and capped at 5; while a count is 0 that
    ''' column is neither read from nor written to the INI file.
    ''' </summary>
    Private NumOfRadioButtonColumn2_Var As Integer = 0
    Private NumOfRadioButtonColumn3_Var As Integer = 0

    ''' <summary>
    ''' One-shot flag: when set, the next LoadDeviceConfig only raises ProcedureRead with the
    ''' procedure read from the INI file and clears the flag, skipping the combo, port and demo
    ''' loading.
    ''' </summary>
    Private CheckProcedure_Var As Boolean
    Private ActiveSecondSerialPort_Var As Boolean
    Private SecondSerialPortEnable_Var As Boolean
    ''' <summary>
    ''' When the first port is disabled, its INI entry is not read (ApplicationCom1Selected becomes
    ''' COM1) and is not written on save.
    ''' </summary>
    Private FirstSerialPortEnable_Var As Boolean = True
    Private FullPathName_TestCfgFile_Var As String = ""
    Private FullPath_TxtDirectory_Var As String = ""
    Private ApplicationName_WithoutExt_Var As String = ""
    ''' <summary>
    ''' Text of the port currently selected in each serial combo; the SelectedIndexChanged handlers
    ''' raise their event only when the new item's text differs from this value.
    ''' </summary>
    Private ComSelectedPort1_Var As String
    Private ComSelectedPort2_Var As String
    Private DosCfgFile_Var As String = ""
    ''' <summary>
    ''' Procedure acronym held for the session: read from OfficialTest/TestProcedure, replaced when
    ''' CmbProcedure changes, and appended to the application name to build the per-procedure INI
    ''' and message file names.
    ''' </summary>
    Private Acron_ApplicationProcedureSelected As String = "ITA"
    ''' <summary>
    ''' Language acronym read from Language/ProgramLanguage of the per-procedure INI file and
    ''' written back to both ProgramLanguage and PrintLanguage on save.
    ''' </summary>
    Private Acron_ApplicationLanguageSelected As String = "ITA"
    Private ApplicationLanguageSelected As String = "ITALIANO"
    ''' <summary>
    ''' Port names built as COM plus the number stored in the INI file; Load_and_Select_SerialPort
    ''' selects the combo item matching them.
    ''' </summary>
    Private ApplicationCom1Selected As String = "COM1"
    Private ApplicationCom2Selected As String = "COM2"
    Private ApplicationDemoSelected As Boolean = False
    Private DeviceToSelectIndex_Var As Integer = 0
    Private BtnSaveImage_Var As Image
    ''' <summary>
    ''' Shared by all instances: once SetTextByError takes its speed path, SaveDeviceConfigurations
    ''' writes nothing for SPEED applications while ConfigureBenchGasUsingVel is set.
    ''' </summary>
    Private Shared SpeedIsNotInstalled As Boolean


    ''' <summary>
    ''' Result of the last CalculatePasswordLevel call, exposed through PasswordLevel.
    ''' </summary>
    Private PasswordLevel_Var As Integer = LEVEL_PASSWORD.NO_PWD
    Private BtnSaveCfgText_Var As String
    Private BtnSaveCfgImage_Var As Image


    ''' <summary>
    ''' Section and entry names for the two serial ports; they start at Communication/Com and
    ''' GetSectionEntryForSerialPorts changes them by application name, using an empty string to
    ''' mean there is no second port.
    ''' </summary>
    Private SECTION_FOR_COM1 As String = SECTION_FOR_COMFAR
    Private SECTION_FOR_COM2 As String = SECTION_FOR_COMFAR
    Private COM1 As String = "Com"
    Private COM2 As String = "Com"
    ''' <summary>
    ''' Section and entry names used in the INI files; the COM constants feed
    ''' GetSectionEntryForSerialPorts, and ENTRY_BENCH_MANUAL_TT is the companion entry read and
    ''' written beside BPVAutomatic.
    ''' </summary>
    Private Const OFFICIALTESTSECTION As String = "OfficialTest"
    Private Const TESTPROCEDUREENTRY As String = "TestProcedure"
    Private Const LANGUAGESECTION As String = "Language"
    Private Const PROGRAMLANGUAGEENTRY As String = "ProgramLanguage"
    Private Const PRINTLANGUAGEENTRY As String = "PrintLanguage"
    Private Const WORKMODESECTION As String = "WorkMode"
    Private Const DEMOENTRY As String = "Demo"
    Private Const COMFONO As String = "SerialPortFono"
    Private Const COMRPM As String = "SerialPortRpm"
    Private Const SECTION_FOR_COMFAR As String = "Communication"
    Private Const SECTION_FOR_COMGAS As String = "GasAnalyzer"
    Private Const SECTION_FOR_COMSPEED As String = "SpeedTester"
    Private Const SECTION_FOR_COMBRAKES As String = "CfgGeneral"
    Private Const ENTRY_BENCH_MANUAL_TT As String = "BPVManualIsTT"
    Private Const COMGAS As String = "ANASerialPort"
    Private Const COMSPEED As String = "STSerialPort"
    Private Const COMBRAKES As String = "ComPort"

    ''' <summary>
    ''' When True, both INI getters delete the existing file first, so it is rebuilt from its .mdl
    ''' template.
    ''' </summary>
    Private RecreateCfgFile_Var As Boolean
    ''' <summary>
    ''' Test procedures read from the special configuration file, or a single ITA/ITALY entry when
    ''' that file is missing or empty; each entry pairs a procedure acronym with the name shown in
    ''' CmbProcedure.
    ''' </summary>
    Private TestProcedure_Entries() As TTSpecialConfigurationFile.strDataTest
    ''' <summary>
    ''' PanelDemoWork position captured in the constructor and restored when the second serial port
    ''' is shown again.
    ''' </summary>
    Private LocationOfPanelDemoWork As Point
    Private BtnSaveDeviceCfg_BackColor As Color
    ''' <summary>
    ''' Section and entry that hold the device choice in the per-procedure INI file, followed by the
    ''' value SaveDeviceConfigurations writes there; nothing in this class assigns the EntryValue
    ''' fields, so they hold whatever the host set.
    ''' </summary>
    Private SectionName_DeviceConfigured_Var As String
    Private EntryName_DeviceConfigured_Var As String
    Private EntryValue_DeviceSelected_Var As String
    Private SectionName_TypeColumn2Configured_Var As String
    Private EntryName_TypeColumn2Configured_Var As String
    Private EntryValue_TypeColumn2Selected_Var As String
    Private SectionName_TypeColumn3Configured_Var As String
    Private EntryName_TypeColumn3Configured_Var As String
    Private EntryValue_TypeColumn3Selected_Var As String
    Private IsManualTT_Var As Boolean
    ''' <summary>
    ''' The five designer radio buttons of each column, built in the constructor and indexed 0 to 4.
    ''' </summary>
    Private arrDevice() As RadioButton
    Private arrType1() As RadioButton
    Private arrType2() As RadioButton
    Public DirectoryForApplication As String = ""


    ''' <summary>
    ''' The CheckedChange events carry the 0-based index of the checked button within its column and
    ''' that button's text.
    ''' </summary>
    Public Event CheckedChange_DeviceColumn1(ByVal indexOfDeviceSelected As Integer, ByVal DeviceNameDisplayed As String)
    Public Event CheckedChange_Type1Column2(ByVal indexOfDeviceSelected As Integer, ByVal DeviceNameDisplayed As String)
    Public Event CheckedChange_Type2Column3(ByVal indexOfDeviceSelected As Integer, ByVal DeviceNameDisplayed As String)
    ''' <summary>
    ''' Raised at the end of a successful VerifyOrCreate_ApplicationCfgFiles with the raw INI value,
    ''' which is empty when the entry could not be read.
    ''' </summary>
    Public Event DeviceReadInCfgFile(ByVal EntryValue_NameDevice As String)
    Public Event TypeColumn2ReadInCfgFile(ByVal EntryValue_TypeColumn2 As String)
    Public Event TypeColumn3ReadInCfgFile(ByVal EntryValue_TypeColumn3 As String)
    Public Event SerialPort1_SelectedIndexChanged(ByVal SelectedItem As String, ByVal SelectedIndex As Integer)
    Public Event SerialPort2_SelectedIndexChanged(ByVal SelectedItem As String, ByVal SelectedIndex As Integer)
    Public Event ProcedureRead(ByVal Acron_Procedure_ReadInTheIniFile As String)
    Public Event BtnSaveCfg_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised by SaveDeviceConfigurations: ConfigurationOK is True only when the file was written
    ''' without errors, and CanRecreateCfgFile is True only when an entry read before writing
    ''' reported an error.
    ''' </summary>
    Public Event ConfigurationSavingStatus(ByVal sender As TTDeviceConfig, ByVal ConfigurationOK As Boolean, ByVal CanRecreateCfgFile As Boolean)
    ''' <summary>
    ''' Raised instead of saving when the selected device value equals RSESpecialDevice.
    ''' </summary>
    Public Event ConfigureStargasRSE()

    ''' <summary>
    ''' Name of the per-procedure INI file last opened by GetApplicationXXXiniFile, set before
    ''' reading, so it holds the name even when the read fails.
    ''' </summary>
    Public ApplicationXXX_FileName As String
    ''' <summary>
    ''' Special test configuration file read by ReadSpecialFile; it supplies the procedure list and
    ''' the language name and acronym lookups, and DisposeControl closes it.
    ''' </summary>
    Private SPecialFile As TTSpecialConfigurationFile

    Private LblSerialPort1_Var As String = "Seriale"
    Private LblSerialPort2_Var As String = "Seriale RPM"
    Private RSESpecialDevice_Var As String

    ''' <summary>
    ''' Values passed as CanRecreateCfgFile in ConfigurationSavingStatus.
    ''' </summary>
    Private RECREATE_CFGFILE As Boolean = True
    Private DONT_RECREATE_CFGFILE As Boolean = False
    'DEVICE
    Private Text_ForRdBtnDevices_Var As Specialized.StringCollection
    Private Text_ForRdBtnColumn2_Var As Specialized.StringCollection
    Private Text_ForRdBtnColumn3_Var As Specialized.StringCollection
    Private DemoWorkVisible_Var As Boolean

    Private Shared GeneralLanguage_Var As String = "ITALIANO"
    Private Shared GeneralDemo_Var As Boolean = False

    ''' <summary>
    ''' Shared message texts used by SetTextByError, replaceable through ErrorText_InstallLastVP and
    ''' ErrorText_SpeedInstalled.
    ''' </summary>
    Private Shared ErrorText_InstallLastVP_Var As String = "Install the last VP release or MSI."
    Private Shared ErrorText_SpeedNotInstalled_Var As String = "SpeedMeter is not installed. These configurations are used for the gas analyzer bench."

    ''' <summary>
    ''' Shared flag that, together with SPEED in the control's Name, makes SetTextByError show the
    ''' not-installed message instead of the error text.
    ''' </summary>
    Private Shared ConfigureBenchGasUsingVel_Var As Boolean = True
    ''' <summary>
    ''' Port numbers split by digit count, sized to the port count when the type is initialised and
    ''' refilled by GetSerialPorts; slots left unfilled stay 0, sort to the front, and
    ''' Load_and_Select_SerialPort skips them.
    ''' </summary>
    Private Shared ports(My.Computer.Ports.SerialPortNames.Count - 1) As Integer
    Private Shared portsTwoDigits(My.Computer.Ports.SerialPortNames.Count - 1) As Integer

    ''' <summary>
    ''' Label texts shared by every instance and applied in LoadDeviceConfig and the combo handlers,
    ''' so they must be set before loading.
    ''' </summary>
    Private Shared LblProcedureText_Var As String = "Procedura"
    Private Shared LblLanguageText_Var As String = "Lingua"

    ''' <summary>
    ''' Setting SelectedIndex here fires the combo handlers, which return early when the acronym
    ''' does not change; a procedure or language name missing from its combo leaves the selection as
    ''' it was.
    ''' </summary>
    Public Sub GenProperty_PropertyChanged(ByVal PropertyChanged As Integer) Handles GenProperty.PropertyChanged
        If PropertyChanged = PropertyType.GENERAL_DEMOCHECKED Then
            RdBtnDemo.Checked = General_DemoChecked
            RdBtnWork.Checked = Not RdBtnDemo.Checked
        ElseIf PropertyChanged = PropertyType.GENERAL_PROCEDURE Then
            If CmbProcedure.Items.IndexOf(General_Procedure) <> -1 Then
                CmbProcedure.SelectedIndex = CmbProcedure.Items.IndexOf(General_Procedure)
            End If

        ElseIf PropertyChanged = PropertyType.GENERAL_LANGUAGE Then
            If CmbLanguage.Items.IndexOf(General_Language) <> -1 Then
                CmbLanguage.SelectedIndex = CmbLanguage.Items.IndexOf(General_Language)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear search returning the NameTest of the first entry with the given acronym, or an empty
    ''' string for empty input or no match; TestProcedure_Entries must already be filled by
    ''' LoadDeviceConfig.
    ''' </summary>
    Private Function GetNameProcedureByAcronym(ByVal MyAcronim As String) As String
        If MyAcronim = String.Empty Then Return String.Empty
        For i As Integer = 0 To TestProcedure_Entries.Length - 1
            If TestProcedure_Entries(i).AcronymTest = MyAcronim Then
                Return TestProcedure_Entries(i).NameTest
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reverse of GetNameProcedureByAcronym: the acronym of the first entry whose NameTest matches,
    ''' or an empty string.
    ''' </summary>
    Private Function GetAcronymProcedureByName(ByVal FullName As String) As String
        If FullName = String.Empty Then Return String.Empty
        For i As Integer = 0 To TestProcedure_Entries.Length - 1
            If TestProcedure_Entries(i).NameTest = FullName Then
                Return TestProcedure_Entries(i).AcronymTest
            End If
        Next
        Return String.Empty
    End Function

    Public Shared Property ConfigureBenchGasUsingVel() As Boolean
        Get
            Return ConfigureBenchGasUsingVel_Var
        End Get
        Set(ByVal value As Boolean)
            ConfigureBenchGasUsingVel_Var = value
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets ErrorText_SpeedNotInstalled_Var, the text shown when SetTextByError takes its
    ''' speed path.
    ''' </summary>
    Public Shared Property ErrorText_SpeedInstalled() As String
        Get
            Return ErrorText_SpeedNotInstalled_Var
        End Get
        Set(ByVal value As String)
            ErrorText_SpeedNotInstalled_Var = value
        End Set
    End Property
    Public Shared Property ErrorText_InstallLastVP() As String
        Get
            Return ErrorText_InstallLastVP_Var
        End Get
        Set(ByVal value As String)
            ErrorText_InstallLastVP_Var = value
        End Set
    End Property
    Public Property RecreateCfgFile() As Boolean
        Get
            Return RecreateCfgFile_Var
        End Get
        Set(ByVal value As Boolean)
            RecreateCfgFile_Var = value
        End Set
    End Property
    Public ReadOnly Property PasswordLevel() As Integer
        Get
            Return PasswordLevel_Var
        End Get
    End Property
    Public Property CheckProcedure() As Boolean
        Get
            Return CheckProcedure_Var
        End Get
        Set(ByVal value As Boolean)
            CheckProcedure_Var = value
        End Set
    End Property
    ''' <summary>
    ''' BtnSaveImage and BtnSaveCfgImage both set the same button image, so the one assigned last
    ''' shows; only this one also right-aligns it.
    ''' </summary>
    Public Property BtnSaveImage() As Image
        Get
            Return BtnSaveImage_Var
        End Get
        Set(ByVal value As Image)
            BtnSaveImage_Var = value
            BtnSaveDeviceCfg.Image = BtnSaveImage_Var
            BtnSaveDeviceCfg.ImageAlign = ContentAlignment.MiddleRight
        End Set
    End Property
    Public Property BtnSaveCfgText() As String
        Get
            Return BtnSaveCfgText_Var
        End Get
        Set(ByVal value As String)
            BtnSaveCfgText_Var = value
            BtnSaveDeviceCfg.Text = value
        End Set
    End Property
    Public Property BtnSaveCfgImage() As Image
        Get
            Return BtnSaveCfgImage_Var
        End Get
        Set(ByVal value As Image)
            BtnSaveCfgImage_Var = value
            BtnSaveDeviceCfg.Image = value
        End Set
    End Property

    Public Property ComPort1Text() As String
        Get
            Return ComSelectedPort1_Var
        End Get
        Set(ByVal value As String)
            ' The field is updated before SelectedIndex is set, so the SelectedIndexChanged
            ' handler sees matching text and neither recolors nor raises
            ' SerialPort1_SelectedIndexChanged. A name not in the list clears the selection.
            If value <> ComSelectedPort1_Var Then
                ComSelectedPort1_Var = value
                Dim int As Integer = CmbSerialPortDevice1.Items.IndexOf(value)
                If int <> -1 Then
                    CmbSerialPortDevice1.SelectedIndex = int
                Else
                    CmbSerialPortDevice1.SelectedIndex = -1
                End If
            End If
        End Set
    End Property
    Public Property ComPort2Text() As String
        Get
            Return ComSelectedPort2_Var
        End Get
        Set(ByVal value As String)
            ' Same pattern as ComPort1Text, for the second combo and its event.
            If value <> ComSelectedPort2_Var Then
                ComSelectedPort2_Var = value
                Dim int As Integer = CmbSerialPortDevice2.Items.IndexOf(value)
                If int <> -1 Then
                    CmbSerialPortDevice2.SelectedIndex = int
                Else
                    CmbSerialPortDevice2.SelectedIndex = -1
                End If
            End If
        End Set
    End Property
    Public Property LblSerialPort1() As String
        Get
            Return LblSerialPort1_Var
        End Get
        Set(ByVal value As String)
            LblSerialPort1_Var = value
            LblSerialPortDevice1.Text = LblSerialPort1_Var
        End Set
    End Property

    Public Property LblSerialPort2() As String
        Get
            Return LblSerialPort2_Var
        End Get
        Set(ByVal value As String)
            LblSerialPort2_Var = value
            LblSerialPortDevice2.Text = value
        End Set
    End Property
    Public Property ActiveSecondSerialPort() As Boolean
        Get
            Return ActiveSecondSerialPort_Var
        End Get
        Set(ByVal value As Boolean)
            ' Hiding the second port moves PanelDemoWork up into the label's place; showing it
            ' restores the position taken in the constructor. In both cases Enabled follows
            ' SecondSerialPortEnable_Var.
            ActiveSecondSerialPort_Var = value
            If value = True Then
                LblSerialPortDevice2.Visible = True
                CmbSerialPortDevice2.Visible = True
                CmbSerialPortDevice2.Enabled = Me.SecondSerialPortEnable_Var
                'SET PANEL LOCATION
                Me.PanelDemoWork.Location = LocationOfPanelDemoWork
            Else
                LblSerialPortDevice2.Visible = False
                CmbSerialPortDevice2.Visible = False
                CmbSerialPortDevice2.Enabled = Me.SecondSerialPortEnable_Var
                Me.PanelDemoWork.Location = LblSerialPortDevice2.Location
            End If
        End Set
    End Property
    Public Property RSESpecialDevice() As String
        Get
            Return RSESpecialDevice_Var
        End Get
        Set(ByVal value As String)
            RSESpecialDevice_Var = value
        End Set
    End Property

    ''' <summary>
    ''' Also decides whether VerifyOrCreate_ApplicationCfgFiles reads and SaveDeviceConfigurations
    ''' writes the first port's INI entry.
    ''' </summary>
    Public Property FirstSerialPortEnable() As Boolean
        Get
            Return FirstSerialPortEnable_Var
        End Get
        Set(ByVal value As Boolean)
            CmbSerialPortDevice1.Enabled = value
            LblSerialPortDevice1.Enabled = value
            FirstSerialPortEnable_Var = value
        End Set
    End Property
    Public Property SecondSerialPortEnable() As Boolean
        Get
            Return SecondSerialPortEnable_Var
        End Get
        Set(ByVal value As Boolean)
            ' The value is dropped unless ActiveSecondSerialPort is already True, so
            ' ActiveSecondSerialPort must be set first.
            If ActiveSecondSerialPort_Var = True Then
                CmbSerialPortDevice2.Enabled = value
                LblSerialPortDevice2.Enabled = value
                SecondSerialPortEnable_Var = value
            End If
        End Set
    End Property

#Region "PROPERTY"
    ''' <summary>
    ''' The section and entry names below locate each column's value in the per-procedure INI file;
    ''' they are read in VerifyOrCreate_ApplicationCfgFiles and written in SaveDeviceConfigurations.
    ''' </summary>
    Public Property EntryName_DeviceConfigured() As String
        Get
            Return EntryName_DeviceConfigured_Var
        End Get
        Set(ByVal value As String)
            EntryName_DeviceConfigured_Var = value
        End Set
    End Property
    Public Property EntryName_TypeColumn2Configured() As String
        Get
            Return EntryName_TypeColumn2Configured_Var
        End Get
        Set(ByVal value As String)
            EntryName_TypeColumn2Configured_Var = value
        End Set
    End Property
    Public Property EntryName_TypeColumn3Configured() As String
        Get
            Return EntryName_TypeColumn3Configured_Var
        End Get
        Set(ByVal value As String)
            EntryName_TypeColumn3Configured_Var = value
        End Set
    End Property

    Public Property SectionName_DeviceConfigured() As String
        Get
            Return SectionName_DeviceConfigured_Var
        End Get
        Set(ByVal value As String)
            SectionName_DeviceConfigured_Var = value

        End Set
    End Property

    Public Property SectionName_TypeColumn2Configured() As String
        Get
            Return SectionName_TypeColumn2Configured_Var
        End Get
        Set(ByVal value As String)
            SectionName_TypeColumn2Configured_Var = value

        End Set
    End Property


    ''' <summary>
    ''' Values SaveDeviceConfigurations writes for each column; checking a radio button does not
    ''' update them here.
    ''' </summary>
    Public Property EntryValue_DeviceSelected() As String
        Get
            Return EntryValue_DeviceSelected_Var
        End Get
        Set(ByVal value As String)
            EntryValue_DeviceSelected_Var = value

        End Set
    End Property

    Public Property EntryValue_TypeColumn2Selected() As String
        Get
            Return EntryValue_TypeColumn2Selected_Var
        End Get
        Set(ByVal value As String)
            EntryValue_TypeColumn2Selected_Var = value

        End Set
    End Property


    Public Property EntryValue_TypeColumn3Selected() As String
        Get
            Return EntryValue_TypeColumn3Selected_Var
        End Get
        Set(ByVal value As String)
            EntryValue_TypeColumn3Selected_Var = value
        End Set
    End Property

    Public Property SectionName_TypeColumn3Configured() As String
        Get
            Return SectionName_TypeColumn3Configured_Var
        End Get
        Set(ByVal value As String)
            SectionName_TypeColumn3Configured_Var = value

        End Set
    End Property


    ''' <summary>
    ''' Read from BPVManualIsTT when the column-two entry is BPVAutomatic with value N, and written
    ''' back there as Y or N on save.
    ''' </summary>
    Public Property IsManualTT() As Boolean
        Get
            Return IsManualTT_Var
        End Get
        Set(ByVal value As Boolean)
            IsManualTT_Var = value
        End Set
    End Property

#Region "DEVICE"
    ''' <summary>
    ''' Stores the texts before the count, because the count setter calls SetNumOfRdBtn, which reads
    ''' them back through this property; for example, seven strings are all stored but only the
    ''' first five buttons get text. Assigning Nothing keeps the old collection and sets the count
    ''' to 0, hiding the panel.
    ''' </summary>
    Public Property Text_ForRdBtnDevices() As Specialized.StringCollection
        Get
            Return Text_ForRdBtnDevices_Var
        End Get
        Set(ByVal value As Specialized.StringCollection)
            If Text_ForRdBtnDevices_Var Is Nothing Then
                Text_ForRdBtnDevices_Var = New Specialized.StringCollection
            End If
            If value Is Nothing Then
                NumOfDevices = 0
            Else
                Text_ForRdBtnDevices_Var = value
                NumOfDevices = Text_ForRdBtnDevices_Var.Count
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as Text_ForRdBtnDevices, for the second column and PanelType1.
    ''' </summary>
    Public Property Text_ForRdBtnColumn2() As Specialized.StringCollection
        Get
            Return Text_ForRdBtnColumn2_Var
        End Get
        Set(ByVal value As Specialized.StringCollection)
            If Text_ForRdBtnColumn2_Var Is Nothing Then
                Text_ForRdBtnColumn2_Var = New Specialized.StringCollection
            End If
            If value Is Nothing Then
                NumOfRadioButtonColumn2 = 0
            Else
                Text_ForRdBtnColumn2_Var = value
                NumOfRadioButtonColumn2 = Text_ForRdBtnColumn2_Var.Count
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as Text_ForRdBtnDevices, for the third column and PanelType2.
    ''' </summary>
    Public Property Text_ForRdBtnColumn3() As Specialized.StringCollection
        Get
            Return Text_ForRdBtnColumn3_Var
        End Get
        Set(ByVal value As Specialized.StringCollection)
            If Text_ForRdBtnColumn3_Var Is Nothing Then
                Text_ForRdBtnColumn3_Var = New Specialized.StringCollection
            End If
            If value Is Nothing Then
                NumOfRadioButtonColumn3 = 0
            Else
                Text_ForRdBtnColumn3_Var = value
                NumOfRadioButtonColumn3 = Text_ForRdBtnColumn3_Var.Count
            End If
        End Set
    End Property
    Public Shared Property LblLanguageText() As String
        Get
            Return LblLanguageText_Var
        End Get
        Set(ByVal value As String)
            LblLanguageText_Var = value
        End Set
    End Property
    Public Shared Property LblProcedureText() As String
        Get
            Return LblProcedureText_Var
        End Get
        Set(ByVal value As String)
            LblProcedureText_Var = value
        End Set
    End Property
    Public Property DemoWorkVisible() As Boolean
        Get
            Return DemoWorkVisible_Var
        End Get
        Set(ByVal value As Boolean)
            DemoWorkVisible_Var = value
            PanelDemoWork.Visible = DemoWorkVisible_Var
        End Set
    End Property
    ''' <summary>
    ''' Capped at 5, the number of buttons per column. The setter tests the raw value: 0 hides
    ''' PanelDevices, any other value shows the clamped count of buttons, so 8 stores 5 and fills
    ''' RdBtn1 to RdBtn5.
    ''' </summary>
    Private Property NumOfDevices() As Integer
        Get
            If Me.NumOfDevicesVar > 5 Then Return 5
            Return Me.NumOfDevicesVar
        End Get
        Set(ByVal value As Integer)
            If value > 5 Then
                Me.NumOfDevicesVar = 5
            Else
                Me.NumOfDevicesVar = value
            End If
            If value = 0 Then
                Me.PanelDevices.Visible = False
            Else
                SetNumOfRdBtn(1, Me.NumOfDevicesVar)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Columns 1 to 3 select PanelDevices, PanelType1 or PanelType2 with the matching button array
    ''' and text collection; other columns do nothing. It shows the first value buttons with texts
    ''' from the collection, so the collection needs at least value entries, and leaves later
    ''' buttons as they were.
    ''' </summary>
    Private Sub SetNumOfRdBtn(ByVal Column As Integer, ByVal value As Integer)
        If Column <= 0 Then Exit Sub
        Dim MyRadioButtonArray As RadioButton()
        Dim MyPanelToDisplay As Panel
        If Column = 1 Then
            MyPanelToDisplay = PanelDevices
        ElseIf Column = 2 Then
            MyPanelToDisplay = PanelType1
        ElseIf Column = 3 Then
            MyPanelToDisplay = PanelType2
        Else
            Exit Sub
        End If
        If value = 0 Then
            MyPanelToDisplay.Visible = False
        Else
            Dim MyStringCollection As Specialized.StringCollection
            If Column = 1 Then
                MyRadioButtonArray = Me.arrDevice
                MyStringCollection = Text_ForRdBtnDevices
            ElseIf Column = 2 Then
                MyRadioButtonArray = Me.arrType1
                MyStringCollection = Text_ForRdBtnColumn2
            ElseIf Column = 3 Then
                MyRadioButtonArray = Me.arrType2
                MyStringCollection = Text_ForRdBtnColumn3
            Else
                Exit Sub
            End If
            For i As Integer = 0 To value - 1
                MyRadioButtonArray(i).Visible = True
                MyRadioButtonArray(i).Text = MyStringCollection(i)
            Next
            MyPanelToDisplay.Visible = True
            MyPanelToDisplay.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Column-two and column-three counterparts of NumOfDevices, with the same cap of 5 and the
    ''' same hide-on-zero rule.
    ''' </summary>
    Private Property NumOfRadioButtonColumn2() As Integer
        Get
            If NumOfRadioButtonColumn2_Var > 5 Then Return 5
            Return NumOfRadioButtonColumn2_Var
        End Get
        Set(ByVal value As Integer)
            If value > 5 Then
                NumOfRadioButtonColumn2_Var = 5
            Else
                NumOfRadioButtonColumn2_Var = value
            End If
            If value = 0 Then
                PanelType1.Visible = False
            Else
                SetNumOfRdBtn(2, NumOfRadioButtonColumn2_Var)
            End If
        End Set
    End Property
    Private Property NumOfRadioButtonColumn3() As Integer
        Get
            If NumOfRadioButtonColumn3_Var > 5 Then Return 5
            Return NumOfRadioButtonColumn3_Var
        End Get
        Set(ByVal value As Integer)
            If value > 5 Then
                NumOfRadioButtonColumn3_Var = 5
            Else
                NumOfRadioButtonColumn3_Var = value
            End If
            If value = 0 Then
                PanelType2.Visible = False
            Else
                SetNumOfRdBtn(3, NumOfRadioButtonColumn3_Var)
            End If
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Path of the special test configuration file read by ReadSpecialFile; its file name also
    ''' appears in the ERR3 message.
    ''' </summary>
    Public Property FullPathName_TestCfgFile() As String
        Get
            Return FullPathName_TestCfgFile_Var
        End Get
        Set(ByVal value As String)
            FullPathName_TestCfgFile_Var = value
        End Set
    End Property


    ''' <summary>
    ''' Folder holding the .mdl templates and the Msg language files; CfgDirectory derives the CFG
    ''' folder from it.
    ''' </summary>
    Public Property FullPath_TxtDirectory() As String
        Get
            Return FullPath_TxtDirectory_Var
        End Get
        Set(ByVal value As String)
            FullPath_TxtDirectory_Var = value
        End Set
    End Property

    ''' <summary>
    ''' Base name of the INI, .mdl and Msg files, and the text searched for HEADLIGHT, NOISE,
    ''' GASANALYZER, GAS, SPEED and BRAKES to pick ports, saved entries and password rules.
    ''' </summary>
    Public Property ApplicationName_WithoutExt() As String
        Get
            Return ApplicationName_WithoutExt_Var
        End Get
        Set(ByVal value As String)
            ApplicationName_WithoutExt_Var = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the constructor that builds the per-procedure INI file from its template.
    ''' </summary>
    Public Property DosCfgFile() As String
        Get
            Return DosCfgFile_Var
        End Get
        Set(ByVal value As String)
            DosCfgFile_Var = value
        End Set
    End Property

    ''' <summary>
    ''' 1-based: 1 to 5 check RdBtn1 to RdBtn5, and 0 or any other value changes nothing; for
    ''' example, 2 checks RdBtn2 and the resulting event reports index 1.
    ''' </summary>
    Public Property DeviceToSelectIndex() As Integer
        Get
            Return DeviceToSelectIndex_Var
        End Get
        Set(ByVal value As Integer)
            DeviceToSelectIndex_Var = value
            SetSelectedRdBtn_Device(value)
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Must run before LoadDeviceConfig, since the shared arrays hold only zeros until it does. For
    ''' example, ports COM1, COM3 and COM12 size both arrays to 3 and give ports [0,1,3] and
    ''' portsTwoDigits [0,0,12] after sorting.
    ''' </summary>
    Public Shared Sub GetSerialPorts()
        Dim index1 As Integer = 0
        Dim index2 As Integer = 0

        ReDim ports(My.Computer.Ports.SerialPortNames.Count - 1)
        ReDim portsTwoDigits(My.Computer.Ports.SerialPortNames.Count - 1)
        For Each port As String In My.Computer.Ports.SerialPortNames
            ' Linux names the ports /dev/ttyS0, /dev/ttyS1...: they are listed as COM1, COM2..., as
            ' Wine does, so the INI keeps the same numbers.
            If port.StartsWith("/dev/ttyS") Then port = "COM" & (Convert.ToInt32(port.Substring(9)) + 1).ToString()
            ' Names without COM are skipped; a one-digit number goes to ports and any longer one
            ' to portsTwoDigits, and each array is sorted on its own, so one-digit ports are
            ' listed first.
            If port.IndexOf("COM") <> -1 Then
                port = port.Replace("COM", "")
                If port.Length = 1 Then
                    ports(index1) = Convert.ToInt32(port)
                    index1 += 1
                Else
                    portsTwoDigits(index2) = Convert.ToInt32(port)
                    index2 += 1
                End If
            End If
        Next

        Array.Sort(ports)
        Array.Sort(portsTwoDigits)

    End Sub
    ''' <summary>
    ''' Loading order matters: the special file supplies procedures and language names,
    ''' VerifyOrCreate_ApplicationCfgFiles reads the INI files and sets procedure, language, ports
    ''' and demo mode, and only then are the combos filled and their baselines recorded. Column
    ''' texts, section and entry names, paths and GetSerialPorts should all be set up before this
    ''' call.
    ''' </summary>
    Public Sub LoadDeviceConfig()


        'SET FONT
        Me.ForeColor = Color.Blue
        Me.Font = New Font("Arial", 14.25F, FontStyle.Italic)
        ReadSpecialFile()
        ' Without a usable special file, a single ITA/ITALY procedure keeps the lookups and
        ' CmbProcedure working.
        If Not SPecialFile Is Nothing AndAlso SPecialFile.Count > 0 Then
            TestProcedure_Entries = SPecialFile.GetAllDataTests
        Else
            ReDim TestProcedure_Entries(0)
            TestProcedure_Entries(0) = New TTSpecialConfigurationFile.strDataTest
            TestProcedure_Entries(0).AcronymDefaultLanguage = "ITA"
            TestProcedure_Entries(0).AcronymTest = "ITA"
            TestProcedure_Entries(0).NameTest = "ITALY"
        End If
        LblProcedure.Text = LblProcedureText_Var
        LblLanguage.Text = LblLanguageText_Var

        ' On failure the combos get one default item each; SetTextByError has already replaced the
        ' control's contents with an error message.
        If Me.VerifyOrCreate_ApplicationCfgFiles() = False Then
            CmbProcedure.Items.Clear()
            CmbProcedure.Items.Add("ITALY")
            CmbProcedure.SelectedIndex = 0
            CmbLanguage.Items.Clear()
            CmbLanguage.Items.Add("ITALIANO")
            CmbLanguage.SelectedIndex = 0
        End If
        If CheckProcedure_Var = True Then
            CheckProcedure_Var = False
            RaiseEvent ProcedureRead(Acron_ApplicationProcedureSelected)
            Exit Sub
        End If

        ' Each loader returns the index it selected, kept as the baseline the change handlers
        ' compare against.
        Init_Procedure_ind = LoadProcedures()
        Init_Language_ind = Load_and_Select_Language()
        Load_and_Select_SerialPort()
        Load_and_Select_DemoWork()

    End Sub

    Public Sub DisposeControl()
        If Me.SPecialFile Is Nothing Then Exit Sub
        SPecialFile.CloseFile()
    End Sub
    ''' <summary>
    ''' Only the first error decides: ERR_FILE_IN_MEMORY gets one fresh retry, ERR_FIND_FILE shows
    ''' ERR3 and sets the file to Nothing, and any other error keeps the file as read.
    ''' </summary>
    Private Sub ReadSpecialFile()
        If SPecialFile Is Nothing = False Then SPecialFile.CloseFile()
        SPecialFile = New TTSpecialConfigurationFile(FullPathName_TestCfgFile_Var)
        SPecialFile.ReadFromFile()
        If SPecialFile.ContainsErrorsOrWarnings Then

            If SPecialFile.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.ERR_FILE_IN_MEMORY Then
                SPecialFile.CloseFile()
                SPecialFile = New TTSpecialConfigurationFile(FullPathName_TestCfgFile_Var)
                SPecialFile.ReadFromFile()
                If SPecialFile.ContainsErrorsOrWarnings Then
                    Me.SetTextByError(ErrorCodeTTDevice.ERR3, Nothing)
                    SPecialFile.CloseFile()
                    Exit Sub
                End If
            ElseIf SPecialFile.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.ERR_FIND_FILE Then
                Me.SetTextByError(ErrorCodeTTDevice.ERR3, Nothing)
                SPecialFile.CloseFile()
                SPecialFile = Nothing
                Exit Sub
            End If
        End If


    End Sub
    ''' <summary>
    ''' Checks run in order on the upper-cased application name, so a name containing both HEADLIGHT
    ''' and NOISE takes the first branch. For example, GasAnalyzer reads ANASerialPort from
    ''' GasAnalyzer and STSerialPort from SpeedTester, while Noise keeps the Communication section
    ''' with SerialPortFono and SerialPortRpm. An empty second section or entry means no second port
    ''' is read or selected.
    ''' </summary>
    Private Sub GetSectionEntryForSerialPorts()
        If ApplicationName_WithoutExt_Var.ToUpper.IndexOf("HEADLIGHT") <> -1 Then
            SECTION_FOR_COM1 = SECTION_FOR_COMFAR
            SECTION_FOR_COM2 = String.Empty
            COM2 = String.Empty
        ElseIf ApplicationName_WithoutExt_Var.ToUpper.IndexOf("NOISE") <> -1 Then
            COM1 = COMFONO
            COM2 = COMRPM
        ElseIf ApplicationName_WithoutExt_Var.ToUpper.IndexOf("GASANALYZER") <> -1 Then
            SECTION_FOR_COM1 = SECTION_FOR_COMGAS
            SECTION_FOR_COM2 = SECTION_FOR_COMSPEED
            COM1 = COMGAS
            COM2 = COMSPEED
        Else
            SECTION_FOR_COM2 = String.Empty
            COM2 = String.Empty
        End If

    End Sub
    ''' <summary>
    ''' The CFG folder beside the TXT folder. On Windows the path is upper-cased and every "\TXT"
    ''' becomes "\CFG"; with "/" paths the last folder is replaced by CFG.
    ''' </summary>
    Private Function CfgDirectory() As String
        ' For example, C:\Prog\Txt becomes C:\PROG\CFG; on Linux, /opt/prog/TXT/ is trimmed to
        ' /opt/prog/TXT, its parent /opt/prog is taken, and the result is /opt/prog/CFG.
        If IO.Path.DirectorySeparatorChar = "\"c Then Return FullPath_TxtDirectory_Var.ToUpper().Replace("\TXT", "\CFG")
        Return IO.Path.Combine(IO.Path.GetDirectoryName(FullPath_TxtDirectory_Var.TrimEnd("/"c)), "CFG")
    End Function
    ''' <summary>
    ''' Opens CFG\&lt;application&gt;.ini, creating it from TXT\&lt;application&gt;.mdl when
    ''' missing, and returns Nothing after showing an error when the template is missing, the read
    ''' reports errors, or the file status is a no-reload one. A returned file is open and the
    ''' caller must close it.
    ''' </summary>
    Private Function GetApplicationIniFile() As TTSafeConfigurationFile
        Dim File As TTSafeConfigurationFile
        Dim FullPathName_AppINI As String = System.IO.Path.Combine(CfgDirectory(), ApplicationName_WithoutExt_Var & ".ini")
        Dim FullPathName_AppMDL As String = System.IO.Path.Combine(FullPath_TxtDirectory_Var, ApplicationName_WithoutExt_Var & ".mdl")
        If RecreateCfgFile_Var Then
            If System.IO.File.Exists(FullPathName_AppINI) Then System.IO.File.Delete(FullPathName_AppINI)
        End If
        'Se non esiste f_app.ini
        If System.IO.File.Exists(FullPathName_AppINI) = False Then
            'Se non esiste f_app.mdl allora esci con codice errore
            If System.IO.File.Exists(FullPathName_AppMDL) = False Then
                Me.SetTextByError(ErrorCodeTTDevice.ERR2, Nothing)
                Return Nothing
            End If
            If System.IO.Directory.Exists(CfgDirectory()) = False Then
                System.IO.Directory.CreateDirectory(CfgDirectory())
            End If
            'Crea f_app.ini da f_app.mdl
            File = New TTSafeConfigurationFile(FullPathName_AppINI, FullPathName_AppMDL, True)
        Else
            File = New TTSafeConfigurationFile(FullPathName_AppINI, True)
        End If

        File.ReadFromFile()
        If File.ContainsErrorsOrWarnings Then
            Me.SetTextByError(ErrorCodeTTDevice.NONE, File.ErrorsList(0).ErrorCode.ToString)
            Acron_ApplicationProcedureSelected = ""

            File.CloseFile()
            Return Nothing
        End If
        'controllo se ho caricato un file dichiarato no reload
        Select Case File.FileStatus
            Case TTConfigurationFile.enFileStatus.SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED, TTConfigurationFile.enFileStatus.NO_RELOAD_FILE
                Me.SetTextByError(ErrorCodeTTDevice.NONE, File.FileName & ": NO RELOADED FILE")
                File.CloseFile()
                File = Nothing
                Return Nothing
        End Select
        Return File
    End Function
    ''' <summary>
    ''' Two paths. With ConfigureBenchGasUsingVel set and SPEED in the control's Name, it marks
    ''' SpeedIsNotInstalled, shows the not-installed text and shifts panels; otherwise it builds an
    ''' error title and hides every child control, which nothing in this class shows again.
    ''' </summary>
    Private Sub SetTextByError(ByVal MyError As ErrorCodeTTDevice, ByVal MyTextError As String)
        If Me.ConfigureBenchGasUsingVel_Var AndAlso Name.ToUpper.IndexOf("SPEED") <> -1 Then
            SpeedIsNotInstalled = True
            Me.Text = Me.ErrorText_SpeedNotInstalled_Var
            ' DirectCast throws for controls that are not panels and at the first child of a panel
            ' that is not a radio button, and the empty Catch skips the rest of that control. Each
            ' radio button moves its panel down 1 pixel and itself down 10, so a panel of five
            ' buttons drops 5 pixels.
            For Each ctrl As Control In Me.Controls
                Try
                    Dim myPanel As Panel = DirectCast(ctrl, Panel)
                    For Each ctrlInPanel As Control In myPanel.Controls
                        Dim myRadioBtn As RadioButton = DirectCast(ctrlInPanel, RadioButton)
                        myPanel.Location = New Point(myPanel.Location.X, myPanel.Location.Y + 1)
                        ctrlInPanel.Location = New Point(ctrlInPanel.Location.X, ctrlInPanel.Location.Y + 10)
                    Next
                Catch ex As Exception

                End Try
            Next
            Me.Refresh()
            Exit Sub
        End If

        ' The title is the application name or, when that is empty, the control's Name upper-cased
        ' without TTDEVICE; for example, TTDeviceGas gives GAS.
        If Me.ApplicationName_WithoutExt_Var = String.Empty Then
            Me.Text = Me.Name.ToUpper.Replace("TTDEVICE", "")
        Else
            Me.Text = Me.ApplicationName_WithoutExt_Var
        End If

        Dim TextToSet As String = ErrorText_InstallLastVP_Var
        ' Callers pass either free text with NONE or an error code with Nothing; free text is
        ' followed by the install message.
        If MyTextError Is Nothing = False Then
            Me.Text = Me.Text & " " & MyTextError & ". " & TextToSet
        End If

        Select Case MyError
            Case ErrorCodeTTDevice.ERR1
                Me.Text = Me.Text & "- File ApplicationXXX.MDL not found. " & TextToSet
            Case ErrorCodeTTDevice.ERR2
                Me.Text = Me.Text & "- File Application.MDL not found. " & TextToSet
            Case ErrorCodeTTDevice.ERR3
                Me.Text = Me.Text & "- Error File:" & System.IO.Path.GetFileName(Me.FullPathName_TestCfgFile_Var) & "-" & TextToSet
            Case ErrorCodeTTDevice.ERR4

        End Select

        Me.ForeColor = Color.Red
        'SET FONT
        Me.Font = New Font("Arial", 15, FontStyle.Bold, GraphicsUnit.Point)
        For Each ctrl As Control In Me.Controls
            ctrl.Visible = False
        Next

    End Sub
    ''' <summary>
    ''' Per-procedure file: the application name plus the procedure acronym, so application Brakes
    ''' with procedure ITA opens CFG\BrakesITA.ini, built from TXT\BrakesITA.mdl when missing.
    ''' Because the acronym comes from Acron_ApplicationProcedureSelected, a save after changing the
    ''' procedure opens, or creates, the new procedure's file. It returns Nothing on the same
    ''' conditions as GetApplicationIniFile, showing ERR1 for a missing template.
    ''' </summary>
    Private Function GetApplicationXXXiniFile() As TTSafeConfigurationFile
        Dim File As TTSafeConfigurationFile

        'Acquisisco F_APP.ini
        Dim FullPathName_AppINI As String = System.IO.Path.Combine(CfgDirectory(), ApplicationName_WithoutExt_Var & ".ini")
        Dim FileName_WithoutExt As String = System.IO.Path.GetFileNameWithoutExtension(FullPathName_AppINI)
        Dim FileNameProcXXX As String = FileName_WithoutExt & Acron_ApplicationProcedureSelected
        FileName_WithoutExt = FileNameProcXXX
        Dim FileNameNoPath_AppXXXini As String
        Dim FileNameNoPath_AppXXXmdl As String
        FileNameNoPath_AppXXXini = FileName_WithoutExt & ".ini"
        FileNameNoPath_AppXXXmdl = FileName_WithoutExt & ".mdl"

        Dim FullPathName_AppXXXini As String = System.IO.Path.Combine(CfgDirectory(), FileNameNoPath_AppXXXini)
        Dim FullPathName_AppXXXmdl As String = System.IO.Path.Combine(FullPath_TxtDirectory_Var, FileNameNoPath_AppXXXmdl)


        If RecreateCfgFile_Var Then
            If System.IO.File.Exists(FullPathName_AppXXXini) Then System.IO.File.Delete(FullPathName_AppXXXini)
        End If
        If System.IO.File.Exists(FullPathName_AppXXXini) = False Then
            If System.IO.File.Exists(FullPathName_AppXXXmdl) = False Then
                Me.SetTextByError(ErrorCodeTTDevice.ERR1, Nothing)
                Return Nothing
            End If
            If System.IO.Directory.Exists(CfgDirectory()) = False Then
                System.IO.Directory.CreateDirectory(CfgDirectory())
            End If
            File = New TTSafeConfigurationFile(FullPathName_AppXXXini, FullPathName_AppXXXmdl, String.Empty, DosCfgFile_Var)
        Else
            File = New TTSafeConfigurationFile(FullPathName_AppXXXini, True)
        End If
        ApplicationXXX_FileName = File.FileName
        File.ReadFromFile()
        If File.ContainsErrorsOrWarnings Then
            Me.SetTextByError(ErrorCodeTTDevice.NONE, File.ErrorsList(0).ErrorCode.ToString)

            File.CloseFile()
            Return Nothing
        End If
        Select Case File.FileStatus
            Case TTConfigurationFile.enFileStatus.SECTIONS_AND_ENTRIES_LOST_OR_NOT_ALLOWED, TTConfigurationFile.enFileStatus.NO_RELOAD_FILE
                Me.SetTextByError(ErrorCodeTTDevice.NONE, File.FileName & ": NO RELOADED FILE")

                File.CloseFile()
                File = Nothing
                Return Nothing
        End Select

        Return File
    End Function

    ''' <summary>
    ''' Reads the saved settings into fields and returns False as soon as a file or a required entry
    ''' fails, leaving the later settings at their defaults. Each Item read is followed by a
    ''' ContainsErrorsOrWarnings check, which is how a missing entry is detected.
    ''' </summary>
    Private Function VerifyOrCreate_ApplicationCfgFiles() As Boolean
        Dim AppIni As TTSafeConfigurationFile = GetApplicationIniFile()
        Dim AppXXX As TTSafeConfigurationFile
        If AppIni Is Nothing Then Return False
        Acron_ApplicationProcedureSelected = AppIni.Item(OFFICIALTESTSECTION, TESTPROCEDUREENTRY)
        If AppIni.ContainsErrorsOrWarnings Then
            SetTextByError(ErrorCodeTTDevice.NONE, AppIni.ErrorsList.Item(0).ErrorCode.ToString)
            AppIni.CloseFile()
            ' An error is tolerated only if a procedure acronym was still read; the file is then
            ' closed and loading goes on.
            If Me.Acron_ApplicationProcedureSelected = "" Then
                Return False
            End If
        End If
        AppIni.CloseFile()
        ' Reset before the per-procedure file is opened, so a failure there leaves ITA.
        Acron_ApplicationLanguageSelected = "ITA"
        AppXXX = GetApplicationXXXiniFile()

        If AppXXX Is Nothing Then Return False

        Acron_ApplicationLanguageSelected = AppXXX.Item(LANGUAGESECTION, PROGRAMLANGUAGEENTRY)
        If AppXXX.ContainsErrorsOrWarnings Then
            SetTextByError(ErrorCodeTTDevice.NONE, AppXXX.ErrorsList.Item(0).ErrorCode.ToString)
            AppXXX.CloseFile()
            Return False
        End If
        GetSectionEntryForSerialPorts()
        If FirstSerialPortEnable_Var = True Then
            ApplicationCom1Selected = AppXXX.Item(SECTION_FOR_COM1, COM1)
            ' The INI stores only the number, so 3 becomes COM3.
            ApplicationCom1Selected = "COM" & ApplicationCom1Selected

            If AppXXX.ContainsErrorsOrWarnings Then
                ApplicationCom1Selected = "COM1"
                AppXXX.CloseFile()
                Return False
            End If
        Else
            ApplicationCom1Selected = "COM1"
        End If


        If ActiveSecondSerialPort_Var Then
            ' The second port is read only when it is active and GetSectionEntryForSerialPorts
            ' left both its section and its entry set.
            If SECTION_FOR_COM2 = String.Empty OrElse COM2 = String.Empty Then
            Else
                ApplicationCom2Selected = AppXXX.Item(SECTION_FOR_COM2, COM2)

                ApplicationCom2Selected = "COM" & ApplicationCom2Selected
                If AppXXX.ContainsErrorsOrWarnings Then
                    ApplicationCom2Selected = "COM1"
                    AppXXX.CloseFile()
                    Return False
                End If
            End If
        End If
        ' Only Y means demo; any other value, including a missing one, means work mode.
        If AppXXX.Item(WORKMODESECTION, DEMOENTRY) = "Y" Then
            ApplicationDemoSelected = True
        Else
            ApplicationDemoSelected = False
        End If
        If AppXXX.ContainsErrorsOrWarnings Then
            ApplicationDemoSelected = False
            AppXXX.CloseFile()
            Return False
        End If

        Init_IsDemo = ApplicationDemoSelected
        Dim value_DevToSelect As String = String.Empty
        Dim value_Type2 As String = String.Empty
        Dim value_Type3 As String = String.Empty

        ' Column values are read only for columns that have buttons, so the column texts must be
        ' set before LoadDeviceConfig. Any exception from the device lookup gives an empty value.
        If NumOfDevicesVar > 0 Then
            Dim EntryValue_DeviceConfigured As String = String.Empty
            Try
                EntryValue_DeviceConfigured = AppXXX.Item(SectionName_DeviceConfigured_Var, EntryName_DeviceConfigured_Var)
            Catch ex As Exception
                EntryValue_DeviceConfigured = String.Empty

            End Try
            value_DevToSelect = EntryValue_DeviceConfigured

        End If

        If NumOfRadioButtonColumn2_Var > 0 Then
            Dim EntryValue_TypeConfigured As String = String.Empty
            ' Unset section or entry names are passed as empty strings.
            If SectionName_TypeColumn2Configured_Var Is Nothing Then SectionName_TypeColumn2Configured_Var = String.Empty
            If EntryName_TypeColumn2Configured_Var Is Nothing Then EntryName_TypeColumn2Configured_Var = String.Empty
            EntryValue_TypeConfigured = AppXXX.Item(SectionName_TypeColumn2Configured_Var, EntryName_TypeColumn2Configured_Var)
            ' When BPVAutomatic is N, the companion BPVManualIsTT entry decides IsManualTT; with
            ' any other value IsManualTT keeps its current value.
            If EntryName_TypeColumn2Configured_Var = "BPVAutomatic" Then
                If EntryValue_TypeConfigured = "N" Then
                    If AppXXX.Item(SectionName_TypeColumn2Configured_Var, ENTRY_BENCH_MANUAL_TT) = "Y" Then
                        Me.IsManualTT_Var = True
                    Else
                        Me.IsManualTT_Var = False
                    End If
                End If
            End If
            value_Type2 = EntryValue_TypeConfigured
        End If

        If NumOfRadioButtonColumn3_Var > 0 Then
            Dim EntryValue_TypeConfigured As String = String.Empty
            If SectionName_TypeColumn3Configured_Var Is Nothing Then SectionName_TypeColumn3Configured_Var = String.Empty
            If EntryName_TypeColumn3Configured_Var Is Nothing Then EntryName_TypeColumn3Configured_Var = String.Empty
            EntryValue_TypeConfigured = AppXXX.Item(SectionName_TypeColumn3Configured_Var, EntryName_TypeColumn3Configured_Var)
            value_Type3 = EntryValue_TypeConfigured
        End If
        ' The file is closed before the events are raised, and each event fires only for a column
        ' that has buttons.
        AppXXX.CloseFile()
        If NumOfDevicesVar > 0 Then
            RaiseEvent DeviceReadInCfgFile(value_DevToSelect)
        End If
        If NumOfRadioButtonColumn2_Var > 0 Then
            RaiseEvent TypeColumn2ReadInCfgFile(value_Type2)
        End If
        If NumOfRadioButtonColumn3_Var > 0 Then
            RaiseEvent TypeColumn3ReadInCfgFile(value_Type3)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Lists the languages that have message files for the current application and procedure. For
    ''' example, with application Brakes and procedure ITA, files MsgBrakesITA.ITA and
    ''' MsgBrakesITA.ENG give the extensions ITA and ENG, which SPecialFile turns into names.
    ''' Returns the position of the file whose extension equals the current language, or 0 when none
    ''' matches.
    ''' </summary>
    Private Function GetLanguageListByProcedure() As Integer
        CmbLanguage.Items.Clear()
        Dim LanguageIndex As Integer
        Dim FileNameStartWith As String = "Msg" & ApplicationName_WithoutExt_Var & Acron_ApplicationProcedureSelected
        ' A missing folder or no matching file leaves just ITALIANO at index 0.
        If System.IO.Directory.Exists(FullPath_TxtDirectory_Var) = False Then
            CmbLanguage.Items.Clear()
            CmbLanguage.Items.Add("ITALIANO")
            Return 0
        End If
        Dim arrFileNames() As String
        arrFileNames = System.IO.Directory.GetFiles(FullPath_TxtDirectory_Var, FileNameStartWith & ".*")
        If arrFileNames.Length <= 0 Then
            CmbLanguage.Items.Clear()
            CmbLanguage.Items.Add("ITALIANO")
            Return 0
        End If
        ' Without the special file the combo stays empty yet 0 is returned, so the assignment in
        ' Load_and_Select_Language throws and falls back to -1.
        If SPecialFile Is Nothing = False Then
            Dim Ext As String
            For i As Integer = 0 To arrFileNames.Length - 1
                Ext = System.IO.Path.GetExtension(arrFileNames(i)).Replace(".", "")
                CmbLanguage.Items.Add(SPecialFile.GetNameLanguageFromAcronym(Ext))
                If Ext = Acron_ApplicationLanguageSelected Then
                    LanguageIndex = i
                End If
            Next
        End If
        Return LanguageIndex
    End Function
    ''' <summary>
    ''' Fills CmbProcedure with every procedure name and selects the one whose acronym was read from
    ''' the INI file, or none (-1). The selection fires CmbProcedure_SelectedIndexChanged, which
    ''' returns early because the acronym is unchanged.
    ''' </summary>
    Private Function LoadProcedures() As Integer
        Dim indexProcedure As Integer = -1
        If TestProcedure_Entries.Length > 0 Then
            CmbProcedure.Items.Clear()
            For i As Integer = 0 To TestProcedure_Entries.Length - 1
                CmbProcedure.Items.Add(TestProcedure_Entries(i).NameTest)
                If TestProcedure_Entries(i).AcronymTest = Acron_ApplicationProcedureSelected Then
                    indexProcedure = i
                End If
            Next
        End If

        Try
            CmbProcedure.SelectedIndex = indexProcedure
        Catch ex As Exception
            CmbProcedure.SelectedIndex = -1
        End Try

        Return CmbProcedure.SelectedIndex
    End Function
    Private Function Load_and_Select_Language() As Integer
        Dim indexProcedure As Integer
        indexProcedure = GetLanguageListByProcedure()

        Try
            CmbLanguage.SelectedIndex = indexProcedure
        Catch ex As Exception
            CmbLanguage.SelectedIndex = -1
        End Try
        Return CmbLanguage.SelectedIndex
    End Function
    ''' <summary>
    ''' Both combos get the same list from the shared port arrays, with zero slots skipped. The loop
    ''' then handles CmbSerialPortDevice1 and, only when a second port section and entry exist,
    ''' CmbSerialPortDevice2; a saved port that is not present selects the first item. With no ports
    ''' at all the combo stays unselected and its baseline stays -1.
    ''' </summary>
    Private Sub Load_and_Select_SerialPort()
        CmbSerialPortDevice1.Items.Clear()
        CmbSerialPortDevice2.Items.Clear()

        Dim cmb As ComboBox
        Dim ComSelect As String

        For Each p As Integer In ports
            ComSelect = CType(p, String)
            If ComSelect <> "0" Then
                CmbSerialPortDevice1.Items.Add("COM" & ComSelect)
                CmbSerialPortDevice2.Items.Add("COM" & ComSelect)
            End If
        Next

        For Each p As Integer In portsTwoDigits
            ComSelect = CType(p, String)
            If ComSelect <> "0" Then
                CmbSerialPortDevice1.Items.Add("COM" & ComSelect)
                CmbSerialPortDevice2.Items.Add("COM" & ComSelect)
            End If
        Next

        'Configurazione combo
        cmb = CmbSerialPortDevice1
        ComSelect = ApplicationCom1Selected
        Do

            For i As Integer = 0 To cmb.Items.Count - 1
                ' Compares with the combo's port names, ignoring case.
                If String.Equals(cmb.Items(i).ToString(), ComSelect, StringComparison.OrdinalIgnoreCase) Then
                    If cmb.Equals(CmbSerialPortDevice1) Then
                        ' The baseline is stored before SelectedIndex is set, so the handler fired
                        ' by that assignment compares against it and paints the combo black. The
                        ' handler raises SerialPort1_SelectedIndexChanged when
                        ' ComSelectedPort1_Var does not already hold this port.
                        Init_SerialPort1_ind = i
                    Else
                        Init_SerialPort2_ind = i
                    End If
                    cmb.SelectedIndex = i
                End If
            Next
            If cmb.SelectedIndex = -1 AndAlso cmb.Items.Count > 0 Then
                If cmb.Equals(CmbSerialPortDevice1) Then Init_SerialPort1_ind = 0 Else Init_SerialPort2_ind = 0
                cmb.SelectedIndex = 0
            End If

            If cmb.Equals(CmbSerialPortDevice1) Then
                If Me.SECTION_FOR_COM2 <> String.Empty AndAlso Me.COM2 <> String.Empty Then
                    cmb = CmbSerialPortDevice2
                    ComSelect = ApplicationCom2Selected
                Else
                    cmb = Nothing
                End If
            Else
                cmb = Nothing
            End If
        Loop While Not cmb Is Nothing

    End Sub
    ''' <summary>
    ''' Runs after VerifyOrCreate_ApplicationCfgFiles has set Init_IsDemo from the same value, so
    ''' the resulting CheckedChanged paints both buttons black.
    ''' </summary>
    Private Sub Load_and_Select_DemoWork()
        If ApplicationDemoSelected Then
            Me.RdBtnDemo.Checked = True
            Me.RdBtnWork.Checked = False
        Else
            Me.RdBtnDemo.Checked = False
            Me.RdBtnWork.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Selects the name of the procedure acronym currently held; IndexOf returns -1 when no name
    ''' matches, which clears the selection.
    ''' </summary>
    Private Sub LblProcedure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblProcedure.Click
        CmbProcedure.SelectedIndex = CmbProcedure.Items.IndexOf(GetNameProcedureByAcronym(Acron_ApplicationProcedureSelected))
    End Sub

    Private Sub LblLanguage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblLanguage.Click
        If SPecialFile Is Nothing Then Exit Sub
        CmbLanguage.SelectedIndex = CmbLanguage.Items.IndexOf(Me.SPecialFile.GetNameLanguageFromAcronym(Acron_ApplicationLanguageSelected))
    End Sub
    ''' <summary>
    ''' Returns early when the chosen name maps to the acronym already held, which keeps selections
    ''' made during loading quiet. A new procedure is announced through ProcedureRead and the
    ''' language list is rebuilt, since message files are named per procedure; the current language
    ''' is reselected if the new procedure has it, otherwise the first one.
    ''' </summary>
    Private Sub CmbProcedure_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbProcedure.SelectedIndexChanged
        If GetAcronymProcedureByName(CmbProcedure.SelectedItem.ToString) = Acron_ApplicationProcedureSelected Then Exit Sub


        Acron_ApplicationProcedureSelected = GetAcronymProcedureByName(CmbProcedure.SelectedItem.ToString)
        RaiseEvent ProcedureRead(Acron_ApplicationProcedureSelected)

        Load_and_Select_Language()

        LblProcedure.Text = LblProcedureText_Var
        If CmbProcedure.SelectedIndex <> Init_Procedure_ind Then
            LblProcedure.ForeColor = WarningColor
        Else
            LblProcedure.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' Updates the language acronym that a later save writes, then colors the label against the
    ''' loaded index; the same early return as for procedures keeps loading quiet.
    ''' </summary>
    Private Sub CmbLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbLanguage.SelectedIndexChanged
        If SPecialFile Is Nothing Then Exit Sub

        If Me.SPecialFile.GetAcronymLanguageFromName(CmbLanguage.SelectedItem.ToString) = Acron_ApplicationLanguageSelected Then Exit Sub

        'SEGNALA COSA SALVARE
        Acron_ApplicationLanguageSelected = SPecialFile.GetAcronymLanguageFromName(CmbLanguage.SelectedItem.ToString)

        LblLanguage.Text = LblLanguageText_Var
        If CmbLanguage.SelectedIndex <> Init_Language_ind Then
            LblLanguage.ForeColor = WarningColor
        Else
            LblLanguage.ForeColor = Color.Black
        End If


    End Sub

    ''' <summary>
    ''' Colors the combo against the loaded index and raises only for a new port text. When the
    ''' selection is cleared, SelectedItem is Nothing, ToString throws, and the empty Catch ends the
    ''' handler with nothing raised.
    ''' </summary>
    Private Sub CmbSerialPortDevice1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbSerialPortDevice1.SelectedIndexChanged
        Try
            If CmbSerialPortDevice1.SelectedItem.ToString <> ComSelectedPort1_Var Then
                If CmbSerialPortDevice1.SelectedIndex <> Init_SerialPort1_ind Then
                    CmbSerialPortDevice1.ForeColor = WarningColor
                Else
                    CmbSerialPortDevice1.ForeColor = Color.Black
                End If
                ComSelectedPort1_Var = CmbSerialPortDevice1.SelectedItem.ToString
                RaiseEvent SerialPort1_SelectedIndexChanged(CmbSerialPortDevice1.SelectedItem.ToString, CmbSerialPortDevice1.SelectedIndex)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub CmbSerialPortDevice2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbSerialPortDevice2.SelectedIndexChanged
        Try
            If CmbSerialPortDevice2.SelectedItem.ToString <> ComSelectedPort2_Var Then
                If CmbSerialPortDevice2.SelectedIndex <> Init_SerialPort2_ind Then
                    CmbSerialPortDevice2.ForeColor = WarningColor
                Else
                    CmbSerialPortDevice2.ForeColor = Color.Black
                End If
                ComSelectedPort2_Var = CmbSerialPortDevice2.SelectedItem.ToString
                RaiseEvent SerialPort2_SelectedIndexChanged(CmbSerialPortDevice2.SelectedItem.ToString, CmbSerialPortDevice2.SelectedIndex)
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Checks the first button in the chosen column whose text contains the search text, ignoring
    ''' case and spaces, and records it as that column's baseline. For example, gas 1 becomes GAS1,
    ''' which also matches a button reading Bench Gas 10, since the test is a substring. All five
    ''' buttons are searched, shown or not; empty text or no match changes nothing.
    ''' </summary>
    Public Sub CheckRdBtn_ByText(ByVal TextToSearch As String, ByVal RdBtnToCheck As RadioBtnType)
        TextToSearch = TextToSearch.ToUpper.Replace(" ", "")
        Dim RdBtnArray() As RadioButton = Nothing

        If RdBtnToCheck = RadioBtnType.RdBtnDevice Then
            RdBtnArray = Me.arrDevice
        ElseIf RdBtnToCheck = RadioBtnType.RdBtnType1Column2 Then
            RdBtnArray = Me.arrType1
        ElseIf RdBtnToCheck = RadioBtnType.RdBtnType2Column3 Then
            RdBtnArray = Me.arrType2
        Else
            Exit Sub
        End If

        If TextToSearch.Equals(String.Empty) Then Exit Sub
        For i As Integer = 0 To RdBtnArray.Length - 1
            Dim TxtOfRdBtn As String = RdBtnArray(i).Text.ToUpper.Replace(" ", "")
            If TxtOfRdBtn.IndexOf(TextToSearch) <> -1 Then
                ' The baseline is set before Checked, so the GetSelectedRdBtn call fired by the
                ' check paints the column black.
                If RdBtnToCheck = RadioBtnType.RdBtnDevice Then
                    Init_Device_ind = i
                ElseIf RdBtnToCheck = RadioBtnType.RdBtnType1Column2 Then
                    Init_Type1Column2_ind = i
                ElseIf RdBtnToCheck = RadioBtnType.RdBtnType2Column3 Then
                    Init_Type2Column3_ind = i
                End If

                RdBtnArray(i).Checked = True
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Every button of a column routes to one handler, which looks up the checked button rather
    ''' than using sender.
    ''' </summary>
    Private Sub RdBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdBtn2.CheckedChanged, RdBtn1.CheckedChanged, RdBtn5.CheckedChanged, RdBtn4.CheckedChanged, RdBtn3.CheckedChanged

        Me.GetSelectedRdBtn(RadioBtnType.RdBtnDevice)
    End Sub

    Private Sub RdBtnColumn2Type1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdBtnColumn2Type5.CheckedChanged, RdBtnColumn2Type4.CheckedChanged, RdBtnColumn2Type3.CheckedChanged, RdBtnColumn2Type2.CheckedChanged, RdBtnColumn2Type1.CheckedChanged

        Me.GetSelectedRdBtn(RadioBtnType.RdBtnType1Column2)
    End Sub

    Private Sub RdBtnColumn3Type1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdBtnColumn3Type5.CheckedChanged, RdBtnColumn3Type4.CheckedChanged, RdBtnColumn3Type3.CheckedChanged, RdBtnColumn3Type2.CheckedChanged, RdBtnColumn3Type1.CheckedChanged
        Me.GetSelectedRdBtn(RadioBtnType.RdBtnType2Column3)
    End Sub
    ''' <summary>
    ''' Finds the first checked button in the column, paints the whole column red when its index
    ''' differs from the baseline and black otherwise, and raises that column's event with the
    ''' 0-based index and text; a column with nothing checked raises nothing.
    ''' </summary>
    Private Sub GetSelectedRdBtn(ByVal RdBtnToCheck As RadioBtnType)
        Dim RdBtnArray() As RadioButton = Nothing

        If RdBtnToCheck = RadioBtnType.RdBtnDevice Then
            RdBtnArray = Me.arrDevice
        ElseIf RdBtnToCheck = RadioBtnType.RdBtnType1Column2 Then
            RdBtnArray = Me.arrType1
        ElseIf RdBtnToCheck = RadioBtnType.RdBtnType2Column3 Then
            RdBtnArray = Me.arrType2
        Else
            Exit Sub
        End If


        For i As Integer = 0 To RdBtnArray.Length - 1
            Dim MyColorText As Drawing.Color
            If RdBtnArray(i).Checked = True Then
                If RdBtnToCheck = RadioBtnType.RdBtnDevice Then
                    'SETTING NEW COLOR
                    If i <> Init_Device_ind Then
                        MyColorText = WarningColor
                    Else

                        MyColorText = Color.Black
                    End If
                    For j As Integer = 0 To RdBtnArray.Length - 1
                        RdBtnArray(j).ForeColor = MyColorText
                    Next
                    RaiseEvent CheckedChange_DeviceColumn1(i, RdBtnArray(i).Text)
                ElseIf RdBtnToCheck = RadioBtnType.RdBtnType1Column2 Then
                    'SETTING NEW COLOR
                    If i <> Init_Type1Column2_ind Then
                        MyColorText = WarningColor
                    Else

                        MyColorText = Color.Black
                    End If
                    For j As Integer = 0 To RdBtnArray.Length - 1
                        RdBtnArray(j).ForeColor = MyColorText
                    Next
                    RaiseEvent CheckedChange_Type1Column2(i, RdBtnArray(i).Text)
                ElseIf RdBtnToCheck = RadioBtnType.RdBtnType2Column3 Then
                    'SETTING NEW COLOR
                    If i <> Init_Type2Column3_ind Then
                        MyColorText = WarningColor
                    Else

                        MyColorText = Color.Black
                    End If
                    For j As Integer = 0 To RdBtnArray.Length - 1
                        RdBtnArray(j).ForeColor = MyColorText
                    Next
                    RaiseEvent CheckedChange_Type2Column3(i, RdBtnArray(i).Text)
                End If
                ' Pushes i past the last index, so the loop stops after the first checked button.
                i = 1000
            End If
        Next
    End Sub

    ''' <summary>
    ''' Case 0 is listed with no action, so 0 leaves the current selection.
    ''' </summary>
    Private Sub SetSelectedRdBtn_Device(ByVal indexDevice As Integer)
        Select Case indexDevice
            Case 0
            Case 1
                RdBtn1.Checked = True
            Case 2
                RdBtn2.Checked = True
            Case 3
                RdBtn3.Checked = True
            Case 4
                RdBtn4.Checked = True
            Case 5
                RdBtn5.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Both buttons share one color, red whenever the demo state differs from the one read from the
    ''' INI file.
    ''' </summary>
    Private Sub RdBtnDemo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdBtnWork.CheckedChanged, RdBtnDemo.CheckedChanged
        If Me.RdBtnDemo.Checked <> Init_IsDemo Then
            Me.RdBtnDemo.ForeColor = WarningColor
            Me.RdBtnWork.ForeColor = WarningColor
        Else
            Me.RdBtnDemo.ForeColor = Color.Black
            Me.RdBtnWork.ForeColor = Color.Black
        End If
    End Sub
    ''' <summary>
    ''' Writes the current choices back. It writes nothing for an uninstalled speed setup, raises
    ''' the special-device event instead of saving when that device is selected, saves the procedure
    ''' to the application INI file, then writes language, demo mode, ports and column values to the
    ''' per-procedure file and reports through ConfigurationSavingStatus.
    ''' </summary>
    Public Sub SaveDeviceConfigurations()
        If ApplicationName_WithoutExt.ToUpper.IndexOf("SPEED") <> -1 AndAlso Me.ConfigureBenchGasUsingVel_Var AndAlso SpeedIsNotInstalled Then
            'NOT SAVED
            Exit Sub
        End If
        Dim AppIni As TTSafeConfigurationFile
        Dim AppXXX As TTSafeConfigurationFile

        If RSESpecialDevice_Var Is Nothing = False Then
            If EntryValue_DeviceSelected_Var = RSESpecialDevice_Var Then
                RaiseEvent ConfigureStargasRSE()
                Exit Sub
            End If
        End If

        ' A failure here does not stop the save: the per-procedure file is still opened, using the
        ' procedure acronym currently held.
        AppIni = GetApplicationIniFile()
        If AppIni Is Nothing Then
        Else
            AppIni.Item(OFFICIALTESTSECTION, TESTPROCEDUREENTRY) = Acron_ApplicationProcedureSelected
            AppIni.WriteToFileAndClose()
        End If


        AppXXX = GetApplicationXXXiniFile()
        ' Without the per-procedure file nothing more is written, and the status says not to
        ' recreate it.
        If AppXXX Is Nothing Then
            RaiseEvent ConfigurationSavingStatus(Me, False, Me.DONT_RECREATE_CFGFILE)
            Exit Sub
        End If


        Dim strAfterSaved As String
        Dim ExistErrorOrAlert As Boolean = False
        ' Each entry is read before it is written; if that read leaves errors or warnings on the
        ' file, ExistErrorOrAlert is set and the whole save is abandoned below.
        strAfterSaved = AppXXX.Item(LANGUAGESECTION, PROGRAMLANGUAGEENTRY)
        If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
        ' The single language acronym goes into both ProgramLanguage and PrintLanguage.
        AppXXX.Item(LANGUAGESECTION, PROGRAMLANGUAGEENTRY) = Acron_ApplicationLanguageSelected
        strAfterSaved = AppXXX.Item(LANGUAGESECTION, PRINTLANGUAGEENTRY)
        If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
        AppXXX.Item(LANGUAGESECTION, PRINTLANGUAGEENTRY) = Acron_ApplicationLanguageSelected
        strAfterSaved = AppXXX.Item(WORKMODESECTION, DEMOENTRY)
        If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
        If RdBtnDemo.Checked = True Then
            AppXXX.Item(WORKMODESECTION, DEMOENTRY) = "Y"
        Else
            AppXXX.Item(WORKMODESECTION, DEMOENTRY) = "N"
        End If

        If FirstSerialPortEnable_Var = True Then
            strAfterSaved = AppXXX.Item(SECTION_FOR_COM1, COM1)
            If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
            ' The INI holds only the port number; for example, "COM12" is stored as "12". With no
            ' port chosen, as on a machine without serial ports, the stored port is kept.
            If CmbSerialPortDevice1.SelectedItem IsNot Nothing Then AppXXX.Item(SECTION_FOR_COM1, COM1) = CmbSerialPortDevice1.SelectedItem.ToString.Replace("COM", "")
        End If

        ' Unlike the first port, the second port is written only if its section exists and already
        ' lists the entry.
        If ActiveSecondSerialPort AndAlso AppXXX.ContainsKey(SECTION_FOR_COM2) AndAlso AppXXX.Item(SECTION_FOR_COM2).Contains(COM2) = True Then
            strAfterSaved = AppXXX.Item(SECTION_FOR_COM2, COM2)
            If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
            If CmbSerialPortDevice2.SelectedItem IsNot Nothing Then AppXXX.Item(SECTION_FOR_COM2, COM2) = CmbSerialPortDevice2.SelectedItem.ToString.Replace("COM", "")
        End If

        If NumOfDevices > 0 Then
            ' HEADLIGHT and BRAKES applications never write the device entry.
            If Me.ApplicationName_WithoutExt.ToUpper.IndexOf("HEADLIGHT") = -1 AndAlso Me.ApplicationName_WithoutExt.ToUpper.IndexOf("BRAKES") = -1 Then
                strAfterSaved = AppXXX.Item(SectionName_DeviceConfigured, EntryName_DeviceConfigured)
                If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
                AppXXX.Item(SectionName_DeviceConfigured, EntryName_DeviceConfigured) = EntryValue_DeviceSelected_Var

            End If
        End If
        Dim value_Type2 As String
        If NumOfRadioButtonColumn2 > 0 Then
            ' For BPVAutomatic, the companion BPVManualIsTT entry gets Y or N from IsManualTT,
            ' whatever value the column itself holds.
            If EntryName_TypeColumn2Configured_Var = "BPVAutomatic" Then
                If Me.IsManualTT_Var = False Then
                    value_Type2 = "N"
                Else
                    value_Type2 = "Y"
                End If
                strAfterSaved = AppXXX.Item(SectionName_TypeColumn2Configured_Var, ENTRY_BENCH_MANUAL_TT)
                If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
                AppXXX.Item(SectionName_TypeColumn2Configured_Var, ENTRY_BENCH_MANUAL_TT) = value_Type2
            End If
            ' BRAKES applications keep the column-two entry unchanged.
            If ApplicationName_WithoutExt.ToUpper.IndexOf("BRAKES") = -1 Then
                strAfterSaved = AppXXX.Item(SectionName_TypeColumn2Configured, EntryName_TypeColumn2Configured)

                If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
                AppXXX.Item(SectionName_TypeColumn2Configured, EntryName_TypeColumn2Configured) = EntryValue_TypeColumn2Selected

            End If
        End If

        If NumOfRadioButtonColumn3 > 0 Then
            strAfterSaved = AppXXX.Item(SectionName_TypeColumn3Configured, EntryName_TypeColumn3Configured)

            If AppXXX.ContainsErrorsOrWarnings Then ExistErrorOrAlert = True
            AppXXX.Item(SectionName_TypeColumn3Configured, EntryName_TypeColumn3Configured) = EntryValue_TypeColumn3Selected
        End If

        ' When any pre-read failed, nothing is written: the status asks for the file to be
        ' recreated, the first error is shown and the file is closed unchanged.
        If ExistErrorOrAlert Then
            'RECREATE APPXXX FILE
            RaiseEvent ConfigurationSavingStatus(Me, False, RECREATE_CFGFILE)
            SetTextByError(ErrorCodeTTDevice.NONE, AppXXX.ErrorsList(0).ErrorCode.ToString)

            AppXXX.CloseFile()
            Exit Sub
        End If
        ' The success flag reflects the errors left on the file after writing.
        AppXXX.WriteToFile()
        If AppXXX.ContainsErrorsOrWarnings Then
            RaiseEvent ConfigurationSavingStatus(Me, False, DONT_RECREATE_CFGFILE)
        Else
            RaiseEvent ConfigurationSavingStatus(Me, True, DONT_RECREATE_CFGFILE)
        End If
        AppXXX.CloseFile()
    End Sub

    ''' <summary>
    ''' Works out which password a save needs by comparing the current choices with the loaded
    ''' baselines. A procedure change gives the second level; for GAS or SPEED applications a device
    ''' change gives the second level (GAS) or the first level (SPEED), with GAS winning when the
    ''' name contains both. A demo or work change counts only when nothing else set a level, giving
    ''' the first level. Language and port changes never raise it.
    ''' </summary>
    Public Sub CalculatePasswordLevel()
        PasswordLevel_Var = LEVEL_PASSWORD.NO_PWD
        If CmbProcedure.SelectedIndex <> Init_Procedure_ind Then
            PasswordLevel_Var = LEVEL_PASSWORD.PWD_SECOND_LEVEL
        End If
        If ApplicationName_WithoutExt.ToUpper.IndexOf("GAS") <> -1 OrElse _
        ApplicationName_WithoutExt.ToUpper.IndexOf("SPEED") <> -1 Then
            Dim RdBtnArray() As RadioButton = Nothing
            RdBtnArray = Me.arrDevice
            For i As Integer = 0 To RdBtnArray.Length - 1

                If RdBtnArray(i).Checked Then
                    If i <> Init_Device_ind Then
                        If ApplicationName_WithoutExt.ToUpper.IndexOf("GAS") <> -1 Then
                            PasswordLevel_Var = LEVEL_PASSWORD.PWD_SECOND_LEVEL
                            Exit For
                        ElseIf ApplicationName_WithoutExt.ToUpper.IndexOf("SPEED") <> -1 Then
                            PasswordLevel_Var = LEVEL_PASSWORD.PWD_FIRST_LEVEL
                            Exit For
                        End If
                    End If

                End If
            Next
        End If

        ' For example, GasAnalyzer with the device moved from index 0 to 2 ends at
        ' PWD_SECOND_LEVEL (1), and a demo change is then ignored.
        If PasswordLevel_Var <> LEVEL_PASSWORD.NO_PWD Then Exit Sub
        If RdBtnDemo.Checked <> Init_IsDemo Then
            PasswordLevel_Var = LEVEL_PASSWORD.PWD_FIRST_LEVEL
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' The level is computed before BtnSaveCfg_Click is raised, so its handlers can read
    ''' PasswordLevel; the click itself writes nothing, and saving happens only when
    ''' SaveDeviceConfigurations is called.
    ''' </summary>
    Private Sub BtnSaveDeviceCfg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSaveDeviceCfg.Click
        Me.CalculatePasswordLevel()
        RaiseEvent BtnSaveCfg_Click(Me, e)
    End Sub
    ''' <summary>
    ''' Goes through the same Click handler, so the password level is recomputed as for a user
    ''' click.
    ''' </summary>
    Public Sub PerformClick_SaveConfig()
        Me.BtnSaveDeviceCfg.PerformClick()
    End Sub


    Private Sub BtnSaveDeviceCfg_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSaveDeviceCfg.GotFocus
        Me.BtnSaveDeviceCfg.BackColor = Color.LightCyan
    End Sub

    Private Sub BtnSaveDeviceCfg_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSaveDeviceCfg.LostFocus
        ' Restores the color captured in the constructor.
        Me.BtnSaveDeviceCfg.BackColor = Me.BtnSaveDeviceCfg_BackColor
    End Sub

    ''' <summary>
    ''' Clicking the empty area of the control hands focus to its parent.
    ''' </summary>
    Private Sub TTDeviceConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Me.Parent.Select()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' NumOfDevices = 0 can run before the button arrays exist because a count of 0 only hides
    ''' PanelDevices and never touches arrDevice. The panel location and button color are captured
    ''' here, before any property can change them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.NumOfDevices = 0
        Me.LocationOfPanelDemoWork = Me.PanelDemoWork.Location
        Me.BtnSaveDeviceCfg_BackColor = Me.BtnSaveDeviceCfg.BackColor
        Me.FirstSerialPortEnable = True

        Me.arrDevice = New System.Windows.Forms.RadioButton() {Me.RdBtn1, Me.RdBtn2, Me.RdBtn3, Me.RdBtn4, Me.RdBtn5}
        Me.arrType1 = New System.Windows.Forms.RadioButton() {Me.RdBtnColumn2Type1, Me.RdBtnColumn2Type2, Me.RdBtnColumn2Type3, Me.RdBtnColumn2Type4, Me.RdBtnColumn2Type5}
        Me.arrType2 = New System.Windows.Forms.RadioButton() {Me.RdBtnColumn3Type1, Me.RdBtnColumn3Type2, Me.RdBtnColumn3Type3, Me.RdBtnColumn3Type4, Me.RdBtnColumn3Type5}
    End Sub


End Class
End Namespace
