' Runs one special cross-check on a single Value of this parsed file and records warnings through
' AddErrorToList. First, axle-dependent rule types are turned into plain mandatory or empty rules,
' using the vehicle category read from the AC2 companion file, or the check is dropped. Next,
' three lists of preconditions are evaluated in order: wildcard rules, then relative-entry rules,
' then fixed section and entry rules. They read values from this file or from files in
' ListCheckFileList, and any failed precondition ends the method silently, as does having no
' preconditions at all. Only when all pass does the Select Case apply the TypeValue test to Value.
Option Strict Off

Imports System.collections.specialized
Imports System.IO

Namespace CyreZo
    Partial Public Class TTMCTCFile
        Inherits CyreZo
#Region "Shared Functions"


#End Region
#Region "Function"

#Region "VerifySpecialChecksString"
        ''' <summary>
        ''' ListCheckValues holds fixed conditions. ListCheckStarValues holds conditions whose
        ''' section or entry name starts or ends with "*". ListCheckIValues holds conditions whose
        ''' entry is derived from EntryName. CompareValues supplies the one or two reference strings
        ''' used by the comparison cases, and OperationString selects the CONFRONTO sub-test.
        ''' TypeValue is ByVal, so its remapping below affects only this call. ListCheckValues is an
        ''' ArrayList reference, so an item appended to a caller-supplied list in the relative-entry
        ''' stage lands in the caller's object.
        ''' </summary>
        Private Sub VerifySpecialChecksString _
       (ByVal ListCheckValues As ArrayList, ByVal TypeValue As enTypeValue, _
        ByVal SectionName As String, ByVal EntryName As String, ByVal Value As String, _
        ByVal ControlType As enTypeSpecialCheck, ByVal CompareValues As StringCollection, _
        ByVal ListCheckStarValues As ArrayList, ByVal ListCheckIValues As ArrayList, _
        ByVal EntryValueWasManual As Boolean, ByVal OperationString As String)


            ' ConditionOK starts True, so a call with only fixed conditions, or with star rules
            ' that match no entry, still reaches the final checks. Each precondition stage can set
            ' it to False and then return.
            Dim ConditionOK As Boolean = True
            Dim Result As strSpecialCheckValues
            ' structCheckValues and StructCheckValues are the same variable, since VB names ignore
            ' case. The star, relative and fixed stages all write it, and the final case block
            ' reads it to name the referenced section and entry in every warning.
            Dim structCheckValues As strSpecialCheckValues
            Dim ParameterFound As Boolean
            ' Set only when a fixed condition points to an entry that is missing but declared
            ' optional, and TypeValue is PRESENTE or ASSENTE. Both of those cases then report a
            ' warning whatever the checked entry's own presence.
            Dim CopylistOptionalEntry As Boolean = False

            'aggiunta megliorazione x verificare asse categorie M1 M2 M3 priamrio dove in alcuni casi 
            'il secondo asse deve esistere e in altri no , in base al tipo di asse da vedere
            'esempio : nel caso di veicolo con assero a 2 ruote o una ruota , schiaccio i campi da controllare del file ACT1 con 
            If (TypeValue = enTypeValue.OBB_ASSECON1RUOTA) OrElse (TypeValue = enTypeValue.OBB_ASSECON2RUOTE) OrElse _
               (TypeValue = enTypeValue.VUOTO_ASSECON1RUOTA) OrElse (TypeValue = enTypeValue.VUOTO_ASSECON2RUOTE) Then
                ' Each axle rule type applies to only one axle layout. Assecon1Ruota is decided
                ' from the vehicle category in the AC2 companion file. It then selects whether the
                ' rule becomes OBBLIGATORIO or VUOTO, or whether the whole check is skipped.
                Dim Assecon1Ruota As Boolean = False
                Dim FileAct2 As TTMCTCFile
                ' The companion file is looked up by the AC2 key. When it is absent, an
                ' external-file-not-found error is recorded under this file's base name joined
                ' with AC2, and the check stops, because without the category the axle layout
                ' cannot be decided.
                FileAct2 = CType(ListCheckFileList.Item(AC2), TTMCTCFile)
                If FileAct2 Is Nothing Then
                    ParameterFound = False
                    AddErrorToList(Path.GetFileNameWithoutExtension(Me.FileName) & Me.AC2, String.Empty, String.Empty, _
                                   TTErrorClass.enErrorCode.ERR_EXTERNALFILE_NOTFOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                    Return
                End If

                ' se categoria è L1e , L3e ,L4e ha automaticamente assecon1ruota == true
                If (FileAct2(DATILIBRETTOVEICOLO, CATEGORIAINTERNAZIONALE) = "L1e") OrElse _
                   (FileAct2(DATILIBRETTOVEICOLO, CATEGORIAINTERNAZIONALE) = "L3e") OrElse _
                   (FileAct2(DATILIBRETTOVEICOLO, CATEGORIAINTERNAZIONALE) = "L4e") Then
                    ' Categories L1e, L3e and L4e count as single-wheel for every axle section,
                    ' whatever ASSERUOTASINGOLA holds.
                    Assecon1Ruota = True
                    'se categoria è L2e , L5e , se guardo Asse 1 mi aspetto che Aserotasingola = 1 , se guardo asse 2 =2 ecc..
                ElseIf (FileAct2(DATILIBRETTOVEICOLO, CATEGORIAINTERNAZIONALE) = "L2e") OrElse _
                       (FileAct2(DATILIBRETTOVEICOLO, CATEGORIAINTERNAZIONALE) = "L5e") Then
                    ' For L2e and L5e the single-wheel flag depends on which axle is being
                    ' checked: ASSERUOTASINGOLA must name that axle number. Sections ending in
                    ' neither suffix default to "1". Example: section "Dati_Asse_2" with
                    ' ASSERUOTASINGOLA "2" gives True, while the same section with "1" gives
                    ' False. Any other category leaves the flag False.
                    Dim ValueToCompare As Char = "1"
                    If SectionName.EndsWith("Asse_2") Then
                        ValueToCompare = "2"
                    ElseIf SectionName.EndsWith("Asse_1") Then
                        ValueToCompare = "1"
                    End If
                    ' The Char is compared as a one-character string, a conversion that Option
                    ' Strict Off allows.
                    If FileAct2(DATILIBRETTOVEICOLO, ASSERUOTASINGOLA) = ValueToCompare Then
                        Assecon1Ruota = True
                    End If
                End If

                ' Each axle type survives only when its layout matches. For example, an L1e
                ' vehicle turns OBB_ASSECON1RUOTA into OBBLIGATORIO, but makes OBB_ASSECON2RUOTE
                ' fall to the final Else.
                If (TypeValue = enTypeValue.OBB_ASSECON1RUOTA) AndAlso (Assecon1Ruota = True) Then
                    TypeValue = enTypeValue.OBBLIGATORIO
                ElseIf (TypeValue = enTypeValue.OBB_ASSECON2RUOTE) AndAlso (Assecon1Ruota = False) Then
                    TypeValue = enTypeValue.OBBLIGATORIO
                ElseIf (TypeValue = enTypeValue.VUOTO_ASSECON1RUOTA) AndAlso (Assecon1Ruota = True) Then
                    TypeValue = enTypeValue.VUOTO
                ElseIf (TypeValue = enTypeValue.VUOTO_ASSECON2RUOTE) AndAlso (Assecon1Ruota = False) Then
                    TypeValue = enTypeValue.VUOTO
                Else
                    ' No warning is written here; the rule simply does not apply to this vehicle.
                    ' Because of this Return, no axle type ever reaches the Select Case below with
                    ' its original value.
                    Return
                End If
            End If


            ' Star stage: each wildcard rule is expanded against the real section and entry names
            ' of its file into concrete candidate records. Across rules the result is an AND:
            ' every rule that yields candidates needs one that passes isTheConditionOk. Within a
            ' rule it is an OR: the first passing candidate is enough.
            Dim ResultStar As strSpecialCheckValues
            ResultStar = New strSpecialCheckValues
            Dim StructCheckValuesStar As strSpecialCheckValues
            If ((Not ListCheckStarValues Is Nothing) AndAlso (ListCheckStarValues.Count > 0)) Then
                Dim k As Integer
                For k = 0 To ListCheckStarValues.Count - 1
                    StructCheckValuesStar = CType(ListCheckStarValues.Item(k), strSpecialCheckValues)
                    ParameterFound = True
                    Dim FileAct2 As TTMCTCFile

                    ' A rule can read from a companion file named by ExternFileNameExtension. A
                    ' missing file records an error and clears ParameterFound, so this rule
                    ' produces no candidates and does not block the check.
                    If StructCheckValuesStar.isExternFile Then
                        FileAct2 = CType(ListCheckFileList.Item(StructCheckValuesStar.ExternFileNameExtension), TTMCTCFile)
                        If FileAct2 Is Nothing Then
                            ParameterFound = False
                            AddErrorToList(Path.GetFileNameWithoutExtension(Me.FileName) & StructCheckValuesStar.ExternFileNameExtension, String.Empty, String.Empty, _
                                           TTErrorClass.enErrorCode.ERR_EXTERNALFILE_NOTFOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                        End If
                    Else
                        FileAct2 = Me
                    End If


                    ' Collects the candidate records of the current rule only; it is rebuilt for
                    ' every rule.
                    Dim ListCheckStar As New ArrayList
                    If ParameterFound = True Then
                        Dim ListSegnalin As New StringCollection
                        Dim Segnalini As StringCollection = FileAct2.GetSections()
                        ' A leading "*" keeps section names ending with the rest of the pattern. j
                        ' is where the pattern is first found, and that occurrence must end
                        ' exactly at the name's end. Example: "*Asse_1" keeps "Dati_Asse_1" (j=5,
                        ' 5+6=11) but not "Asse_1_Bis".
                        If StructCheckValuesStar.SectionName.StartsWith("*") Then
                            StructCheckValuesStar.SectionName = StructCheckValuesStar.SectionName.Substring(1)
                            Dim i, j As Integer
                            For i = 0 To Segnalini.Count - 1
                                j = Segnalini.Item(i).IndexOf(StructCheckValuesStar.SectionName)
                                If (j <> -1) AndAlso (j + StructCheckValuesStar.SectionName.Length = Segnalini.Item(i).Length) Then
                                    ListSegnalin.Add(Segnalini.Item(i))
                                End If
                            Next
                        ElseIf StructCheckValuesStar.SectionName.EndsWith("*") Then
                            ' A trailing "*" keeps section names that start with the pattern minus
                            ' its star, so "Asse*" keeps both "Asse_1" and "Asse_2". With no star
                            ' the name must exist exactly, giving at most one section.
                            StructCheckValuesStar.SectionName = StructCheckValuesStar.SectionName.Substring(0, StructCheckValuesStar.SectionName.Length - 1)
                            Dim i As Integer
                            For i = 0 To Segnalini.Count - 1
                                If Segnalini.Item(i).StartsWith(StructCheckValuesStar.SectionName) Then
                                    ListSegnalin.Add(Segnalini.Item(i))
                                End If
                            Next
                        Else
                            If Segnalini.Contains(StructCheckValuesStar.SectionName) Then
                                ListSegnalin.Add(StructCheckValuesStar.SectionName)
                            End If
                        End If
                        Dim idxSeg As Integer
                        ' EntryPatternStar keeps the raw entry pattern because the branches below
                        ' strip the star from StructCheckValuesStar.EntryName. Without the reset
                        ' at the top of each pass, the second matching section would see the
                        ' stripped text and fall into the exact-name branch.
                        Dim EntryPatternStar As String = StructCheckValuesStar.EntryName
                        For idxSeg = 0 To ListSegnalin.Count - 1
                            StructCheckValuesStar.EntryName = EntryPatternStar
                            ' ResultStar takes the rule's fields and is given the concrete section
                            ' here. The concrete entry name and its value are then set before each
                            ' Add.
                            ResultStar = StructCheckValuesStar
                            ResultStar.SectionName = ListSegnalin.Item(idxSeg)
                            Dim ListEntry As StringCollection = FileAct2.Item(ListSegnalin.Item(idxSeg))
                            ' Entry patterns follow the same three forms as section patterns: a
                            ' leading star means ends-with (checked on the first occurrence), a
                            ' trailing star means starts-with, and no star means an exact name.
                            If StructCheckValuesStar.EntryName.StartsWith("*") Then
                                StructCheckValuesStar.EntryName = StructCheckValuesStar.EntryName.Substring(1)
                                Dim j, idxEntry As Integer
                                For idxEntry = 0 To ListEntry.Count - 1
                                    j = ListEntry.Item(idxEntry).IndexOf(StructCheckValuesStar.EntryName)
                                    If (j <> -1) AndAlso (j + StructCheckValuesStar.EntryName.Length = ListEntry.Item(idxEntry).Length) Then
                                        ResultStar.EntryName = ListEntry.Item(idxEntry)
                                        ' The ContainsKey and Contains test confirms the section
                                        ' and entry exist before the value is read. Each matching
                                        ' entry adds one candidate carrying its own value.
                                        If FileAct2.ContainsKey(ListSegnalin.Item(idxSeg)) And FileAct2.Item(ListSegnalin.Item(idxSeg)).Contains(ListEntry.Item(idxEntry)) Then
                                            ResultStar.Value = FileAct2.Item(ListSegnalin.Item(idxSeg), ListEntry.Item(idxEntry))
                                            ListCheckStar.Add(ResultStar)
                                        End If
                                    End If
                                Next
                            ElseIf StructCheckValuesStar.EntryName.EndsWith("*") Then
                                StructCheckValuesStar.EntryName = StructCheckValuesStar.EntryName.Substring(0, StructCheckValuesStar.EntryName.Length - 1)
                                Dim idxEntry As Integer
                                For idxEntry = 0 To ListEntry.Count - 1
                                    If ListEntry.Item(idxEntry).StartsWith(StructCheckValuesStar.EntryName) Then
                                        ResultStar.EntryName = ListEntry.Item(idxEntry)
                                        If FileAct2.ContainsKey(ListSegnalin.Item(idxSeg)) And FileAct2.Item(ListSegnalin.Item(idxSeg)).Contains(ListEntry.Item(idxEntry)) Then
                                            ResultStar.Value = FileAct2.Item(ListSegnalin.Item(idxSeg), ListEntry.Item(idxEntry))
                                            ListCheckStar.Add(ResultStar)
                                        End If
                                    End If
                                Next
                            Else
                                If ListEntry.Contains(StructCheckValuesStar.EntryName) Then
                                    ResultStar.EntryName = StructCheckValuesStar.EntryName
                                    If FileAct2.ContainsKey(ListSegnalin.Item(idxSeg)) And FileAct2.Item(ListSegnalin.Item(idxSeg)).Contains(StructCheckValuesStar.EntryName) Then
                                        ResultStar.Value = FileAct2.Item(ListSegnalin.Item(idxSeg), StructCheckValuesStar.EntryName)
                                        ListCheckStar.Add(ResultStar)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Candidates are tried in the order they were found, and the operation text
                    ' returned for each tried item is stored back into it. The first one for which
                    ' isTheConditionOk returns True becomes structCheckValues.
                    If ((Not ListCheckStar Is Nothing) AndAlso (ListCheckStar.Count > 0)) Then
                        Dim l As Integer
                        For l = 0 To ListCheckStar.Count - 1
                            Dim dummyoperation As String = String.Empty
                            ConditionOK = isTheConditionOk(CType(ListCheckStar.Item(l), strSpecialCheckValues), dummyoperation)
                            Result = CType(ListCheckStar.Item(l), strSpecialCheckValues)
                            Result.OperationValue = dummyoperation
                            ListCheckStar.Item(l) = Result
                            If ConditionOK Then
                                structCheckValues = CType(ListCheckStar.Item(l), strSpecialCheckValues)
                                Exit For
                            End If
                        Next
                        ' If every candidate of this rule failed, the whole special check is
                        ' abandoned without a warning. A rule that yielded no candidates leaves
                        ' ConditionOK unchanged and so never blocks.
                        If ConditionOK = False Then Return
                    End If
                Next
            End If
            ' Clears the star working record once all wildcard rules are processed.
            StructCheckValuesStar = Nothing

            'simile a star ma cerca un'altra entry epr controllarla
            Dim StructCheckValuesI As strSpecialCheckValues
            ' Relative-entry stage: each rule names its target entry relative to EntryName. The
            ' first rule whose target is found and passes isTheConditionOk is appended to
            ' ListCheckValues, so the fixed stage evaluates it again with a section lookup. A
            ' found but failing target ends the check, and an unfound target moves on to the next
            ' rule.
            If ((Not ListCheckIValues Is Nothing) AndAlso (ListCheckIValues.Count > 0)) Then
                Dim k As Integer
                For k = 0 To ListCheckIValues.Count - 1
                    StructCheckValuesI = CType(ListCheckIValues.Item(k), strSpecialCheckValues)
                    ParameterFound = True
                    Dim FileAct2 As TTMCTCFile

                    ' As in the star stage, a missing companion file records an error and leaves
                    ' this rule without effect.
                    If StructCheckValuesI.isExternFile Then
                        FileAct2 = CType(ListCheckFileList.Item(StructCheckValuesI.ExternFileNameExtension), TTMCTCFile)
                        If FileAct2 Is Nothing Then
                            ParameterFound = False
                            AddErrorToList(Path.GetFileNameWithoutExtension(Me.FileName) & StructCheckValuesI.ExternFileNameExtension, String.Empty, String.Empty, _
                                           TTErrorClass.enErrorCode.ERR_EXTERNALFILE_NOTFOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                        End If
                    Else
                        FileAct2 = Me
                    End If


                    Dim ListCheckStar As New ArrayList
                    If ParameterFound = True Then
                        ' A three-character entry name whose middle character is 'i' stands for
                        ' the very entry being checked, typically looked up in another file. Other
                        ' three-character names are used unchanged.
                        If StructCheckValuesI.EntryName.Length = 3 Then
                            Dim val1 As String = StructCheckValuesI.EntryName.Substring(1, 1)
                            If val1(0) = "i"c Then
                                StructCheckValuesI.EntryName = EntryName
                            End If

                        Else
                            ' Longer names carry an offset in characters 1 to 3: 'i', then '+'
                            ' (anything else counts as minus), then one digit. Example: pattern
                            ' "[i+2]" with EntryName "7" gives target "9", and "[i-1]" gives "6".
                            ' A non-digit offset leaves saltoLinee at 1, because the conversion
                            ' exception is swallowed.
                            Dim val1 As String = StructCheckValuesI.EntryName.Substring(1, 3)
                            If val1.StartsWith("i") Then
                                Dim positivoNegativo As Boolean
                                positivoNegativo = val1(1) = "+"c 'altrimenti è -
                                Dim saltoLinee As Integer = 1
                                Try
                                    saltoLinee = Convert.ToInt32(val1(2).ToString)
                                Catch ex As Exception

                                End Try
                                ' NumberDecimalDigits 0 makes the "N" format below produce a whole
                                ' number with no decimal part. EntryName must parse as an integer
                                ' here; a non-numeric EntryName raises an exception that this
                                ' method does not catch.
                                nfi.NumberDecimalDigits = 0
                                If positivoNegativo = True Then
                                    StructCheckValuesI.EntryName = (CInt(Convert.ToInt32(EntryName, nfi)) + saltoLinee).ToString("N", nfi)
                                Else
                                    StructCheckValuesI.EntryName = (CInt(Convert.ToInt32(EntryName, nfi)) - saltoLinee).ToString("N", nfi)
                                End If
                            End If
                        End If

                        ' ContainsEntry is queried with the entry name only, with no section, and
                        ' yields Nothing when the target is absent. Only a found value is tested.
                        Dim testVal As String = FileAct2.ContainsEntry(StructCheckValuesI.EntryName)
                        If Not testVal Is Nothing Then
                            StructCheckValuesI.Value = testVal
                            Dim dummyoperation As String = String.Empty
                            ConditionOK = isTheConditionOk(StructCheckValuesI, dummyoperation)
                            StructCheckValuesI.OperationValue = dummyoperation
                            If ConditionOK Then
                                ' The list is created when the caller passed Nothing, so the fixed
                                ' stage has something to iterate. Exit For means later relative
                                ' rules are not examined once one succeeds.
                                If (ListCheckValues Is Nothing) Then ListCheckValues = New ArrayList
                                ListCheckValues.Add(StructCheckValuesI)
                                Exit For
                            ElseIf ConditionOK = False Then
                                Return
                            End If
                        End If
                    End If
                Next
                StructCheckValuesI = Nothing
            End If

            ' Fixed stage: each condition names a section and entry, read from this file or from a
            ' companion file. A condition whose entry cannot be found is not evaluated and does
            ' not block; its only effect is the optional-entry flag below.
            If ((Not ListCheckValues Is Nothing) AndAlso (ListCheckValues.Count > 0)) Then
                Dim k As Integer
                For k = 0 To ListCheckValues.Count - 1
                    ParameterFound = True
                    StructCheckValues = CType(ListCheckValues.Item(k), strSpecialCheckValues)
                    ' The non-short-circuit And evaluates both lengths, so neither name may be
                    ' Nothing.
                    If (StructCheckValues.SectionName.Length <> 0) And (StructCheckValues.EntryName.Length <> 0) Then
                        If StructCheckValues.isExternFile Then
                            Dim FileAct2 As TTMCTCFile
                            FileAct2 = CType(ListCheckFileList.Item(StructCheckValues.ExternFileNameExtension), TTMCTCFile)
                            If FileAct2 Is Nothing Then
                                ParameterFound = False
                                AddErrorToList(Path.GetFileNameWithoutExtension(Me.FileName) & StructCheckValues.ExternFileNameExtension, String.Empty, String.Empty, _
                                               TTErrorClass.enErrorCode.ERR_EXTERNALFILE_NOTFOUND, TTErrorClass.enErrorType.ERROR_TYPE)
                            Else
                                ' The value is read only when both the section and the entry exist
                                ' in the companion file; otherwise ParameterFound is cleared.
                                If (FileAct2.ContainsKey(StructCheckValues.SectionName)) AndAlso _
                                        (FileAct2.Item(StructCheckValues.SectionName).Contains(StructCheckValues.EntryName)) Then
                                    StructCheckValues.Value = FileAct2.Item(StructCheckValues.SectionName, StructCheckValues.EntryName)
                                    ParameterFound = True
                                Else
                                    ParameterFound = False
                                End If
                            End If
                        Else
                            ' Conditions without a companion file read from this file under the
                            ' same existence test.
                            If (Me.ContainsKey(StructCheckValues.SectionName)) AndAlso (Me.Item(StructCheckValues.SectionName).Contains(StructCheckValues.EntryName)) Then

                                StructCheckValues.Value = Me.Item(StructCheckValues.SectionName, StructCheckValues.EntryName)
                                ParameterFound = True
                            Else
                                ParameterFound = False
                            End If
                        End If
                        ' For a missing referenced entry, CopylistOptionalEntry becomes True when
                        ' its section is in OptionalSectionsValue or the entry is listed under
                        ' that section in any OptionalEntryCollect table, for PRESENTE or ASSENTE
                        ' rules only. In VB, CInt of True is -1, so the Or of the two integers is
                        ' nonzero whenever either holds. The section test sits inside the loop, so
                        ' an empty OptionalEntryCollect never sets the flag.
                        If ParameterFound = False Then
                            Dim i As Integer
                            For i = 0 To OptionalEntryCollect.Length - 1
                                Dim isOptionalSection As Integer = CInt(OptionalSectionsValue.Contains(StructCheckValues.SectionName))
                                Dim isOptionalEntry As Integer = 0
                                If OptionalEntryCollect(i).ContainsKey(StructCheckValues.SectionName) Then
                                    If OptionalEntryCollect(i).Item(StructCheckValues.SectionName).Contains(StructCheckValues.EntryName) Then
                                        isOptionalEntry = 1
                                    End If
                                End If
                                If (((isOptionalSection) Or (isOptionalEntry)) <> 0) AndAlso ((TypeValue = enTypeValue.ASSENTE) Or (TypeValue = enTypeValue.PRESENTE)) Then
                                    CopylistOptionalEntry = True
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        ' With an empty section or entry name nothing is read. The condition is
                        ' treated as found and tested with the fields it already holds.
                        ParameterFound = True
                    End If
                    ' Only found conditions are tested, and only while no earlier stage has
                    ' failed. The first false result ends the check without a warning.
                    If (ParameterFound AndAlso ConditionOK) Then

                        Dim dummyoperation As String = String.Empty
                        ConditionOK = isTheConditionOk(StructCheckValues, dummyoperation)
                        StructCheckValues.OperationValue = dummyoperation
                        If ConditionOK = False Then Return
                    End If

                Next
            End If

            ' With no condition in any of the three lists the special check is not applied at all,
            ' so a rule must carry at least one condition to produce a warning.
            If ((ListCheckValues Is Nothing) OrElse (ListCheckValues.Count = 0)) AndAlso _
               ((ListCheckStarValues Is Nothing) OrElse (ListCheckStarValues.Count = 0)) AndAlso _
               ((ListCheckIValues Is Nothing) OrElse (ListCheckIValues.Count = 0)) _
               Then
                ConditionOK = False
                Return
            End If

            ' Every precondition passed, so the rule type now decides which warning, if any, is
            ' recorded for Value. The referenced section and entry passed to AddErrorToList come
            ' from the last condition record assigned above.
            If ConditionOK Then
                Select Case TypeValue
                    ' NONE records nothing.
                    Case enTypeValue.NONE
                    Case enTypeValue.OBBLIGATORIO
                        ' For entry rules, OBBLIGATORIO warns on an empty Value. For section rules
                        ' it warns when this file lacks SectionName, passing the result of
                        ' ComputeErrorLineNumber in the value slot.
                        If ControlType = enTypeSpecialCheck.ENTRY Then
                            If Value.Length = 0 Then
                                AddErrorToList(SectionName, EntryName, Value, _
                                               TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                               structCheckValues.SectionName, structCheckValues.EntryName, _
                                               enTypeValue.OBBLIGATORIO)
                            End If
                        ElseIf ControlType = enTypeSpecialCheck.SECTION Then
                            If Not Me.ContainsKey(SectionName) Then
                                AddErrorToList(SectionName, String.Empty, ComputeErrorLineNumber(SectionName), _
                                           TTErrorClass.enErrorCode.ERR_MCTC_SECTION_NOT_FOUND_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                            End If
                        End If
                    Case enTypeValue.VUOTO
                        ' VUOTO is the reverse: a non-empty entry Value, or a section that exists,
                        ' is reported.
                        If ControlType = enTypeSpecialCheck.ENTRY Then
                            If Value.Length > 0 Then
                                AddErrorToList(SectionName, EntryName, Value, _
                                               TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                               structCheckValues.SectionName, structCheckValues.EntryName, _
                                               enTypeValue.VUOTO)
                            End If
                        ElseIf ControlType = enTypeSpecialCheck.SECTION Then
                            If Me.ContainsKey(SectionName) Then
                                AddErrorToList(SectionName, EntryName, ComputeErrorLineNumber(SectionName), _
                                           TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                            End If
                        End If
                    Case enTypeValue.UGUALE
                        ' String.Equals is an ordinal, case-sensitive comparison against the first
                        ' compare value, so CompareValues must hold at least one item.
                        If Not String.Equals(Value, CompareValues.Item(0)) Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.UGUALE, CompareValues.Item(0))
                        End If
                    Case enTypeValue.SUBSTRING_UGUALE
                        ' Here the reference is the value read from the condition entry, not
                        ' CompareValues. A mismatch is reported with the checksum-comparison code.
                        If Not String.Equals(Value, structCheckValues.Value) Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_CHECKSUM_COMPARISON, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.SUBSTRING_UGUALE, structCheckValues.Value)
                        End If
                    Case enTypeValue.DIVERSO
                        ' DIVERSO reports a Value that exactly equals the first compare value.
                        If String.Equals(Value, CompareValues.Item(0)) Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.DIVERSO, CompareValues.Item(0))
                        End If
                    Case enTypeValue.SUBSTRING
                        ' The warning fires when the first compare value does not occur anywhere
                        ' in Value.
                        If Value.IndexOf(CompareValues.Item(0)) = -1 Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.SUBSTRING, CompareValues.Item(0))
                        End If
                    Case enTypeValue.MAGGIORE
                        ' Numeric cases parse both strings as Double through nfi. Before each
                        ' parse, the count of digits after the first "." is stored in
                        ' nfi.NumberDecimalDigits: "12.50" gives 5-2-1 = 2, "7." gives 0, and no
                        ' point gives 0. An empty Value skips the test, and a parse failure caught
                        ' as SystemException is reported as the same warning.
                        Try
                            If Not Value.Equals(String.Empty) Then
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesDouble, valueDouble As Double

                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)
                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesDouble = Convert.ToDouble(CompareValues.Item(0), nfi)

                                ' MAGGIORE requires Value strictly greater: Value "10" against
                                ' "10" is reported, while "10.1" is not.
                                If (valueDouble <= CompareValuesDouble) Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.MAGGIORE, CompareValues.Item(0))
                                End If
                            End If
                        Catch ex As SystemException
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.MAGGIORE, CompareValues.Item(0))
                        End Try
                    Case enTypeValue.MAGGIORE_UGUALE
                        Try
                            If Not Value.Equals(String.Empty) Then
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesDouble, valueDouble As Double
                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)
                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesDouble = Convert.ToDouble(CompareValues.Item(0), nfi)

                                ' MAGGIORE_UGUALE reports only values below the bound, so "10"
                                ' against "10" passes.
                                If (valueDouble < CompareValuesDouble) Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.MAGGIORE_UGUALE, CompareValues.Item(0))
                                End If
                            End If
                        Catch ex As SystemException
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.MAGGIORE_UGUALE, CompareValues.Item(0))
                        End Try
                    Case enTypeValue.MINORE
                        Try
                            If Not Value.Equals(String.Empty) Then
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesDouble, valueDouble As Double
                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)
                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesDouble = Convert.ToDouble(CompareValues.Item(0), nfi)

                                ' MINORE reports values equal to or above the bound, so "10"
                                ' against "10" is reported.
                                If (valueDouble >= CompareValuesDouble) Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.MINORE, CompareValues.Item(0))
                                End If
                            End If
                        Catch ex As SystemException
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.MINORE, CompareValues.Item(0))
                        End Try
                    Case enTypeValue.MINORE_UGUALE
                        Try
                            If Not Value.Equals(String.Empty) Then
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesDouble, valueDouble As Double
                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)
                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesDouble = Convert.ToDouble(CompareValues.Item(0), nfi)

                                ' MINORE_UGUALE reports only values above the bound.
                                If (valueDouble > CompareValuesDouble) Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.MINORE_UGUALE, CompareValues.Item(0))
                                End If
                            End If
                        Catch ex As SystemException
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.MINORE_UGUALE, CompareValues.Item(0))
                        End Try

                    Case enTypeValue.PRESENTE
                        ' PRESENTE warns when EntryName is absent from this file's SectionName, or
                        ' when the fixed stage set the optional-entry flag.
                        If Me.Item(SectionName).Contains(EntryName) = False Or CopylistOptionalEntry = True Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.PRESENTE)
                        End If
                    Case enTypeValue.ASSENTE
                        ' ASSENTE warns when EntryName is present in this file's SectionName, or
                        ' when the optional-entry flag was set.
                        If Me.Item(SectionName).Contains(EntryName) = True Or CopylistOptionalEntry = True Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_REQUIRED, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.ASSENTE)
                        End If
                    Case enTypeValue.DATA_MINORE
                        ' Dates are DDMMYYYY: characters 0-1 are the day, 2-3 the month and 4-7
                        ' the year. A "00" day or month in Value is read as "01", so "00002020"
                        ' becomes 1 January 2020; the compare date gets no such substitution.
                        ' There is no Try here, so a short string or impossible date raises out of
                        ' the method.
                        Dim ValueDay As String = Value.Substring(0, 2)
                        Dim ValueMonth As String = Value.Substring(2, 2)
                        If ValueDay = "00" Then ValueDay = "01"
                        If ValueMonth = "00" Then ValueMonth = "01"
                        Dim dataValue As New Date(Convert.ToInt32(Value.Substring(4, 4)), Convert.ToInt32(ValueMonth), Convert.ToInt32(ValueDay))
                        Dim dataCheck As New Date(Convert.ToInt32(CompareValues.Item(0).Substring(4, 4)), Convert.ToInt32(CompareValues.Item(0).Substring(2, 2)), Convert.ToInt32(CompareValues.Item(0).Substring(0, 2)))
                        ' A Value on or after the reference date is reported, with MINORE as the
                        ' reported kind.
                        If (Date.Compare(dataValue, dataCheck) >= 0) Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.MINORE, CompareValues.Item(0))
                        End If
                    Case enTypeValue.DATA_MAGGIORE
                        Dim ValueDay As String = Value.Substring(0, 2)
                        Dim ValueMonth As String = Value.Substring(2, 2)
                        If ValueDay = "00" Then ValueDay = "01"
                        If ValueMonth = "00" Then ValueMonth = "01"
                        Dim dataValue As New Date(Convert.ToInt32(Value.Substring(4, 4)), Convert.ToInt32(ValueMonth), Convert.ToInt32(ValueDay))
                        Dim dataCheck As New Date(Convert.ToInt32(CompareValues.Item(0).Substring(4, 4)), Convert.ToInt32(CompareValues.Item(0).Substring(2, 2)), Convert.ToInt32(CompareValues.Item(0).Substring(0, 2)))
                        ' A Value on or before the reference date is reported, with MAGGIORE as
                        ' the reported kind.
                        If (Date.Compare(dataValue, dataCheck) <= 0) Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.MAGGIORE, CompareValues.Item(0))
                        End If
                    ' The axle step at the top of the method always turns this type into another
                    ' one or returns, so this case has no work.
                    Case enTypeValue.OBB_ASSECON1RUOTA
                        'gestiti in precedenza

                    Case enTypeValue.CONFRONTO
                        ' CONFRONTO uses OperationString to pick a two-value test, and an
                        ' unmatched OperationString records nothing. Returning on an empty Value
                        ' ends the method, which here equals skipping the test. These branches
                        ' have no Try, so an unparsable number raises out of the method.
                        Select Case OperationString
                            Case TRA
                                If (Value.Equals(String.Empty)) Then Return
                                ' CONFRONTO needs two compare values: the low bound or reference
                                ' first, and the high bound or tolerance second.
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesLowDouble, CompareValuesHightDouble, valueDouble As Double

                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)

                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesLowDouble = Convert.ToDouble(CompareValues.Item(0), nfi)

                                posPointCheck = CompareValues.Item(1).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(1).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(1).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesHightDouble = Convert.ToDouble(CompareValues.Item(1), nfi)

                                ' TRA reports values outside the inclusive range from
                                ' CompareValues(0) to CompareValues(1): with 5 and 10, Value "10"
                                ' passes and "10.5" is reported.
                                If (valueDouble < CompareValuesLowDouble) Or (valueDouble > CompareValuesHightDouble) Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.CONFRONTO_TRA)
                                End If
                            Case OUT
                                If (Value.Equals(String.Empty)) Then Return
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesLowDouble, CompareValuesHightDouble, valueDouble As Double

                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)

                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesLowDouble = Convert.ToDouble(CompareValues.Item(0), nfi)

                                posPointCheck = CompareValues.Item(1).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(1).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(1).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesHightDouble = Convert.ToDouble(CompareValues.Item(1), nfi)

                                ' OUT is the complement: a value inside the inclusive range,
                                ' either bound included, is reported.
                                If (valueDouble >= CompareValuesLowDouble) And (valueDouble <= CompareValuesHightDouble) Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.CONFRONTO_OUT)
                                End If
                            Case ABS_DIFF_MINORE_UGUALE
                                If (Value.Equals(String.Empty)) Then Return
                                Dim posPointValue, posPointCheck As Integer
                                Dim CompareValuesDouble, valueDouble, differenceDouble As Double

                                posPointValue = Value.IndexOf(".")
                                If (posPointValue) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                valueDouble = Convert.ToDouble(Value, nfi)

                                posPointCheck = CompareValues.Item(0).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                CompareValuesDouble = Convert.ToDouble(CompareValues.Item(0), nfi)
                                posPointCheck = CompareValues.Item(1).IndexOf(".")
                                If (posPointCheck) = -1 Then
                                    nfi.NumberDecimalDigits = 0
                                Else
                                    'primo parametro della sottrazione sempre lunghezza striga meno 1
                                    nfi.NumberDecimalDigits = CompareValues.Item(1).Length - (posPointCheck) - 1
                                    'se ottengo un risultato negativo ritorna 0
                                    If (CompareValues.Item(1).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                End If
                                differenceDouble = Convert.ToDouble(CompareValues.Item(1), nfi)


                                ' CompareValues(0) is the reference and CompareValues(1) the
                                ' allowed tolerance. With 100 and 5, "105" (difference 5) passes
                                ' and "106" is reported. "95" also passes because the difference
                                ' is absolute.
                                If Math.Abs(valueDouble - CompareValuesDouble) > differenceDouble Then
                                    AddErrorToList(SectionName, EntryName, Value, _
                                                   TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                   structCheckValues.SectionName, structCheckValues.EntryName, _
                                                   enTypeValue.CONFRONTO)
                                End If

                            Case ABS_DIFF_MAGGIORE
                                If Not Value.Equals(String.Empty) Then
                                    Dim posPointValue, posPointCheck As Integer
                                    Dim CompareValuesDouble, valueDouble, differenceDouble As Double

                                    posPointValue = Value.IndexOf(".")
                                    If (posPointValue) = -1 Then
                                        nfi.NumberDecimalDigits = 0
                                    Else
                                        'primo parametro della sottrazione sempre lunghezza striga meno 1
                                        nfi.NumberDecimalDigits = Value.Length - (posPointValue) - 1
                                        'se ottengo un risultato negativo ritorna 0
                                        If (Value.Length - (posPointValue) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                    End If
                                    valueDouble = Convert.ToDouble(Value, nfi)

                                    posPointCheck = CompareValues.Item(0).IndexOf(".")
                                    If (posPointCheck) = -1 Then
                                        nfi.NumberDecimalDigits = 0
                                    Else
                                        'primo parametro della sottrazione sempre lunghezza striga meno 1
                                        nfi.NumberDecimalDigits = CompareValues.Item(0).Length - (posPointCheck) - 1
                                        'se ottengo un risultato negativo ritorna 0
                                        If (CompareValues.Item(0).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                    End If
                                    CompareValuesDouble = Convert.ToDouble(CompareValues.Item(0), nfi)
                                    posPointCheck = CompareValues.Item(1).IndexOf(".")
                                    If (posPointCheck) = -1 Then
                                        nfi.NumberDecimalDigits = 0
                                    Else
                                        'primo parametro della sottrazione sempre lunghezza striga meno 1
                                        nfi.NumberDecimalDigits = CompareValues.Item(1).Length - (posPointCheck) - 1
                                        'se ottengo un risultato negativo ritorna 0
                                        If (CompareValues.Item(1).Length - (posPointCheck) - 1) < 0 Then nfi.NumberDecimalDigits = 0
                                    End If
                                    differenceDouble = Convert.ToDouble(CompareValues.Item(1), nfi)


                                    ' ABS_DIFF_MAGGIORE needs the difference to exceed the
                                    ' tolerance: with 100 and 5, "105" is reported and "106"
                                    ' passes. An empty Value skips the test.
                                    If Math.Abs(valueDouble - CompareValuesDouble) <= differenceDouble Then
                                        AddErrorToList(SectionName, EntryName, Value, _
                                                       TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                                       structCheckValues.SectionName, structCheckValues.EntryName, _
                                                       enTypeValue.CONFRONTO)
                                    End If
                                End If
                        End Select
                    ' Value must have the reference's length and may differ from it in at most one
                    ' position, and only where Value holds '%' or a letter or digit. Example with
                    ' reference "AB-12": "AB-13" passes, "AC-13" is reported (two differences),
                    ' and "AB_12" is reported because '_' is neither.
                    Case enTypeValue.UGUALE_CON_CHAR_SPECIALE
                        Dim ErrorEvinded As Boolean = False
                        Dim posDimensioneUguale As Boolean = False
                        If (Value.Length) <> CompareValues(0).Length Then
                            ErrorEvinded = True
                        End If
                        If Not ErrorEvinded Then
                            If String.Equals(Value, CompareValues.Item(0)) Then
                                ' An identical Value is accepted at once and ends the method.
                                Return
                            End If
                        End If
                        If Not ErrorEvinded Then
                            Dim i As Integer
                            For i = 0 To Value.Length - 1
                                If Value(i) <> CompareValues(0)(i) Then
                                    If Value(i) = "%"c Or Char.IsLetterOrDigit(Value(i)) Then
                                        If Not posDimensioneUguale Then
                                            posDimensioneUguale = True
                                        Else
                                            ' A second allowed-kind difference flags the error but
                                            ' the scan goes on; a difference at any other
                                            ' character stops it immediately.
                                            ErrorEvinded = True
                                        End If
                                    Else
                                        ErrorEvinded = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        If ErrorEvinded Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.UGUALE_CON_CHAR_SPECIALE)
                        End If
                    ' Mirror of the previous case: a Value of different length never warns. An
                    ' identical Value, or one differing at a single position holding '%' or a
                    ' letter or digit, is reported. Example with reference "AB-12": "AB-13" is
                    ' reported, while "AC-13" is not.
                    Case enTypeValue.DIVERSO_CON_CHAR_SPECIALE
                        Dim estremiUguali As Boolean = False
                        Dim posDimensioneUguale As Boolean = False
                        If (Value.Length) <> CompareValues(0).Length Then
                            Return
                        End If
                        If String.Equals(Value, CompareValues.Item(0)) Then
                            estremiUguali = True
                        End If
                        Dim i As Integer
                        If Not estremiUguali Then
                            For i = 0 To Value.Length - 1
                                If Value(i) <> CompareValues(0)(i) Then
                                    If (Value(i) = "%"c Or Char.IsLetterOrDigit(Value(i))) AndAlso _
                                       Not posDimensioneUguale Then
                                        posDimensioneUguale = True
                                    Else
                                        Exit For
                                    End If

                                End If
                            Next
                            ' After a For loop that runs to completion, the counter equals
                            ' Value.Length. Reaching the end without Exit For therefore means at
                            ' most one allowed difference was found.
                            If i = Value.Length Then
                                estremiUguali = True
                            End If
                        End If
                        If estremiUguali Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.DIVERSO_CON_CHAR_SPECIALE)
                        End If
                    ' Value must be two characters shorter than the reference, start with the
                    ' reference's first character, and have '%' at index 1. Its tail from index 2
                    ' is then matched against the reference from index 4, allowing one difference
                    ' as above; reference characters 1 to 3 are never compared. Example with
                    ' reference "M123AB12": "M%AB12" and "M%AB19" pass, while "X%AB12" is
                    ' reported.
                    Case enTypeValue.UGUALE_CON_CHAR_SPECIALE_2
                        Dim ErrorEvinded As Boolean = False
                        Dim posDimensioneUguale As Boolean = False
                        If (Value.Length) <> (CompareValues.Item(0).Length - 2) Then
                            ErrorEvinded = True
                        End If
                        If Not ErrorEvinded Then
                            'controllo estremi
                            If Not (Value(0) = CompareValues.Item(0)(0)) Then
                                ErrorEvinded = True
                            End If
                            If Not (Value(1) = "%"c) Then
                                ErrorEvinded = True
                            End If

                        End If
                        If Not ErrorEvinded Then
                            Dim sec As String = Value.Substring(2)
                            Dim sec2 As String = CompareValues(0).Substring(4)
                            If sec.Length <> sec2.Length Then
                                ErrorEvinded = True
                            Else
                                Dim i As Integer
                                For i = 0 To sec.Length - 1
                                    If sec(i) <> sec2(i) Then
                                        If sec(i) = "%"c Or Char.IsLetterOrDigit(sec(i)) Then
                                            If Not posDimensioneUguale Then
                                                posDimensioneUguale = True
                                            Else
                                                ErrorEvinded = True
                                            End If
                                        Else
                                            ErrorEvinded = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If ErrorEvinded Then
                            AddErrorToList(SectionName, EntryName, Value, _
                                           TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                           structCheckValues.SectionName, structCheckValues.EntryName, _
                                           enTypeValue.UGUALE_CON_CHAR_SPECIALE_2)
                        End If
                    ' Only a Value two characters shorter than the reference is judged; any other
                    ' length records nothing. A first character different from the reference's, or
                    ' a non-'%' at index 1, sets estremiUguali and so leads to a warning.
                    ' Otherwise the tails from Value index 2 and reference index 4 are compared,
                    ' and a tail equal to within one '%', letter or digit difference is reported
                    ' too.
                    Case enTypeValue.DIVERSO_CON_CHAR_SPECIALE_2
                        Dim estremiUguali As Boolean = False
                        Dim posDimensioneUguale As Boolean = False
                        If (Value.Length) = (CompareValues.Item(0).Length - 2) Then
                            If Not estremiUguali Then
                                'controllo estremi
                                If Not (Value(0) = CompareValues.Item(0)(0)) Then
                                    estremiUguali = True
                                End If
                                If Not (Value(1) = "%"c) Then
                                    estremiUguali = True
                                End If

                            End If
                            If Not estremiUguali Then
                                Dim sec As String = Value.Substring(2)

                                Dim sec2 As String = CompareValues.Item(0).Substring(4)
                                If sec.Length <> sec2.Length Then
                                    Return
                                Else
                                    Dim i As Integer
                                    For i = 0 To sec.Length - 1
                                        If sec(i) <> sec2(i) Then
                                            If (sec(i) = "%"c Or Char.IsLetterOrDigit(sec(i))) AndAlso Not posDimensioneUguale Then
                                                posDimensioneUguale = True
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    ' As above, i equals sec.Length only when the loop ran to its
                                    ' end without Exit For.
                                    If i = sec.Length Then
                                        estremiUguali = True
                                    End If
                                End If
                            End If
                            If estremiUguali Then
                                AddErrorToList(SectionName, EntryName, Value, _
                                               TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, _
                                               structCheckValues.SectionName, structCheckValues.EntryName, _
                                               enTypeValue.DIVERSO_CON_CHAR_SPECIALE_2)
                            End If
                        End If
                End Select
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
