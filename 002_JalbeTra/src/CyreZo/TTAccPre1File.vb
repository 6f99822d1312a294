' Loads a record file after checking its extension against its MCTC type, then decides whether the
' vehicle is light, heavy or a motorbike. It decides by matching the record's fields against
' dash-separated lists held in category-specific check files. The chosen category selects which
' shared table of fuel pairs drives fuel acceptance and inversion. Reading, conversion, closing
' and writing are delegated to TTAccPreFile; this class adds the extension check, the
' classification and the fuel tables. LoadCorrectFuel must run before IsFuelAcceptable or
' CanInvertFuels, or both see empty tables. Problems are appended to ErrorsList and the method
' returns early.
Imports JalbeTra.TTConfigurationClass_Lib

Namespace CyreZo
    ''' <summary>
    ''' Both constructors are Protected and the class is MustInherit, so only derived classes create
    ''' instances.
    ''' </summary>
    <CLSCompliant(True)> Public MustInherit Class TTAccPre1File
        Inherits TTAccPreFile

#Region "Costants"
        ''' <summary>
        ''' Extension handed to VerifyExtensionFile; ReadFromFile picks it from MCTCType.
        ''' </summary>
        Private Const ACC As String = ".ACC"
        Private Const PRE As String = ".PRE"

        ''' <summary>
        ''' Section and entry names used both in the record (DatiLibrettoVeicolo section) and in the
        ''' check files (PredefinedValues section), so TIPOVEICOLO and DESCRIZIONEVEICOLO serve both
        ''' lookups.
        ''' </summary>
        Private Const PREDEFINEDVALUES As String = "PredefinedValues"
        Private Const DESCRIZIONEVEICOLO As String = "DescrizioneVeicolo"
        Private Const DATILIBRETTOVEICOLO As String = "DatiLibrettoVeicolo"
        Private Const TIPOVEICOLO As String = "TipoVeicolo"

        ''' <summary>
        ''' Compared exactly and case-sensitively with the record's TipoVeicolo; a match forces
        ''' HEAVY_VEHICLE without any model matching.
        ''' </summary>
        Private Const PESANTE As String = "PESANTE"

#End Region

        ''' <summary>
        ''' Shared by every instance and empty until LoadCorrectFuel fills them; before that call,
        ''' the fuel checks receive empty arrays.
        ''' </summary>
        Private Shared FuelOkListMoto As TipiCarburante() = {}  'lista dei carburanti che possono essere invertiti
        Private Shared FuelOkListAuto As TipiCarburante() = {} 'lista dei carburanti  che possono essere invertiti
#Region "Constructors"
        ''' <summary>
        ''' Both constructors only forward their arguments; the second overload leaves out
        ''' NumberLane.
        ''' </summary>
        Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String, ByVal NumberLane As String)
            MyBase.New(FileName, CheckFileDir, NumberLane)
        End Sub

        Protected Sub New(ByVal FileName As String, ByVal CheckFileDir As String)
            MyBase.New(FileName, CheckFileDir)
        End Sub


#End Region

#Region "Public Function"
        Public Sub ReadFromFile()
            Dim StrReadFile As String = String.Empty
            ' Starting from an empty list matters because later checks such as
            ' ContainsErrorsOrWarnings in SelectVehicleType look at the whole list, so stale
            ' entries would make them fail.
            ErrorsList.Clear()

            ' Only the two MCTC_1 types choose an extension.
            Select Case MCTCType
                Case enAccPreMCTCType.ACC_MCTC_1
                    StrReadFile = ACC
                Case enAccPreMCTCType.PRE_MCTC_1
                    StrReadFile = PRE
            End Select

            ' A wrong extension stops before the base read, so nothing is loaded.
            If VerifyExtensionFile(StrReadFile) = False Then Exit Sub

            MyBase.ReadFromFile()
            If ContainsErrors() Then Exit Sub
        End Sub
        ''' <summary>
        ''' CloseFile, InvertFuel and WriteToFileAndClose below only expose the base methods
        ''' publicly.
        ''' </summary>
        Public Sub CloseFile()
            MyBase.CloseFile()
        End Sub
        ''' <summary>
        ''' Does nothing unless the file is a PRE_MCTC_1 record.
        ''' </summary>
        Public Overloads Sub ConvertPreIntoAcc(ByVal DestFullPath As String, Optional ByVal ExaminerName As String = "", Optional ByVal OraInizioControlli As String = "")

            If MCTCType = enAccPreMCTCType.PRE_MCTC_1 Then
                ' Classification runs only while the type is still UNUSED, so a type set earlier
                ' is reused. Errors recorded by SelectVehicleType stay in ErrorsList, and the
                ' conversion below is still called with whatever type it left.
                If VehicleType = TTVehicle.enVehicleType.UNUSED Then SelectVehicleType()

                ConvertPreIntoAcc(DestFullPath, VehicleType, ExaminerName, OraInizioControlli)
            End If

        End Sub
        ''' <summary>
        ''' Every non-motorbike type, including HEAVY_VEHICLE and UNUSED, uses the auto table. That
        ''' table is built for LIGHT_VEHICLE, and GetCorrectFuel gives heavy vehicles the same
        ''' pairs.
        ''' </summary>
        Public Overloads Function IsFuelAcceptable() As Collections.Specialized.StringCollection
            If VehicleType = TTVehicle.enVehicleType.MOTORBIKE Then
                Return IsFuelAcceptable(FuelOkListMoto)
            Else
                Return IsFuelAcceptable(FuelOkListAuto)
            End If

        End Function
        ''' <summary>
        ''' Same table choice as IsFuelAcceptable, so the two always judge a vehicle against the
        ''' same pairs.
        ''' </summary>
        Public Overloads ReadOnly Property CanInvertFuels As Boolean
            Get
                If Me.VehicleType = TTVehicle.enVehicleType.MOTORBIKE Then
                    Return Me.CanInvertFuels(FuelOkListMoto)
                Else
                    Return Me.CanInvertFuels(FuelOkListAuto)
                End If

            End Get
        End Property
        Public Function InvertFuel() As Collections.Specialized.StringCollection
            Return MyBase.InvertFuel()

        End Function
        Public Sub WriteToFileAndClose()
            MyBase.WriteToFileAndClose()
        End Sub

#End Region

        ''' <summary>
        ''' Tries the categories in a fixed order. First, a PESANTE category means heavy. Next, the
        ''' light check file ('a') must list both the model and the category. Then the heavy check
        ''' file ('p') must list the model. Otherwise the vehicle is a motorbike ('m'). CheckFile is
        ''' left holding the check file opened last, which is the one for the chosen category unless
        ''' a step failed.
        ''' </summary>
        Protected Overrides Sub SelectVehicleType()
            Dim CategoriaVeicolo As String
            Dim StrDescVeicolo As String
            Dim index As Integer
            Dim Traccia_Trovata_Modello As Boolean
            Dim SingoloModello As String

            CategoriaVeicolo = Me.Item(DATILIBRETTOVEICOLO, TIPOVEICOLO)
            ' Any error or warning already in the list also aborts here, not only a missing or
            ' empty TipoVeicolo.
            If ContainsErrorsOrWarnings() OrElse CategoriaVeicolo.Length = 0 Then
                AddErrorToList(DATILIBRETTOVEICOLO, TIPOVEICOLO, ComputeErrorLineNumber(TIPOVEICOLO, CategoriaVeicolo), TTErrorClass.enErrorCode.ERR_ENTRY_NOT_FOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            If String.Equals(PESANTE, CategoriaVeicolo) Then 'check se la categoria è 'PESANTE'
                ' Replace swaps every '*' in FullPath_CheckFile for the category letter, so one
                ' path pattern serves all three check files.
                Me.CheckFile = New TTConfigurationFile(Me.FullPath_CheckFile.Replace("*"c, "p"c)) 'apertura del check file
                If CheckFile.ContainsErrorsOrWarnings Then
                    ' Only the first error of the check file is copied, tagged ERR_CHECK_FILE and
                    ' carrying the check file's full path.
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If
                ' Opening and reading are checked separately, so a file that opens but fails to
                ' parse is still reported.
                CheckFile.ReadFromFile()
                If CheckFile.ContainsErrorsOrWarnings() Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If

                ' The PESANTE shortcut reads no descriptions from the check file; it only verifies
                ' that the file opens and reads.
                VehicleTypeVar = TTVehicle.enVehicleType.HEAVY_VEHICLE
                Exit Sub
            End If

            Traccia_Trovata_Modello = False

            ' Reset so the UNUSED tests further down reflect only this run.
            VehicleTypeVar = TTVehicle.enVehicleType.UNUSED
            Me.CheckFile = New TTConfigurationFile(Me.FullPath_CheckFile.Replace("*"c, "a"c)) 'apertura del check file piccoli
            If CheckFile.ContainsErrorsOrWarnings Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If
            CheckFile.ReadFromFile()
            If CheckFile.ContainsErrorsOrWarnings() Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            'check se è un autovettura
            StrDescVeicolo = CheckFile.Item(PREDEFINEDVALUES, DESCRIZIONEVEICOLO)
            If CheckFile.ContainsErrorsOrWarnings Then
                AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                Exit Sub
            End If

            Dim stSep(0) As Char
            stSep(0) = "-"c
            ' RemoveEmptyEntries drops empty pieces: "A-B--C" gives A, B and C. Matching below is
            ' exact and case-sensitive with no trimming, so " B" or "b" would not match "B".
            Dim StrDescSplit() As String = StrDescVeicolo.Split(stSep, StringSplitOptions.RemoveEmptyEntries)
            SingoloModello = Me.Item(DATILIBRETTOVEICOLO, DESCRIZIONEVEICOLO)
            ' A missing or empty model is reported as ERR_VEHICLE, not ERR_ENTRY_NOT_FOUND.
            If Me.ContainsErrorsOrWarnings OrElse SingoloModello.Length = 0 Then
                AddErrorToList(DATILIBRETTOVEICOLO, DESCRIZIONEVEICOLO, ComputeErrorLineNumber(DESCRIZIONEVEICOLO, SingoloModello), TTErrorClass.enErrorCode.ERR_VEHICLE, TTErrorClass.enErrorType.ERROR_TYPE)
                Exit Sub
            End If

            ' Linear search that stops at the first equal piece.
            For index = 0 To StrDescSplit.Length - 1
                If String.Equals(StrDescSplit(index), SingoloModello) Then
                    Traccia_Trovata_Modello = True
                    Exit For
                End If
            Next

            ' Light needs two matches: the model in DescrizioneVeicolo and the record's category
            ' in TipoVeicolo. A model match whose category is absent still falls through to the
            ' heavy test.
            If Traccia_Trovata_Modello Then
                StrDescVeicolo = CheckFile.Item(PREDEFINEDVALUES, TIPOVEICOLO)
                StrDescSplit = StrDescVeicolo.Split(stSep, StringSplitOptions.RemoveEmptyEntries)
                If CheckFile.ContainsErrorsOrWarnings Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If

                For index = 0 To StrDescSplit.Length - 1
                    If String.Equals(StrDescSplit(index), CategoriaVeicolo) Then
                        VehicleTypeVar = TTVehicle.enVehicleType.LIGHT_VEHICLE
                        Exit For
                    End If
                Next

            End If

            ' The heavy test compares only the model against the heavy file's DescrizioneVeicolo;
            ' the category is not checked.
            If VehicleTypeVar = TTVehicle.enVehicleType.UNUSED Then
                Traccia_Trovata_Modello = False
                ' The light check file is closed before CheckFile is replaced.
                Me.CheckFile.CloseFile()
                Me.CheckFile = New TTConfigurationFile(Me.FullPath_CheckFile.Replace("*"c, "p"c))

                If CheckFile.ContainsErrorsOrWarnings Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If
                CheckFile.ReadFromFile()
                If CheckFile.ContainsErrorsOrWarnings() Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If
                StrDescVeicolo = CheckFile.Item(PREDEFINEDVALUES, DESCRIZIONEVEICOLO)	'check se è un veicolo pesante

                If CheckFile.ContainsErrorsOrWarnings Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If


                StrDescSplit = StrDescVeicolo.Split(stSep, StringSplitOptions.RemoveEmptyEntries)
                For index = 0 To StrDescSplit.Length - 1
                    If String.Equals(StrDescSplit(index), SingoloModello) Then
                        VehicleTypeVar = TTVehicle.enVehicleType.HEAVY_VEHICLE
                        Traccia_Trovata_Modello = True
                        Exit For
                    End If
                Next
            End If

            ' MOTORBIKE is assigned before the 'm' file is opened, so the type stays MOTORBIKE
            ' even if that file fails. No model or category is matched against it.
            If VehicleTypeVar = TTVehicle.enVehicleType.UNUSED Then 'check se è un motociclo
                VehicleTypeVar = TTVehicle.enVehicleType.MOTORBIKE
                Me.CheckFile.CloseFile()
                Me.CheckFile = New TTConfigurationFile(Me.FullPath_CheckFile.Replace("*"c, "m"c))
                If CheckFile.ContainsErrorsOrWarnings Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If

                CheckFile.ReadFromFile()
                If CheckFile.ContainsErrorsOrWarnings() Then
                    AddErrorToList(CheckFile.ErrorsList.Item(0).SectionName, CheckFile.ErrorsList.Item(0).EntryName, CheckFile.ErrorsList.Item(0).NumberLine, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFile.FileName))
                    Exit Sub
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the table of accepted (Carbur1, Carbur2) pairs by growing the array one slot per
        ''' entry. It returns 25 pairs for light and heavy vehicles and 16 for motorbikes. Any other
        ''' type gets one default element.
        ''' </summary>
        Private Shared Function GetCorrectFuel(ByVal tipoVeicolo As TTVehicle.enVehicleType) As TipiCarburante()
            Dim strcar As TipiCarburante
            Dim tempoOutput As TipiCarburante() = {}
            ' ReDim Preserve with upper bound 0 gives length 1, so slot 0 exists before the first
            ' write.
            ReDim Preserve tempoOutput(0)

            ' Light and heavy vehicles share this branch, which is why the auto table also serves
            ' HEAVY_VEHICLE.
            If (tipoVeicolo = TTVehicle.enVehicleType.LIGHT_VEHICLE Or tipoVeicolo = TTVehicle.enVehicleType.HEAVY_VEHICLE) Then
                ' strcar is reused for every entry, but each entry sets both fields before
                ' storing, so nothing carries over from the previous pair. First come gasoline
                ' variants paired with METANO, GPL, ELETTRICO or NESSUNA as second fuel, then
                ' single fuels with NESSUNA.
                strcar.Carbur1 = BENZINA
                strcar.Carbur2 = METANO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ' The new upper bound equals the old length, so the array grows by exactly one.
                ' For example, length 1 becomes 2 and the write below lands in index 1.
                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = METANO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = METANO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA_86
                strcar.Carbur2 = METANO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA
                strcar.Carbur2 = GPL
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = GPL
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = GPL
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA_86
                strcar.Carbur2 = GPL
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA
                strcar.Carbur2 = ELETTRICO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = ELETTRICO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = ELETTRICO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA_86
                strcar.Carbur2 = ELETTRICO
                tempoOutput(tempoOutput.Length - 1) = strcar


                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA_86
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = MISCELA
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESEL
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESELASPCORR
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESELASPNOCORR
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESELTURBO
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = METANO
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = GPL
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = ELETTRICO
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

            ElseIf tipoVeicolo = TTVehicle.enVehicleType.MOTORBIKE Then
                ' Slot 0 from the initial ReDim is filled without growing. Single gasoline
                ' variants come first, then BENZINACAT and BENZINANOCAT paired with METANO or GPL,
                ' then other single fuels.
                strcar.Carbur1 = BENZINA
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINA_86
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = METANO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINACAT
                strcar.Carbur2 = GPL
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = METANO
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = BENZINANOCAT
                strcar.Carbur2 = GPL
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = METANO
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = GPL
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESEL
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESELASPCORR
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESELASPNOCORR
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = DIESELTURBO
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = ELETTRICO
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

                ReDim Preserve tempoOutput(tempoOutput.Length)
                strcar.Carbur1 = MISCELA
                strcar.Carbur2 = NESSUNA
                tempoOutput(tempoOutput.Length - 1) = strcar

            End If

            ' The Else case (UNUSED or any other type) returns the one-element array with a
            ' default pair.
            Return tempoOutput
        End Function
        ''' <summary>
        ''' Replaces both shared tables for all instances. Calling it again rebuilds identical
        ''' contents, so repeated calls are harmless.
        ''' </summary>
        Public Shared Sub LoadCorrectFuel()
            FuelOkListMoto = GetCorrectFuel(TTVehicle.enVehicleType.MOTORBIKE)
            FuelOkListAuto = GetCorrectFuel(TTVehicle.enVehicleType.LIGHT_VEHICLE)
        End Sub

    End Class
End Namespace
