#Region " Imports "


#End Region


Namespace CyreZo

	''' <summary>
	''' Record of one problem found while checking a file. Most setters are Friend, so only code in
	''' this assembly can fill location, code, type and condition fields. Value, ValueToCompare,
	''' ConditionToCheck and ListOfFormatControls are settable by any caller.
	''' </summary>
	<CLSCompliant(True)> _
	Public Class TTErrorClass

#Region " Declarations "

		''' <summary>
		''' Members without an explicit value count on from the previous one: UNUSED is 0, OK is 1,
		''' ERR_HASP_NOT_FOUND is 54. Because UNUSED is 0, it is also the value of any uninitialised
		''' enErrorCode.
		''' </summary>
		Public Enum enErrorCode
			''' <summary>Usato per inizializzare la classe</summary>
			UNUSED
			''' <summary>Elaborazione OK</summary>
			OK
			''' <summary>Il nome del file ini non è specificato o i caratteri non consentiti</summary>
			ERR_FILE_NAME
			''' <summary>Il file ini non è in memoria</summary>
			ERR_FILE_IN_MEMORY
			''' <summary>File non trovato</summary>
			ERR_FIND_FILE
			ERR_EXTERNALFILE_NOTFOUND
			''' <summary>Il formato del file Ini non è corretto</summary>
			ERR_FILE_FORMAT
			''' <summary>Uno o più caratteri iniziali non sono validi</summary>
			ERR_START_CHAR
			ERR_DUP_SECTION
			ERR_DUP_ENTRY
			ERR_SECTION_NOT_FOUND
			ERR_ENTRY_NOT_FOUND
			ERR_ENTRY_CHECK
			ERR_CHECKSUM_ERROR
			ERR_EMPTY_FILE
			ERR_WRITE_FILE
			ERR_FILE_CHECK_NAME
			ERR_CHECK_FILE
			ERR_NUM_VER_MCTCNET
			ERR_NUMBER_LANE
			ERR_VEHICLE
			ERR_MCTC_SECTIONS_NOT_REQUIRED
			ERR_MCTC_ENTRIES_NOT_REQUIRED
			ERR_MCTC_SECTIONS_NOT_FOUND
			ERR_MCTC_ENTRIES_NOT_FOUND
			ERR_MCTC_VALUE_FORMAT
			ERR_MCTC_CHECKSUM_ID
			ERR_MCTC_CHECKSUM_KEYDATE
			ERR_MCTC_CHECKSUM_PROTOCOL
			ERR_MCTC_CHECKSUM_HOMOL
			ERR_MCTC_INI_FILE
			ERR_MCTC_MANDATORY_VALUE
			ERR_MCTC_NOT_MANUAL_VALUE
			ERR_MCTC_SPECIAL_CHECK_TODAY
			ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY
			ERR_MCTC_SPECIAL_CHECK_MINOR_NOW
			ERR_MCTC_SPECIAL_CHECK_EMPTY
			ERR_MCTC_SPECIAL_CHECK_UGUALEAC2
			ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK
			ERR_CHECKSUM_COMPARISON
			ERR_MCTC_SECTION_NOT_FOUND_SPECIAL_CHECK
			ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK
			ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED
			ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED
			ERR_MCTC_PROTOCOL_VERSION
			ERR_MCTC_PROTOCOL_DATE
			''' <summary>Operazione non consentita se è caricato un ACR</summary>
			ERR_INCORRECT_OPERATION
			''' <summary>Impossibile cancellare il file</summary>
			ERR_DELETE_ACC_FILE
			''' <summary>Errore lettura file ini model</summary>
			ERR_INI_MODEL_FILE
			''' <summary>Errore nella rimozione della sezione</summary>
			ERR_REMOVING_SECTION
			''' <summary>Errore nella rimozione dell'entry</summary>
			ERR_REMOVING_ENTRY
			ERR_MCTC_MISSING_CHECKSUM_CODE
			ERR_MCTC_CHECKSUM_CODE_READ
			ERR_MCTC_CHECKSUM_CODE_FORMAT

			ERR_HASP_NOT_FOUND
			''' <summary>
			''' The explicit values 55 to 57 currently follow straight on from ERR_HASP_NOT_FOUND
			''' (54). Adding a member above this point shifts every implicit value and makes
			''' ERR_HASP_NOT_FOUND equal 55, a duplicate the compiler accepts without warning.
			''' </summary>
			ERR_PUBL_PRIV_KEY_FILE_NOT_FOUND = 55
			ERR_PUBL_KEY_FILE_NOT_FOUND = 56
			CODERRORE_NOT_EMPTY = 57
			''' <summary>
			''' Continues from 57, so EXCEPTION_SOURCE_CODE is 58 and ERROR_CREATING_ACC is 59.
			''' </summary>
			EXCEPTION_SOURCE_CODE
			ERROR_CREATING_ACC
		End Enum

		''' <summary>Errori generati dalla comparazione dei dati tra file Acr o Acf</summary>
		Public Enum enErrorType
			''' <summary>Nessun errore</summary>
			NONE
			WARNING_TYPE
			ERROR_TYPE
			TEMP_WARNING_TYPE
			TEMP_ERROR_TYPE
		End Enum

#End Region

#Region " Variables "

		''' <summary>
		''' -1 marks a record with no line. Only the parameterised constructor or the Friend setter
		''' gives it a real line.
		''' </summary>
		Private NumberLineVar As Integer = -1
		Private ErrorCodeVar As enErrorCode = enErrorCode.UNUSED
		Private SectionNameVar As String = String.Empty
		Private EntryNameVar As String = String.Empty
		Private TypeErrorVar As enErrorType = enErrorType.NONE
		Private ErrorFileNameVar As String = String.Empty
		''' <summary>
		''' Unlike the fields above, these start as Nothing rather than String.Empty, so readers
		''' must handle Nothing. ConditionToCheckVar starts at the zero value of enTypeValue.
		''' </summary>
		Private ConditionSectionVar As String
		Private ConditionEntryVar As String
		Private ConditionToCheckVar As TTMCTCFile.enTypeValue
		Private ValueToCompareVar As String
		Private ValueVar As String

		'Lista degli identificativi utilizzati dalle string di errore (ad es. plate : {0})
		Private ListOfFormatControlsVar As String()

#End Region

#Region " Constructors "

		Public Sub New()
		End Sub

		''' <summary>
		''' Errors built through this constructor are always ERROR_TYPE. A warning or temporary type
		''' needs the Friend TypeError setter afterwards. The parameterless constructor leaves
		''' UNUSED, NONE and line -1.
		''' </summary>
		Public Sub New(ByVal NumberLine As Integer, ByVal ErrorCode As enErrorCode)
			NumberLineVar = NumberLine
			ErrorCodeVar = ErrorCode
			TypeErrorVar = enErrorType.ERROR_TYPE
		End Sub

#End Region

#Region " Properties "

		''' <remarks>Valore presente nella entry</remarks>
		Public Property Value() As String
			Get
				Return ValueVar
			End Get
			Set(ByVal value As String)
				ValueVar = value
			End Set
		End Property

		''' <remarks>Condizione da verificare</remarks>
		Public Property ValueToCompare() As String
			Get
				Return ValueToCompareVar
			End Get
			Set(ByVal value As String)
				ValueToCompareVar = value
			End Set
		End Property

		Public Property ConditionToCheck() As TTMCTCFile.enTypeValue
			Get
				Return ConditionToCheckVar
			End Get
			Set(ByVal value As TTMCTCFile.enTypeValue)
				ConditionToCheckVar = value
			End Set
		End Property

		''' <summary>
		''' Riga in cui si trova l'errore 
		''' </summary>
		Public Property NumberLine() As Integer
			Get
				Return NumberLineVar
			End Get
			Friend Set(ByVal value As Integer)
				NumberLineVar = value
			End Set
		End Property

		Public Property ErrorCode() As enErrorCode
			Get
				Return ErrorCodeVar
			End Get
			Friend Set(ByVal value As enErrorCode)
				ErrorCodeVar = value
			End Set
		End Property

		''' <summary>
		''' Nome della sezione
		''' </summary>
		Public Property SectionName() As String
			Get
				Return SectionNameVar
			End Get
			Friend Set(ByVal value As String)
				SectionNameVar = value
			End Set
		End Property

		''' <summary>
		''' Nome della chiave
		''' </summary>
		Public Property EntryName() As String
			Get
				Return EntryNameVar
			End Get
			Friend Set(ByVal value As String)
				EntryNameVar = value
			End Set
		End Property

		Public Property TypeError() As enErrorType
			Get
				Return TypeErrorVar
			End Get
			Friend Set(ByVal value As enErrorType)
				TypeErrorVar = value
			End Set
		End Property

		Public Property ErrorFileName() As String
			Get
				Return ErrorFileNameVar
			End Get
			Friend Set(ByVal value As String)
				ErrorFileNameVar = value
			End Set
		End Property

		''' <summary>
		''' Nome della sezione della condizione da verificare
		''' </summary>
		Public Property ConditionSection() As String
			Get
				Return ConditionSectionVar
			End Get
			Friend Set(ByVal value As String)
				ConditionSectionVar = value
			End Set
		End Property

		''' <summary>
		''' Nome della chiave della contizione da verificare
		''' </summary>
		Public Property ConditionEntry() As String
			Get
				Return ConditionEntryVar
			End Get
			Friend Set(ByVal value As String)
				ConditionEntryVar = value
			End Set
		End Property

		''' <summary>
		''' Lista degli identificativi utilizzati dalle string di errore (ad es. plate : {0})
		''' </summary>
		Public Property ListOfFormatControls() As String()
			Get
				' Returns the stored array itself, so changes the caller makes to its elements
				' show up in this record.
				Return ListOfFormatControlsVar
			End Get
			Set(ByVal value As String())
				ListOfFormatControlsVar = value
			End Set
		End Property

#End Region

#Region " Methods "

		''' <summary>
		''' Gives the enum member name, not a readable message. For example, code 8 gives
		''' ERR_DUP_SECTION. A value outside the enum comes back as its number.
		''' </summary>
		Public Function GetErrorDescription() As String
			Return ErrorCode.ToString
		End Function

#End Region

	End Class

End Namespace
