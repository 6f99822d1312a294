' Reads and validates MCTC files with the .acc, .ac2, .pre or .pr2 extension on top of TTMCTCFile.
' Each constructor derives MCTCType from the extension and then resolves a check-file path from
' it. ReadFromFile loads the data, checks the lane, loads or defers the check file and verifies
' against it. ConvertPreIntoAcc copies the data into a new result file, adds empty entries taken
' from a matching check file, stamps the date, time and operator, writes it and deletes the
' source. The fuel helpers compare or swap the two DatiLibrettoVeicolo fuel entries against a
' caller's list of allowed pairs. Failures are collected through AddErrorToList rather than
' thrown, so callers must test ContainsErrorsOrWarnings after each call.
Imports System.IO
Imports System.Collections.Specialized
Imports JalbeTra.CyreZo

Namespace CyreZo
''' <summary>
''' VehicleTypeVar is protected and never assigned here, so VehicleType returns whatever a subclass
''' stores, typically from SelectVehicleType.
''' </summary>
<CLSCompliant(True)> Public MustInherit Class TTAccPreFile
    Inherits TTMCTCFile

#Region " Private Elements "

#Region " Private Variables "

    ''' <summary>
    ''' The file-name part may hold an "*"; ReadFromFile then skips loading the check file, and
    ''' ConvertPreIntoAcc replaces the asterisk with a letter chosen by vehicle type.
    ''' </summary>
    Private FullPath_CheckFileVar As String
    ''' <summary>
    ''' Compared as an exact string with Prenotazione/Linea; constructors without a lane leave it
    ''' unset, but they also clear isLaneCheckNecessary, so it is never read then.
    ''' </summary>
    Private NumberLaneVar As String
	Protected VehicleTypeVar As TTVehicle.enVehicleType
    ''' <summary>
    ''' True only for the two constructors that take a lane number.
    ''' </summary>
    Private isLaneCheckNecessary As Boolean
    ''' <summary>
    ''' Stays NONE (0) when the extension matches none of the four constants.
    ''' </summary>
    Private MCTCTypeVar As enAccPreMCTCType

#End Region

#Region " Private Constants "

	Private Const PRENOTAZIONE As String = "Prenotazione"
	Private Const LINEA As String = "Linea"

	Private Const DATILIBRETTOVEICOLO As String = "DatiLibrettoVeicolo"
	Private Const DATAACCETTAZIONE As String = "DataAccettazione"

	Private Const ALIMENTAZIONE_1 As String = "Alimentazione_1"
	Private Const ALIMENTAZIONE_2 As String = "Alimentazione_2"

	Private Const ORAINIZIOCONTROLLI As String = "OraInizioControlli"
	Private Const OPERATORE As String = "Operatore"

	Private Const ESITOCOMPLESSIVO As String = "EsitoComplessivo"

	Private Const VIS_IDENTIFICAZIONEVEICOLO As String = "Vis_IdentificazioneVeicolo"

	Private Const DESCRIZIONEVEICOLO As String = "DescrizioneVeicolo"
	''' <summary>
	''' Matched with exact, case-sensitive equality against DescrizioneVeicolo.
	''' </summary>
	Private Const AUTOBUS As String = "AUTOBUS"

	Private Const VIS_CTRLSUPPLBUS As String = "Vis_CtrlSupplBus"
	Private Const PROVAGIOCHI As String = "ProvaGiochi"

    ''' <summary>
    ''' SelectRigthFileType compares these case-insensitively; ConvertPreIntoAcc lower-cases the
    ''' destination extension before comparing it with ACC.
    ''' </summary>
    Private Const ACC As String = ".acc"
    Private Const AC2 As String = ".ac2"
    Private Const PRE As String = ".pre"
    Private Const PR2 As String = ".pr2"

#End Region

#End Region

#Region " Public Constants "

    ''' <summary>
    ''' Fuel names used to build TipiCarburante pairs; NESSUNA stands in for a missing second fuel.
    ''' </summary>
    Public Const BENZINA As String = "BENZINA"
    Public Const BENZINA_86 As String = "BENZINA<86"
    Public Const BENZINACAT As String = "BENZINA CAT"
    Public Const BENZINANOCAT As String = "BENZINA NO CAT"
    Public Const METANO As String = "METANO"
    Public Const GPL As String = "GPL"
    Public Const DIESEL As String = "DIESEL"
    Public Const DIESELASPCORR As String = "DIESEL ASPIRATO CON CORRETTORE"
    Public Const DIESELASPNOCORR As String = "DIESEL ASPIRATO SENZA CORRETTORE"
    Public Const DIESELTURBO As String = "DIESEL TURBO COMPRESSO"
    Public Const ELETTRICO As String = "ELETTRICO"
    Public Const MISCELA As String = "MISCELA"
    Public Const NESSUNA As String = "NESSUNA"

#End Region

#Region " Public Types "

    ''' <summary>
    ''' A pair of fuel names; both fields are compared with ordinal, case-sensitive String.Equals.
    ''' </summary>
    Public Structure TipiCarburante
        Public Carbur1 As String
        Public Carbur2 As String
    End Structure

    Public Enum enAccPreMCTCType As Integer
        NONE = 0
        ACC_MCTC_1 = 1
        ACC_MCTC_2 = 2
        PRE_MCTC_1 = 3
        PRE_MCTC_2 = 4
    End Enum

#End Region

    ''' <summary>
    ''' ReadFromFile calls this only when the check-file name holds a wildcard.
    ''' </summary>
    Protected MustOverride Sub SelectVehicleType()

    Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String, _
    ByVal NumberLane As String)
        MyBase.New(FileName)

        ' The base constructor sets FileName before this reads its extension, and MCTCType must be
        ' set before SelectRightCheckFile uses it on the next line.
        Me.SelectRigthFileType()

        Me.FullPath_CheckFileVar = Utilities.SelectRightCheckFile(CheckFileDir, Me.MCTCType)
        Me.NumberLaneVar = NumberLane

        Me.isLaneCheckNecessary = True
    End Sub

    Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String, _
    ByVal NumberLane As String, ByVal MctcIniFile As String)
        MyBase.New(FileName)

        Me.SelectRigthFileType()

        Me.FullPath_CheckFileVar = Utilities.SelectRightCheckFile(CheckFileDir, Me.MCTCType)
        Me.NumberLaneVar = NumberLane

        Me.FileMCTCName = MctcIniFile

        Me.isLaneCheckNecessary = True
    End Sub

    Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String)
        MyBase.New(FileName)

        Me.SelectRigthFileType()

        Me.FullPath_CheckFileVar = Utilities.SelectRightCheckFile(CheckFileDir, Me.MCTCType)

        Me.isLaneCheckNecessary = False
    End Sub

    ''' <summary>
    ''' Delegates to the two-argument constructor, so no lane check is done, then sets FileMCTCName.
    ''' </summary>
    Protected Sub New(ByVal FileName As String, ByVal CheckfileDir As String, _
    ByVal MctcIniFile As String, ByVal NoCheckLane As Boolean)
        Me.New(FileName, CheckfileDir)

        Me.FileMCTCName = MctcIniFile
    End Sub

    ''' <summary>
    ''' Stops at the first failure; each step returns after adding one error, and the check file is
    ''' closed on every path that opened it.
    ''' </summary>
    Protected Overloads Sub ReadFromFile()
		Me.ReadFromFile(True)
		If (Me.ContainsErrorsOrWarnings) Then Return

		If (Me.isLaneCheckNecessary) Then
			' An empty lane number is an error on its own, before Linea is read.
			If (Me.NumberLaneVar.Length = 0) Then
				Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_NUMBER_LANE, TTErrorClass.enErrorType.ERROR_TYPE)
				Return
			End If

			Dim tmp As String = Me.Item(PRENOTAZIONE, LINEA)
			' An error reading Linea or an empty value fails for any type; a different lane fails
			' only for .ac2/.pr2, and "0" always passes. Example: lane "3" with Linea "5" fails
			' for .ac2 but is accepted for .acc.
			If (Me.ContainsErrorsOrWarnings OrElse tmp.Length = 0 OrElse (Not String.Equals(Me.NumberLaneVar, tmp) And (Not String.Equals("0", tmp)) And (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_2 Or Me.MCTCType = enAccPreMCTCType.PRE_MCTC_2))) Then
				Me.AddErrorToList(PRENOTAZIONE, LINEA, -1, TTErrorClass.enErrorCode.ERR_NUMBER_LANE, TTErrorClass.enErrorType.ERROR_TYPE)
				Return
			End If
		End If

		' Empty check path is reported with an empty detail; a path without an extension is
		' reported with its full path.
		If (Me.FullPath_CheckFileVar.Length = 0) Then
			Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_CHECK_NAME, TTErrorClass.enErrorType.ERROR_TYPE, String.Empty)
			Return
		End If

		If (Not IO.Path.HasExtension(Me.FullPath_CheckFile)) Then
			Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_CHECK_NAME, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(Me.FullPath_CheckFile))
			Return
		End If

		' No asterisk in the name means the check file is known now: open it, then read it. Only
		' the first error of the check file is copied, with its section, entry and line.
		If (IO.Path.GetFileNameWithoutExtension(Me.FullPath_CheckFile).IndexOf("*"c) = -1) Then
			Me.CheckFile = New TTConfigurationFile(Me.FullPath_CheckFile)
			If (Me.CheckFile.ContainsErrorsOrWarnings) Then
				Me.AddErrorToList(Me.CheckFile.ErrorsList.Item(0).SectionName, Me.CheckFile.ErrorsList.Item(0).EntryName, Me.CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(Me.CheckFile.FileName))
				Me.CheckFile.CloseFile()
				Return
			End If

			Me.CheckFile.ReadFromFile()
			If (Me.CheckFile.ContainsErrorsOrWarnings) Then
				Me.AddErrorToList(Me.CheckFile.ErrorsList.Item(0).SectionName, Me.CheckFile.ErrorsList.Item(0).EntryName, Me.CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, IO.Path.GetFullPath(Me.CheckFile.FileName))
				Me.CheckFile.CloseFile()
				Return
			End If
		ElseIf (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_1 Or Me.MCTCType = enAccPreMCTCType.PRE_MCTC_1) Then
			Me.SelectVehicleType()
		ElseIf (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_2 Or Me.MCTCType = enAccPreMCTCType.PRE_MCTC_2) Then
			Me.SelectVehicleType()
		End If

		If (Not Me.CheckFile Is Nothing AndAlso (Not Me.ContainsErrorsOrWarnings)) Then
            Dim MCTCTypeTmp As TTMCTCFile.enMctcType
            Dim MCTC_2 As Boolean

            ' ACC_MCTC_1 and PRE_MCTC_1 map to MCTC_NET_1; every other value, NONE included, maps
            ' to MCTC_NET_2.
            If (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_1 Or Me.MCTCType = enAccPreMCTCType.PRE_MCTC_1) Then
                MCTC_2 = False
                MCTCTypeTmp = enMctcType.MCTC_NET_1
            Else
                MCTC_2 = True
                MCTCTypeTmp = enMctcType.MCTC_NET_2
            End If

            Me.VerifyFileWithModel(MCTC_2, MCTCTypeTmp)

			Me.CheckFile.CloseFile()
		End If

		If (Me.ContainsErrorsOrWarnings) Then Return
	End Sub

	Protected Sub CloseFile()
		MyBase.CloseFile()
    End Sub

    ''' <summary>
    ''' Writes first, then closes; reversing the order would write after the file is closed.
    ''' </summary>
    Protected Sub WriteToFileAndClose()
        Me.WriteToFile()
        Me.CloseFile()
    End Sub

    ''' <summary>
    ''' A missing file is not an error; a SystemException from Delete becomes ERR_DELETE_ACC_FILE.
    ''' </summary>
    Protected Sub DeleteFile()
        If (File.Exists(FileName)) Then
            Try
                File.Delete(FileName)
            Catch ex As SystemException
                Me.AddErrorToList(TTErrorClass.enErrorCode.ERR_DELETE_ACC_FILE, TTErrorClass.enErrorType.ERROR_TYPE)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies this file into a new result file at DestFullPath, then deletes this file; an empty
    ''' ExaminerName or OraInizioControlliValue means "not supplied".
    ''' </summary>
    Protected Sub ConvertPreIntoAcc(ByVal DestFullPath As String, ByVal VehicType As TTVehicle.enVehicleType, Optional ByVal ExaminerName As String = "", Optional ByVal OraInizioControlliValue As String = "")
        Dim ResultFile As TTResultFile = New TTResultFile(DestFullPath)

        Dim SecList As StringCollection
        Dim EntrList As StringCollection
        Dim k As String

        ' Only ".acc", in any case, gives TTResult1File. Every other extension gives
        ' TTResult2File. The check files are named in lower case.
        Dim DestExtension As String = System.IO.Path.GetExtension(DestFullPath).ToLower()
        If (DestExtension = ACC) Then
            ResultFile = New TTResult1File(DestFullPath)
        Else
            ResultFile = New TTResult2File(DestFullPath)
        End If

        ' Every section and entry of the source is copied as is, before the check-file entries are
        ' added.
        For Each Section As String In Me.GetSections
            For Each Entry As String In (Me.GetEntries(Section))
                ResultFile.Item(Section, Entry) = Me.Item(Section, Entry)
            Next
        Next

        ' The check file keeps its path but takes the destination extension, and the asterisk
        ' becomes a letter by vehicle type. Example: check path "x*.pre", destination ".acc",
        ' LIGHT_VEHICLE gives "xa.acc".
        Dim CheckFileDir As String = System.IO.Path.ChangeExtension(Me.FullPath_CheckFile, DestExtension)
        If (Me.VehicleType = TTVehicle.enVehicleType.LIGHT_VEHICLE) Then
            CheckFileDir = CheckFileDir.Replace("*", "a")
        ElseIf (Me.VehicleType = TTVehicle.enVehicleType.MOTORBIKE) Then
            CheckFileDir = CheckFileDir.Replace("*", "m")
        ElseIf (Me.VehicleType = TTVehicle.enVehicleType.HEAVY_VEHICLE) Then
            CheckFileDir = CheckFileDir.Replace("*", "p")
        End If

        Dim ChkFile As TTConfigurationFile
        ChkFile = New TTConfigurationFile(CheckFileDir)
        ' If the check file cannot be opened or read, ERROR_CREATING_ACC is added and nothing is
        ' written or deleted.
        If (ChkFile.ContainsErrorsOrWarnings) Then
            Me.AddErrorToList(TTErrorClass.enErrorCode.ERROR_CREATING_ACC, TTErrorClass.enErrorType.ERROR_TYPE)
            ChkFile.CloseFile()
            Return
        End If
        ChkFile.ReadFromFile()
        If (ChkFile.ContainsErrorsOrWarnings) Then
            Me.AddErrorToList(TTErrorClass.enErrorCode.ERROR_CREATING_ACC, TTErrorClass.enErrorType.ERROR_TYPE)
            ChkFile.CloseFile()
            Return
        End If

        SecList = ChkFile.GetSections()
        For Each sec As String In SecList
            ' Only sections starting with "Vis_", "EsitoComplessivo" or "ProvaGiochi" contribute
            ' entries, each added with an empty value.
            If ((Not sec.StartsWith("Vis_")) AndAlso (Not sec.StartsWith(Me.ESITOCOMPLESSIVO)) AndAlso (Not sec.StartsWith(Me.PROVAGIOCHI))) Then Continue For

            EntrList = ChkFile.GetEntries(sec)

            For Each k In EntrList
                ResultFile.Add(sec, k, String.Empty)
            Next
        Next

        ' Buses get the Vis_CtrlSupplBus entries, only when DescrizioneVeicolo is exactly
        ' "AUTOBUS" and the check file has that section.
        If (Me.VehicleType = TTVehicle.enVehicleType.HEAVY_VEHICLE) Then
            If (Me.Item(DATILIBRETTOVEICOLO, Me.DESCRIZIONEVEICOLO) = Me.AUTOBUS AndAlso SecList.Contains(Me.VIS_CTRLSUPPLBUS) = True) Then
                EntrList = ChkFile.GetEntries(Me.VIS_CTRLSUPPLBUS)
                For Each k In EntrList
                    ResultFile.Add(Me.VIS_CTRLSUPPLBUS, k, String.Empty)
                Next
            End If
        End If
        ChkFile.CloseFile()

        ' DataAccettazione is filled with today's date in ddMMyyyy only when the source has that
        ' entry and the copied value is empty.
        If (ResultFile.ContainsKey(Me.PRENOTAZIONE) AndAlso Me.Item(Me.PRENOTAZIONE).Contains(Me.DATAACCETTAZIONE) AndAlso ResultFile.Item(Me.PRENOTAZIONE, Me.DATAACCETTAZIONE) = String.Empty) Then
            ResultFile.Item(Me.PRENOTAZIONE, Me.DATAACCETTAZIONE) = Date.Today.ToString("ddMMyyyy")
        End If

        If (ResultFile.ContainsKey(Me.VIS_IDENTIFICAZIONEVEICOLO)) Then
            If (ResultFile.Item(Me.VIS_IDENTIFICAZIONEVEICOLO).Contains(Me.ORAINIZIOCONTROLLI)) Then
                ' Without a supplied value the current time is used as HHmmss on a 24-hour clock;
                ' e.g. 9:05:07 gives "090507".
                If OraInizioControlliValue.Equals(String.Empty) Then
                    Dim CurrentTime As Date = Now
                    Dim tmp As String = CurrentTime.Hour.ToString("00")
                    tmp += CurrentTime.Minute.ToString("00")
                    tmp += CurrentTime.Second.ToString("00")

                    OraInizioControlliValue = tmp
                End If
                ResultFile.Item(Me.VIS_IDENTIFICAZIONEVEICOLO, Me.ORAINIZIOCONTROLLI) = OraInizioControlliValue
            End If
        End If

        ' Operatore is set only when a name is given; otherwise the copied value stays.
        If (ExaminerName.Length <> 0) Then
            ResultFile.Item(Me.VIS_IDENTIFICAZIONEVEICOLO, Me.OPERATORE) = ExaminerName
        End If

        ResultFile.WriteToFile()

        ' Only the first error is inspected: with one of these four codes the source is kept; with
        ' any other error, or none, the source file is still deleted.
        If (ResultFile.ErrorsList.Count <> 0) Then
            If (ResultFile.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.ERR_HASP_NOT_FOUND OrElse _
            ResultFile.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_CODE_FORMAT OrElse _
            ResultFile.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.ERR_PUBL_KEY_FILE_NOT_FOUND OrElse _
            ResultFile.ErrorsList.Item(0).ErrorCode = TTErrorClass.enErrorCode.ERR_PUBL_PRIV_KEY_FILE_NOT_FOUND) Then
                ResultFile.CloseFile()
                Return
            End If
        End If

        ResultFile.CloseFile()
        Me.DeleteFile()
    End Sub

    ''' <summary>
    ''' Builds the file's fuel pair and returns it as a two-item collection (first fuel, second
    ''' fuel) if any pair in FuelList matches; returns Nothing when none matches or FuelList is
    ''' empty.
    ''' </summary>
    Protected Function IsFuelAcceptable(ByVal FuelList() As TipiCarburante) As StringCollection
        Dim Fuel As TipiCarburante

        Fuel.Carbur1 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_1)
        ' The second fuel is read for .ac2/.pr2 files and for non-motorbikes; only a motorbike in
        ' any other type gets NESSUNA.
        If (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_2 OrElse Me.MCTCType = enAccPreMCTCType.PRE_MCTC_2) Then
            Fuel.Carbur2 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_2)
        ElseIf (Me.VehicleType <> TTVehicle.enVehicleType.MOTORBIKE) Then
            Fuel.Carbur2 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_2)
        Else
            Fuel.Carbur2 = NESSUNA
        End If

        For i As Integer = 0 To FuelList.Length - 1
            If (FuelList(i).Carbur1.Equals(Fuel.Carbur1) AndAlso FuelList(i).Carbur2.Equals(Fuel.Carbur2)) Then
                Dim Result As StringCollection = New StringCollection
                Result.Add(Fuel.Carbur1)
                Result.Add(Fuel.Carbur2)
                Return Result
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' For a motorbike in .acc/.pre returns (first fuel, "") and changes nothing. Otherwise it
    ''' swaps the two fuel entries, writes the file and returns the new order. Example: BENZINA/GPL
    ''' becomes GPL/BENZINA on disk and in the result.
    ''' </summary>
    Protected Function InvertFuel() As StringCollection
        Dim Fuel1 As String
        Dim Fuel2 As String
        Dim Result As StringCollection

        If (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_1 OrElse Me.MCTCType = enAccPreMCTCType.PRE_MCTC_1) Then
            If (Me.VehicleType = TTVehicle.enVehicleType.MOTORBIKE) Then
                Dim SingleFuel As StringCollection = New StringCollection
                SingleFuel.Add(Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_1))
                SingleFuel.Add("")
                Return SingleFuel
            End If
        End If

        Fuel1 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_1)
        Fuel2 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_2)

        Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_1) = Fuel2
        Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_2) = Fuel1

        Me.WriteToFile()

        Result = New StringCollection
        Result.Add(Fuel2)
        Result.Add(Fuel1)
        Return Result
    End Function

#Region " Properties "

    Public ReadOnly Property VehicleType() As TTVehicle.enVehicleType
        Get
            Return Me.VehicleTypeVar
        End Get
    End Property

    Protected Property FullPath_CheckFile() As String
        Get
            Return Me.FullPath_CheckFileVar
        End Get
        Set(ByVal Value As String)
            Me.FullPath_CheckFileVar = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this after construction does not re-resolve the check-file path, which the
    ''' constructors derived from the value by extension.
    ''' </summary>
    Public Property MCTCType() As enAccPreMCTCType
        Get
            Return Me.MCTCTypeVar
        End Get
        Set(ByVal Value As enAccPreMCTCType)
            Me.MCTCTypeVar = Value
        End Set
    End Property

    ''' <summary>
    ''' True when the swapped pair (second fuel, first fuel) appears in FuelList; always False for a
    ''' motorbike in .acc/.pre. Example: file BENZINA/METANO needs the pair METANO/BENZINA in the
    ''' list.
    ''' </summary>
    Public ReadOnly Property CanInvertFuels(ByVal FuelList() As TipiCarburante) As Boolean
        Get
            If (Me.MCTCType = enAccPreMCTCType.ACC_MCTC_1 OrElse Me.MCTCType = enAccPreMCTCType.PRE_MCTC_1) Then
                If (Me.VehicleType = TTVehicle.enVehicleType.MOTORBIKE) Then
                    Return False
                End If
            End If

            Dim Fuel As TipiCarburante
            ' When ContainsEntry returns Nothing for Alimentazione_2, NESSUNA is used as the first
            ' fuel of the swapped pair.
            If (Not Me.ContainsEntry(ALIMENTAZIONE_2) Is Nothing) Then
                Fuel.Carbur1 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_2)
            Else
                Fuel.Carbur1 = NESSUNA
            End If
            Fuel.Carbur2 = Me.Item(DATILIBRETTOVEICOLO, ALIMENTAZIONE_1)

            For i As Integer = 0 To FuelList.Length - 1
                If (FuelList(i).Carbur1.Equals(Fuel.Carbur1) AndAlso FuelList(i).Carbur2.Equals(Fuel.Carbur2)) Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Case-insensitive match, so ".ACC" and ".acc" both give ACC_MCTC_1; any other extension
    ''' leaves MCTCTypeVar unchanged.
    ''' </summary>
    Private Sub SelectRigthFileType()
        Dim Extension As String = System.IO.Path.GetExtension(Me.FileName)

        If (String.Equals(Extension, ACC, StringComparison.OrdinalIgnoreCase)) Then
            Me.MCTCTypeVar = enAccPreMCTCType.ACC_MCTC_1
        ElseIf (String.Equals(Extension, AC2, StringComparison.OrdinalIgnoreCase)) Then
            Me.MCTCTypeVar = enAccPreMCTCType.ACC_MCTC_2
        ElseIf (String.Equals(Extension, PRE, StringComparison.OrdinalIgnoreCase)) Then
            Me.MCTCTypeVar = enAccPreMCTCType.PRE_MCTC_1
        ElseIf (String.Equals(Extension, PR2, StringComparison.OrdinalIgnoreCase)) Then
            Me.MCTCTypeVar = enAccPreMCTCType.PRE_MCTC_2
        End If
    End Sub

End Class
End Namespace
