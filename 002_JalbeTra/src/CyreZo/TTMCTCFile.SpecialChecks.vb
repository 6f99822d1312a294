' Checks the special rules written in an MCTC value string against this object's own sections and
' entries, and records warnings and errors through AddErrorToList. The rule text is split on
' dashes into a target-section list, a target-entry list and a check. Each list is then expanded
' with wildcards or index ranges, and every resulting section and entry pair is tested in turn.
' Date, time, emptiness and cross-file checks are evaluated inline. Bracketed comparison rules are
' parsed here and handed to ReadCheckValues, ReadTypeValue and VerifySpecialChecksString, and any
' other check goes to VerifySpecialCheckValue. Several malformed or missing targets end the whole
' verification early, so the pairs that would follow are never checked.
Imports System.Collections.Specialized
Imports JalbeTra.CyreZo.TTErrorClass
Namespace CyreZo
''' <summary>
'''    Classe per la gestione dei files *.MCTC.
'''    I files MCTC sono per la traduzione dei files MCS
''' </summary>
Partial Public Class TTMCTCFile
    Inherits CyreZo


    ''' <summary>
    ''' Verifica i controlli speciali
    ''' </summary>
    Private Sub VerifySpecialChecks(ByVal SpecialCheckValue As String, _
                                    ByVal areChecksForResult As Boolean)
        ' The rule is expected as sections-entries-check, optionally followed by more
        ' dash-separated parts, so "(S1;S2)-(E1;E2)-(1;2)[dec][0]" splits into three parts.
        ' areChecksForResult is not read here; it is only passed on to ReadCheckValues and
        ' CreateCompareValue.
        Dim separator(0) As Char
        separator(0) = "-"c
        Dim Checks() As String = SpecialCheckValue.Split(separator)
        ' With fewer than three parts there is no check to apply, so the method returns without
        ' recording anything.
        If Checks.Length < 3 Then
            Return
        End If
        ' trimChars is the separator array used for the ';' splits of the section and entry lists
        ' further down.
        Dim trimChars(0) As Char
        trimChars(0) = "-"c
        ' A check containing an index token such as "{i-1}" is cut in two by the dash split. For
        ' example, "S-E-(x)[dec]({i-1})" splits into "S", "E", "(x)[dec]({i" and "1})". This step
        ' glues the fourth part back onto the third and blanks it, so Checks(2) becomes
        ' "(x)[dec]({i-1})". Only one such dash is repaired.
        If Checks(2).EndsWith("{i") And Checks.Length > 2 Then
            Checks(2) = Checks(2) & "-" & Checks(3)
            Checks(3) = String.Empty
        End If
        ' After the repair, Checks(0) holds the target sections, Checks(1) the target entries and
        ' Checks(2) the check. Checks(3) and Checks(4) are read only by the SUBSTRING case.
        Dim targetSectionStr As String = Checks(0)
        Dim targetEntryS As String = Checks(1)
        Dim specCheck As String = Checks(2)
        Dim i As Integer
        ' One pair of enclosing parentheses is removed, so "(S1;S2)" and "S1;S2" give the same
        ' list. A text that only starts with "(" or only ends with ")" is left as it is.
        If targetSectionStr.StartsWith("(") AndAlso targetSectionStr.EndsWith(")") Then
            targetSectionStr = targetSectionStr.Substring(1, targetSectionStr.Length - 2)
        End If
        If targetEntryS.StartsWith("(") AndAlso targetEntryS.EndsWith(")") Then
            targetEntryS = targetEntryS.Substring(1, targetEntryS.Length - 2)
        End If
        trimChars(0) = ";"c
        ' Each ';'-separated item becomes one or more section names in targetSectionsColl. Items
        ' may be a suffix pattern "*X", a prefix pattern "X*" or a literal name. Overlapping
        ' patterns can add the same section more than once, and each copy is then checked again.
        Dim targetSections() As String = targetSectionStr.Split(trimChars)
        Dim targetSectionsColl As New StringCollection()
        ' The full list of section names is fetched once and is used only to expand the wildcard
        ' items.
        Dim allSectionsColl As StringCollection = GetSections()
        For i = 0 To targetSections.Length - 1
            ' A leading '*' makes a suffix pattern. The star is stripped in place, so
            ' targetSections(i) holds the bare text during the scan.
            If targetSections(i).StartsWith("*") Then
                targetSections(i) = targetSections(i).Substring(1)
                Dim j As Integer
                For j = 0 To allSectionsColl.Count - 1
                    ' The section is taken when the text occurs in its name and that first
                    ' occurrence ends exactly at the end of the name, so "*_OUT" takes "MAIN_OUT"
                    ' but not "MAIN_OUTX".
                    If allSectionsColl(j).IndexOf(targetSections(i)) <> -1 AndAlso _
                       allSectionsColl(j).IndexOf(targetSections(i)) + targetSections(i).Length = allSectionsColl(j).Length Then
                        targetSectionsColl.Add(allSectionsColl(j))
                    End If
                Next j
            ElseIf targetSections(i).EndsWith("*") Then
                ' A trailing '*' makes a prefix pattern: "CFG*" strips to "CFG" and takes every
                ' section whose name starts with it.
                targetSections(i) = targetSections(i).Substring(0, targetSections(i).Length - 1)
                Dim j As Integer
                For j = 0 To allSectionsColl.Count - 1
                    If allSectionsColl(j).StartsWith(targetSections(i)) Then
                        targetSectionsColl.Add(allSectionsColl(j))
                    End If
                Next j
            Else
                ' A literal name is added without checking that the section exists. Whether it
                ' exists is only tested per section in the final loop.
                targetSectionsColl.Add(targetSections(i))
            End If
        Next i

        ' No section resolved, for example a wildcard that matches nothing, so there is nothing to
        ' check and the method returns.
        If targetSectionsColl.Count = 0 Then
            Return
        End If

        ' cerco le entries target
        trimChars(0) = ";"c
        ' The entry list uses the same ';' separator and the same "*X" and "X*" wildcards. It also
        ' accepts "{...}" index tokens that produce entry names computed from positions.
        Dim targetEntries() As String = targetEntryS.Split(trimChars)
        Dim targetEntriesColl As New StringCollection()
        ' Wildcards and index tokens are resolved only against the entries of the first target
        ' section. With several sections, the same resolved names are then looked up in every
        ' section of the list.
        Dim entryColl As StringCollection = Me(targetSectionsColl(0))
        For i = 0 To targetEntries.Length - 1
            ' Suffix match on entry names, with the same first-occurrence rule as for sections:
            ' the text must appear in the entry and its first occurrence must end the name.
            If targetEntries(i).StartsWith("*") Then
                targetEntries(i) = targetEntries(i).Substring(1)
                Dim j As Integer
                For j = 0 To entryColl.Count - 1
                    Dim pointer As Integer = entryColl(j).IndexOf(targetEntries(i))
                    If pointer <> -1 AndAlso _
                          pointer + targetEntries(i).Length = entryColl(j).Length Then
                        targetEntriesColl.Add(entryColl(j))
                    End If
                Next j
            ElseIf targetEntries(i).EndsWith("*") Then
                ' Prefix match: "ID*" becomes "ID" and takes every entry of the first section
                ' whose name starts with it.
                targetEntries(i) = targetEntries(i).Substring(0, targetEntries(i).Length - 1)
                Dim j As Integer
                For j = 0 To entryColl.Count - 1
                    If entryColl(j).StartsWith(targetEntries(i)) Then
                        targetEntriesColl.Add(entryColl(j))
                    End If
                Next j
            ElseIf targetEntries(i).StartsWith("{") And targetEntries(i).EndsWith("}") Then
                ' leggo i valori target
                ' considero i casi particolari
                If targetEntries(i).Length = 3 Then
                    ' A three-character token can only be "{x}". Only "{i}" produces names; any
                    ' other single letter adds nothing.
                    Dim controlChars As String = targetEntries(i).Substring(1, 1)
                    If controlChars(0) = "i"c Then
                        '   identificatore esteso (i)
                        Dim j As Integer
                        ' endStringControl becomes the position of the first entry made only of
                        ' digits. inizioStringControl becomes the position just before the first
                        ' entry after it that contains a non-digit. Both stay -1 until found. An
                        ' empty entry name counts as digits-only, because the character scan ends
                        ' at once with k equal to its length of 0.
                        Dim endStringControl As Integer = -1
                        Dim inizioStringControl As Integer = -1
                        For j = 0 To entryColl.Count - 1
                            Dim k As Integer
                            ' k stops at the first non-digit character. If every character is a
                            ' digit, k ends equal to the length.
                            For k = 0 To entryColl(j).Count - 1
                                If Not Char.IsDigit(entryColl(j)(k)) Then Exit For
                            Next k
                            ' Only the first digits-only entry is recorded, because later ones
                            ' find endStringControl already set.
                            If k = entryColl(j).Length And endStringControl = -1 Then
                                endStringControl = j
                            End If
                            ' A name with a non-digit seen after the first numeric entry closes
                            ' the run. The run's last position is one before it.
                            If k < entryColl(j).Length And Not endStringControl = -1 Then
                                inizioStringControl = j - 1
                            End If
                            ' Both limits are known, so the scan stops at the first non-digit name
                            ' after the numeric run.
                            If Not endStringControl = -1 And Not inizioStringControl = -1 Then
                                Exit For
                            End If
                        Next j
                        ' The names added are the positions themselves, written as text, not the
                        ' entries stored there. For entries "A","3","4","5","X", endStringControl
                        ' is 1 and inizioStringControl is 3, so "2" and "3" are added. If no
                        ' closing name follows the run, inizioStringControl stays -1 and the range
                        ' is empty.
                        For j = endStringControl + 1 To inizioStringControl
                            targetEntriesColl.Add(j.ToString())
                        Next j
                    End If
                Else
                    Dim targetString As String
                    ' Longer tokens read three characters after the brace, so "{i+2}" gives "i+2":
                    ' the letter, a sign and a one-digit step.
                    targetString = targetEntries(i).Substring(1, 3)
                    If targetString.StartsWith("i") Then
                        '   identificatore esteso (i)
                        Dim incrementoGiusto As Boolean
                        ' A '+' counts upward from the start of the numeric run. Any other sign
                        ' character counts downward from its end.
                        incrementoGiusto = (targetString(1) = "+"c)
                        Dim incremento As Integer = 1
                        Try
                            ' The step is the single character after the sign. If it is not a
                            ' digit the conversion throws, the exception is swallowed, and the
                            ' step stays 1.
                            incremento = Convert.ToInt32(targetString(2).ToString())
                        Catch ex As Exception
                        End Try

                        Dim j As Integer
                        Dim endStringControl As Integer = -1
                        Dim inizioStringControl As Integer = -1
                        ' The same scan as for "{i}" finds the first digits-only entry and the
                        ' position before the first later non-digit entry.
                        For j = 0 To entryColl.Count - 1
                            Dim k As Integer
                            For k = 0 To entryColl(j).Count - 1
                                If Not Char.IsDigit(entryColl(j)(k)) Then Exit For
                            Next k
                            If k = entryColl(j).Length And endStringControl = -1 Then
                                endStringControl = j
                            End If
                            If k < entryColl(j).Length And Not endStringControl = -1 Then
                                inizioStringControl = j - 1
                            End If
                            If Not endStringControl = -1 And Not inizioStringControl = -1 Then
                                Exit For
                            End If
                        Next j

                        If incrementoGiusto Then
                            ' For example, with endStringControl 1 and inizioStringControl 3,
                            ' "{i+2}" adds only "3" and "{i+1}" adds "2" and "3". A step larger
                            ' than the run adds nothing.
                            For j = endStringControl + incremento To inizioStringControl
                                targetEntriesColl.Add(j.ToString())
                            Next j
                        Else
                            ' Counting down, with the same limits, "{i-1}" adds "2" and then "1",
                            ' while "{i-2}" adds only "1". The order of names is from high to low.
                            For j = inizioStringControl - incremento To endStringControl Step -1
                                targetEntriesColl.Add(j.ToString())
                            Next
                        End If
                    End If
                End If
            Else
                ' A literal entry name is kept as written. An empty name, as left by a list like
                ' "E1;;E2", selects a check on the whole section instead of one entry.
                targetEntriesColl.Add(targetEntries(i))
            End If
        Next i

        ' caso entry vuoto e section contiene entry vuoto
        For i = 0 To targetSectionsColl.Count - 1
            ' Marks whether the stored value began with '#'. It is reset for every entry, so one
            ' entry's marker does not carry over to the next.
            Dim logUseSharp As Boolean = False
            ' For a section that does not exist, any non-empty target entry ends the whole method,
            ' not just this section. Only lists made entirely of empty names go on, to the
            ' section-level check.
            If Not ContainsKey(targetSectionsColl(i)) Then
                Dim destA As Integer
                For destA = 0 To targetEntriesColl.Count - 1
                    If targetEntriesColl(destA).Length > 0 Then
                        Return
                    End If
                Next destA
            End If

            Dim j As Integer
            For j = 0 To targetEntriesColl.Count - 1
                logUseSharp = False
                Dim targetEntryControls As enTypeSpecialCheck
                Dim targetValueS As String
                ' An empty entry name means the check applies to the section itself, with an empty
                ' value in place of an entry value.
                If targetEntriesColl(j).Length = 0 Then
                    targetEntryControls = enTypeSpecialCheck.SECTION
                    targetValueS = String.Empty
                Else
                    ' A named entry missing from this section ends the whole method. Sections and
                    ' entries after it in the lists are not checked.
                    If Not Me(targetSectionsColl(i)).Contains(targetEntriesColl(j)) Then
                        Return
                    End If
                    targetEntryControls = enTypeSpecialCheck.ENTRY
                    targetValueS = Me(targetSectionsColl(i), targetEntriesColl(j))
                    ' A value starting with '#' is checked without that character, and logUseSharp
                    ' carries the fact on to the verification routines.
                    If targetValueS.StartsWith("#") Then
                        targetValueS = targetValueS.Remove(0, 1)
                        logUseSharp = True
                    End If
                End If
                Select Case targetEntryControls
                    Case enTypeSpecialCheck.SECTION
                        '   caso controlli su section
                        '   leggo i tipi (oct, dec, hex) per la lista
                        '   leggo il tipo di valore odierno
                        ' OKKIO: SECONDA PARENTESI NON OPZIONALE !!!!!!!!!
                        Dim closeBracketIndex As Integer
                        ' A section-level check must look like "(values)[type]" with an optional
                        ' "[default]". A missing ')' abandons the whole verification, not just
                        ' this pair.
                        closeBracketIndex = specCheck.IndexOf(")"c)
                        If closeBracketIndex = -1 Then
                            Exit Sub
                        End If
                        ' estrazione valori di confronto
                        Dim checkValues As ArrayList = Nothing
                        Dim checkTypesValues As ArrayList = Nothing
                        Dim checkDefaultsValues As ArrayList = Nothing

                        ' The text between the first character and the ')' is passed as the list
                        ' of comparison values, so "(1;2)[dec][0]" hands over "1;2". The opening
                        ' '(' is assumed to be at position 0 and is not checked. The three lists
                        ' are filled by ReadCheckValues.
                        ReadCheckValues(specCheck.Substring(1, closeBracketIndex - 1), _
                                        checkValues, checkTypesValues, checkDefaultsValues, _
                                        areChecksForResult)

                        Dim leftValueS As String
                        ' Everything after the ')' is kept, for example "[dec][0]", and the type
                        ' and default brackets are read from it.
                        leftValueS = specCheck.Substring(closeBracketIndex + 1)

                        ' Despite its name, this index is the first '['. Without a type bracket
                        ' the whole method exits.
                        closeBracketIndex = leftValueS.IndexOf("["c)
                        If closeBracketIndex = -1 Then
                            Exit Sub
                        End If

                        Dim closeBracketIndex2 As Integer
                        closeBracketIndex2 = leftValueS.IndexOf("]"c, closeBracketIndex + 1)
                        If closeBracketIndex2 = -1 Then
                            Exit Sub
                        End If
                        ' The text between the first '[' and the next ']', for example "dec", is
                        ' converted by ReadTypeValue.
                        Dim typeValue As enTypeValue = ReadTypeValue(leftValueS.Substring(closeBracketIndex + 1, _
                                                              closeBracketIndex2 - closeBracketIndex - 1))

                        ' A second '[' after the first one opens the optional default. Its ']' is
                        ' searched from the '[' itself.
                        closeBracketIndex = leftValueS.IndexOf("["c, _
                                                                closeBracketIndex + 1)
                        If closeBracketIndex <> -1 Then
                            closeBracketIndex2 = leftValueS.IndexOf("]"c, _
                                                                    closeBracketIndex)
                        Else
                            closeBracketIndex2 = -1
                        End If

                        Dim defaultValueStr As String
                        If closeBracketIndex2 <> -1 Then
                            defaultValueStr = leftValueS.Substring(closeBracketIndex + 1, _
                                                                   closeBracketIndex2 - closeBracketIndex - 1)
                        Else
                            ' Without a complete second bracket the default is an empty string
                            ' rather than an absent value.
                            defaultValueStr = String.Empty
                        End If

                        ' valuto i/il nuovo/i valore/i
                        Dim defaultValues As New StringCollection()
                        ' Here the default list always holds exactly one string, possibly empty.
                        ' The generic comparison path below instead leaves the list empty when no
                        ' default is written.
                        defaultValues.Add(defaultValueStr)

                        ' The section-level path passes Nothing for the per-value defaults read by
                        ' ReadCheckValues, and an empty list separator.
                        VerifySpecialChecksString(checkValues, _
                                                  typeValue, _
                                                  targetSectionsColl(i), _
                                                  targetEntriesColl(j), _
                                                  targetValueS, _
                                                  targetEntryControls, _
                                                  defaultValues, checkTypesValues, Nothing, _
                                                  logUseSharp, String.Empty)

                    Case enTypeSpecialCheck.ENTRY
                        ' For a named entry, the check text is compared whole against the named
                        ' keyword constants. Anything else falls to the comparison or value check
                        ' at the end.
                        Select Case specCheck
                            Case TODAY_CHECK
                                If Not targetValueS.Length = 0 Then
                                    ' The value must equal today's date written as ddMMyyyy,
                                    ' character for character. An empty value is never reported.
                                    Dim currDateS As String = Date.Now.ToString("ddMMyyyy")
                                    If Not String.Equals(currDateS, targetValueS) Then
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), _
                                                       ComputeErrorLineNumber(targetEntriesColl(j), _
                                                                              targetValueS), _
                                                                              enErrorCode.ERR_MCTC_SPECIAL_CHECK_TODAY, _
                                                                              enErrorType.WARNING_TYPE)
                                    End If

                                End If

                            Case MAGGIORE_TODAY
                                If Not targetValueS.Length = 0 Then
                                    Try
                                        ' The value is read as ddMMyyyy. A day or month of "00" is
                                        ' taken as "01", so a value with both set to zero means
                                        ' the first of January of the year given in the last four
                                        ' digits.
                                        Dim DayS As String = targetValueS.Substring(0, 2)
                                        Dim MonthS As String = targetValueS.Substring(2, 2)
                                        If DayS = "00" Then
                                            DayS = "01"
                                        End If
                                        If MonthS = "00" Then
                                            MonthS = "01"
                                        End If
                                        Dim dtcScadenza As DateTime
                                        dtcScadenza = New Date(Convert.ToInt32(targetValueS.Substring(4, 4)), Convert.ToInt32(MonthS), _
                                                               Convert.ToInt32(DayS))
                                        ' A warning is added when today is on or after the date.
                                        ' So the value passes only when the date is strictly later
                                        ' than today, and a date equal to today is reported as
                                        ' expired.
                                        If Date.Compare(Date.Now.Date, dtcScadenza.Date) >= 0 Then
                                            ' L'informazione e' scaduta, cioe' non e' piu' attendibile-e va' aggiornata
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        ' A value that is too short, not numeric or not a real
                                        ' date is reported with the same expiry warning as an
                                        ' actual past date.
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArithmeticException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case MAGGIORE_UGUALE_TODAY
                                If Not targetValueS.Length = 0 Then
                                    Try
                                        ' Same ddMMyyyy reading as the strictly-later check,
                                        ' including the replacement of "00" for day and month by
                                        ' "01".
                                        Dim DayS As String = targetValueS.Substring(0, 2)
                                        Dim MonthS As String = targetValueS.Substring(2, 2)
                                        If DayS = "00" Then
                                            DayS = "01"
                                        End If
                                        If MonthS = "00" Then
                                            MonthS = "01"
                                        End If
                                        Dim dtcScadenza As DateTime
                                        dtcScadenza = New Date(Convert.ToInt32(targetValueS.Substring(4, 4)), _
                                                               Convert.ToInt32(MonthS), _
                                                               Convert.ToInt32(DayS))

                                        ' Only a date before today is reported, so a date equal to
                                        ' today passes here, unlike the strictly-later check.
                                        If Date.Compare(Date.Now.Date, dtcScadenza.Date) > 0 Then
                                            ' L'informazione e' scaduta, cioe' non e' piu' attendibile-e va' aggiornata
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        ' Parse and range failures all give the expiry warning.
                                        ' ArgumentException also covers an impossible date such as
                                        ' 31 in a 30-day month.
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case END_MONTH_MAGGIORE_UGUALE_TODAY
                                If Not targetValueS.Length = 0 Then
                                    Dim dtcScadenza As DateTime
                                    Dim dtcUltimoGiorMeseScad As DateTime
                                    Try
                                        ' Unlike the checks above, no "00" replacement is made, so
                                        ' a day or month of zero makes the date constructor throw
                                        ' and is reported through the catch blocks.
                                        dtcScadenza = New Date(Convert.ToInt32(targetValueS.Substring(4, 4)), _
                                                               Convert.ToInt32(targetValueS.Substring(2, 2)), _
                                                               Convert.ToInt32(targetValueS.Substring(0, 2)))
                                        ' Day 0 of the next month is the last day of the value's
                                        ' month. A value on the 15th of February in a leap year
                                        ' gives the 29th, and a December value rolls to month 13,
                                        ' which DateSerial resolves to the 31st of December.
                                        dtcUltimoGiorMeseScad = DateSerial(Year(dtcScadenza), Month(dtcScadenza) + 1, 0)

                                        ' The entry is reported only when today is later than the
                                        ' end of the value's month, so any day within that month
                                        ' is still accepted.
                                        If Date.Compare(Date.Now.Date, dtcUltimoGiorMeseScad) > 0 Then
                                            ' L'informazione e' scaduta, cioe' non e' piu' attendibile-e va' aggiornata
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArithmeticException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_EXPIRED, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case MINORE_UGUALE_ONE_YEAR_FROM_TODAY
                                If Not targetValueS.Length = 0 Then
                                    Dim dtcScadenza As DateTime
                                    Try
                                        dtcScadenza = New Date(Convert.ToInt32(targetValueS.Substring(4, 4)), _
                                                               Convert.ToInt32(targetValueS.Substring(2, 2)), _
                                                               Convert.ToInt32(targetValueS.Substring(0, 2)))
                                        ' A date later than exactly one year from today is
                                        ' rejected with the not-permitted warning. A date exactly
                                        ' one year ahead, or any earlier date including past ones,
                                        ' passes.
                                        If dtcScadenza > Date.Now.Date.AddYears(1) Then
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        ' A value that cannot be read as a date gets the same
                                        ' not-permitted warning as a date too far ahead.
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED, enErrorType.WARNING_TYPE)
                                    Catch ex As ArithmeticException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_PERIODIC_CHECK_DATE_NOT_PERMITTED, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case MINORE_TODAY
                                If Not targetValueS.Length = 0 Then
                                    Try
                                        ' Same ddMMyyyy reading with "00" replaced by "01" for day
                                        ' and month.
                                        Dim DayS As String = targetValueS.Substring(0, 2)
                                        Dim MonthS As String = targetValueS.Substring(2, 2)
                                        If DayS = "00" Then
                                            DayS = "01"
                                        End If
                                        If MonthS = "00" Then
                                            MonthS = "01"
                                        End If
                                        Dim dtcScadenza As DateTime
                                        dtcScadenza = New Date(Convert.ToInt32(targetValueS.Substring(4, 4)), Convert.ToInt32(MonthS), _
                                                               Convert.ToInt32(DayS))
                                        ' The warning is raised when the date is today or later,
                                        ' so only a date strictly before today passes.
                                        If Date.Compare(Date.Now.Date, dtcScadenza.Date) <= 0 Then
                                            ' L'informazione e' scaduta, cioe' non e' piu' attendibile-e va' aggiornata
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        ' Unreadable values get the same warning as dates that are
                                        ' not in the past.
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case MINORE_UGUALE_TODAY
                                If Not targetValueS.Length = 0 Then
                                    Try
                                        ' Same ddMMyyyy reading with "00" replaced by "01" for day
                                        ' and month.
                                        Dim DayS As String = targetValueS.Substring(0, 2)
                                        Dim MonthS As String = targetValueS.Substring(2, 2)
                                        If DayS = "00" Then
                                            DayS = "01"
                                        End If
                                        If MonthS = "00" Then
                                            MonthS = "01"
                                        End If
                                        Dim dtcScadenza As DateTime
                                        dtcScadenza = New Date(Convert.ToInt32(targetValueS.Substring(4, 4)), Convert.ToInt32(MonthS), _
                                                               Convert.ToInt32(DayS))

                                        ' Only a date after today is reported, so today and
                                        ' earlier dates pass. This is the inclusive form of the
                                        ' strictly-before check.
                                        If Date.Compare(Date.Now.Date, dtcScadenza.Date) < 0 Then
                                            ' L'informazione e' scaduta, cioe' non e' piu' attendibile-e va' aggiornata
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_TODAY, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case MINORE_UGUALE_NOW
                                If Not targetValueS.Length = 0 Then
                                    Try
                                        ' The value is read as hhmmss and combined with today's
                                        ' date, so "083000" means half past eight this morning.
                                        Dim oraS As String = targetValueS.Substring(0, 2)
                                        Dim minutiS As String = targetValueS.Substring(2, 2)
                                        Dim secondetiS As String = targetValueS.Substring(4, 2)
                                        Dim dtcScadenza As DateTime
                                        dtcScadenza = New Date(Now.Year, _
                                                               Now.Month, _
                                                               Now.Day, _
                                                               Convert.ToInt32(oraS), _
                                                               Convert.ToInt32(minutiS), _
                                                               Convert.ToInt32(secondetiS))

                                        ' The entry is reported while the current time is still
                                        ' earlier than that moment. "000000" never warns, while a
                                        ' late time warns for most of the day.
                                        If Date.Compare(Date.Now, dtcScadenza) < 0 Then
                                            ' L'informazione e' scaduta, cioe' non e' piu' attendibile-e va' aggiornata
                                            AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_NOW, enErrorType.WARNING_TYPE)
                                        End If
                                    Catch ex As FormatException
                                        ' Missing characters, non-digits or an out-of-range hour,
                                        ' minute or second all give the same warning.
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_NOW, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentOutOfRangeException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_NOW, enErrorType.WARNING_TYPE)
                                    Catch ex As ArgumentException
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_MINOR_NOW, enErrorType.WARNING_TYPE)
                                    End Try
                                End If

                            Case VUOTO
                                ' The entry must be empty. Any text left after removing a leading
                                ' '#' is reported.
                                If Not targetValueS.Length = 0 Then
                                    AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), enErrorCode.ERR_MCTC_SPECIAL_CHECK_EMPTY, enErrorType.WARNING_TYPE)

                                End If

                            Case EMPTY_OR_TODAY
                                If Not targetValueS.Length = 0 Then
                                    ' This repeats the today comparison. An empty value passes and
                                    ' any other value must equal today's ddMMyyyy.
                                    Dim currDateS As String = Date.Now.ToString("ddMMyyyy")
                                    If Not String.Equals(currDateS, targetValueS) Then
                                        AddErrorToList(targetSectionsColl(i), targetEntriesColl(j), _
                                                       ComputeErrorLineNumber(targetEntriesColl(j), _
                                                                              targetValueS), _
                                                                              enErrorCode.ERR_MCTC_SPECIAL_CHECK_TODAY, _
                                                                              enErrorType.WARNING_TYPE)
                                    End If

                                End If

                            Case UGUALE_FILE_AC2
                                ' Verifica che con valido con qillo in file .AC2
                                Dim AC2File As TTMCTCFile = CType(ListCheckFileList(AC2), TTMCTCFile)
                                If AC2File Is Nothing Then
                                    ' When the companion file is not loaded, an error rather than
                                    ' a warning is recorded. Its first field is this file's name
                                    ' without extension followed by AC2, and the entry and line
                                    ' fields are empty.
                                    AddErrorToList(IO.Path.GetFileNameWithoutExtension(FileName) & AC2, String.Empty, String.Empty, enErrorCode.ERR_EXTERNALFILE_NOTFOUND, enErrorType.ERROR_TYPE)
                                Else
                                    Dim sectionTempS As String
                                    ' Every section of the companion file is scanned. Exit For
                                    ' leaves only the inner entry loop, so each section holding
                                    ' this entry with a different value adds its own warning.
                                    For Each sectionTempS In AC2File.GetSections()
                                        Dim sectionAC2Coll As StringCollection = AC2File(sectionTempS)
                                        Dim entryAC2S As String
                                        For Each entryAC2S In sectionAC2Coll
                                            ' Entry names are compared with the case-sensitive
                                            ' String.Equals.
                                            If entryAC2S.Equals(targetEntriesColl(j)) Then
                                                Dim entryAC2ValueS As String = AC2File(sectionTempS, entryAC2S)
                                                ' The comparison uses the local value after any
                                                ' leading '#' was removed, against the companion
                                                ' value exactly as stored.
                                                If entryAC2ValueS.Equals(targetValueS) Then
                                                    Exit For
                                                Else
                                                    AddErrorToList(targetSectionsColl(i), _
                                                                   targetEntriesColl(j), _
                                                                   ComputeErrorLineNumber(targetEntriesColl(j), targetValueS), _
                                                                                          enErrorCode.ERR_MCTC_SPECIAL_CHECK_UGUALEAC2, _
                                                                                          enErrorType.WARNING_TYPE)
                                                    Exit For
                                                End If
                                            End If
                                        Next entryAC2S
                                    Next sectionTempS
                                End If

                            Case SUBSTRING
                                ' The part after the check holds "[start,end]". The brackets are
                                ' trimmed off, and Checks(3) is overwritten, so later pairs reread
                                ' the already trimmed text.
                                Checks(3) = Checks(3).Trim({"["c}).Trim({"]"c})
                                Dim startSubstring As Integer = Convert.ToInt32(Checks(3).Substring(0, Checks(3).IndexOf(",")))
                                Dim lenSubstring As Integer = Convert.ToInt32(Checks(3).Substring(Checks(3).IndexOf(",") + 1))
                                ' The length becomes end minus start and is clipped to the
                                ' characters left. "[2,5]" on "ABCDEFG" gives "CDE", and "[2,20]"
                                ' on the same value gives "CDEFG".
                                lenSubstring = lenSubstring - startSubstring
                                If lenSubstring > targetValueS.Length - startSubstring Then
                                    lenSubstring = targetValueS.Length - startSubstring
                                End If
                                ' A start beyond the value's length gives an empty string. A start
                                ' equal to the length gives an empty length-zero Substring.
                                If startSubstring > targetValueS.Length Then
                                    targetValueS = String.Empty
                                Else
                                    targetValueS = targetValueS.Substring(startSubstring, lenSubstring)
                                End If
                                ' caso in substring ci sia' secondo blocco di tipo $(exp)<check>
                                If Checks.Length > 4 Then
                                    ' A fifth part, for example "(1;2)[dec][0]", is a comparison
                                    ' applied to the extracted substring instead of the full
                                    ' value.
                                    specCheck = CStr(Checks(4))
                                    ' Only a part starting with '(' is evaluated. Any other fifth
                                    ' part is ignored and the substring is not checked further.
                                    If specCheck.Chars(0) = "("c Then
                                        ' OKKIO: SECONDA PARENTESI NON OPZIONALE !!!!!!!!!
                                        Dim closeBracketIndex As Integer
                                        ' Parsed like the section-level check: comparison values
                                        ' inside the parentheses, then a "[type]" and an optional
                                        ' "[default]". Missing brackets end the whole method.
                                        closeBracketIndex = specCheck.IndexOf(")"c)
                                        If closeBracketIndex = -1 Then
                                            Exit Sub
                                        End If
                                        ' estrazione valori di confronto
                                        Dim checkValues As ArrayList = Nothing
                                        Dim checkTypesValues As ArrayList = Nothing
                                        Dim checkDefaultsValues As ArrayList = Nothing

                                        ' The content between the parentheses goes to
                                        ' ReadCheckValues, which fills the values, their types and
                                        ' their defaults.
                                        ReadCheckValues(specCheck.Substring(1, closeBracketIndex - 1), _
                                                        checkValues, checkTypesValues, checkDefaultsValues, _
                                                        areChecksForResult)

                                        Dim leftValueS As String
                                        leftValueS = specCheck.Substring(closeBracketIndex + 1)

                                        ' The first '[' after the ')' opens the type bracket, and
                                        ' its absence ends the whole method.
                                        closeBracketIndex = leftValueS.IndexOf("["c)
                                        If closeBracketIndex = -1 Then
                                            Exit Sub
                                        End If

                                        Dim closeBracketIndex2 As Integer
                                        closeBracketIndex2 = leftValueS.IndexOf("]"c, closeBracketIndex + 1)
                                        If closeBracketIndex2 = -1 Then
                                            Exit Sub
                                        End If
                                        ' The type name between the first bracket pair is
                                        ' converted by ReadTypeValue, as in the section-level
                                        ' path.
                                        Dim typeValue As enTypeValue = ReadTypeValue(leftValueS.Substring(closeBracketIndex + 1, _
                                                                              closeBracketIndex2 - closeBracketIndex - 1))


                                        ' The optional second bracket pair gives the default. When
                                        ' it is missing, an empty string is used.
                                        closeBracketIndex = leftValueS.IndexOf("["c, _
                                                                                closeBracketIndex + 1)
                                        If closeBracketIndex <> -1 Then
                                            closeBracketIndex2 = leftValueS.IndexOf("]"c, _
                                                                                    closeBracketIndex)
                                        Else
                                            closeBracketIndex2 = -1
                                        End If

                                        Dim defaultValueStr As String
                                        If closeBracketIndex2 <> -1 Then
                                            defaultValueStr = leftValueS.Substring(closeBracketIndex + 1, _
                                                                                 closeBracketIndex2 - closeBracketIndex - 1)
                                        Else
                                            defaultValueStr = String.Empty
                                        End If

                                        ' valuto i/il nuovo/i valore/i
                                        Dim defaultValues As New StringCollection()
                                        ' As in the section-level path, the default list holds
                                        ' exactly one string, possibly empty.
                                        defaultValues.Add(defaultValueStr)

                                        ' Unlike the section-level call, the per-value defaults
                                        ' from ReadCheckValues are passed on here, and the checked
                                        ' value is the substring, not the whole entry.
                                        VerifySpecialChecksString(checkValues, _
                                                                  typeValue, _
                                                                  targetSectionsColl(i), _
                                                                  targetEntriesColl(j), _
                                                                  targetValueS, _
                                                                  targetEntryControls, _
                                                                  defaultValues, checkTypesValues, checkDefaultsValues, _
                                                                  logUseSharp, String.Empty)

                                    End If
                                End If

                            Case Else
                                ' A check starting with '(' is a comparison rule and is parsed
                                ' here. Any other text is treated as a single-value check by
                                ' VerifySpecialCheckValue.
                                If specCheck.Chars(0) = "("c Then
                                    ' OKKIO: SECONDA PARENTESI NON OPZIONALE !!!!!!!!!
                                    Dim closeBracketIndex As Integer
                                    ' The comparison values run from the first character to the
                                    ' first ')'. Without a ')' the whole method exits.
                                    closeBracketIndex = specCheck.IndexOf(")"c)
                                    If closeBracketIndex = -1 Then
                                        Exit Sub
                                    End If
                                    ' estrazione valori di confronto
                                    Dim checkValues As ArrayList = Nothing
                                    Dim checkTypesValues As ArrayList = Nothing
                                    Dim checkDefaultsValues As ArrayList = Nothing

                                    ' ReadCheckValues receives the text inside the parentheses,
                                    ' for example "1;2" from "(1;2)[dec]", and fills the three
                                    ' lists.
                                    ReadCheckValues(specCheck.Substring(1, closeBracketIndex - 1), _
                                                    checkValues, checkTypesValues, checkDefaultsValues, _
                                                    areChecksForResult)

                                    Dim leftValueS As String
                                    leftValueS = specCheck.Substring(closeBracketIndex + 1)

                                    ' The type must follow in brackets. A missing '[' or ']' ends
                                    ' the whole method.
                                    closeBracketIndex = leftValueS.IndexOf("["c)
                                    If closeBracketIndex = -1 Then
                                        Exit Sub
                                    End If

                                    Dim closeBracketIndex2 As Integer
                                    closeBracketIndex2 = leftValueS.IndexOf("]"c, closeBracketIndex + 1)
                                    If closeBracketIndex2 = -1 Then
                                        Exit Sub
                                    End If
                                    ' The text inside the first bracket pair selects the value
                                    ' type through ReadTypeValue.
                                    Dim typeValue As enTypeValue = ReadTypeValue(leftValueS.Substring(closeBracketIndex + 1, _
                                                                          closeBracketIndex2 - closeBracketIndex - 1))

                                    ' valuto i/il nuovo/i valore/i
                                    Dim defaultValues As New StringCollection()
                                    ' Only the expression branch sets a list separator, through
                                    ' ComputeCheckValue. Every other branch passes it on empty.
                                    Dim listSeparatorS As String = String.Empty
                                    ' A '(' right after the type bracket introduces the default as
                                    ' either a bracketed constant or a braced expression instead
                                    ' of a second "[...]".
                                    If leftValueS.Length > closeBracketIndex2 + 1 AndAlso _
                                       leftValueS.Chars(closeBracketIndex2 + 1) = "("c Then
                                        ' "(" followed by "[" is a constant. For "[dec]([5])" the
                                        ' text handed to CreateCompareValue is "[5]", with the
                                        ' current section and entry names.
                                        If leftValueS.Chars(closeBracketIndex2 + 2) = "["c Then
                                            ' valore costante
                                            closeBracketIndex = closeBracketIndex2 + 1
                                            ' The constant ends at the first ')' of leftValueS.
                                            ' For "[dec]([5])" the '(' is at 5 and the ')' at 9,
                                            ' so three characters starting at 6 are taken.
                                            closeBracketIndex2 = leftValueS.IndexOf(")"c)
                                            If closeBracketIndex2 = -1 Then
                                                Exit Sub
                                            End If
                                            defaultValues.Add(CreateCompareValue(leftValueS.Substring(closeBracketIndex + 1, _
                                                                                                     closeBracketIndex2 - closeBracketIndex - 1), _
                                                                                targetSectionsColl(i), _
                                                                                targetEntriesColl(j), _
                                                                                areChecksForResult))
                                        Else
                                            '   espressione
                                            Dim values() As Double = Nothing
                                            ' valore singolo
                                            Dim value As Double
                                            ' Otherwise the default is an expression. The text
                                            ' passed runs from just after the '(' up to and
                                            ' including the first '}', so "[dec]({i+1})" passes
                                            ' "{i+1}", braces included.
                                            closeBracketIndex = closeBracketIndex2 + 1
                                            closeBracketIndex2 = leftValueS.IndexOf("}"c)
                                            If closeBracketIndex2 = -1 Then
                                                Exit Sub
                                            End If
                                            ' When ComputeCheckValue cannot evaluate the
                                            ' expression, the whole method ends with no report for
                                            ' this or later pairs.
                                            If Not ComputeCheckValue(leftValueS.Substring(closeBracketIndex + 1, _
                                                                                          closeBracketIndex2 - closeBracketIndex), _
                                                                                              value, values, listSeparatorS) Then
                                                Exit Sub
                                            Else
                                                ' A list result adds one default per element.
                                                ' Otherwise the single value is added, each written
                                                ' in general "G" format with nfi so the text does
                                                ' not depend on the current culture.
                                                If values IsNot Nothing Then
                                                    For i1 As Integer = 0 To values.Count - 1
                                                        defaultValues.Add(values(i1).ToString("G", nfi))
                                                    Next i1
                                                Else
                                                    defaultValues.Add(value.ToString("G", nfi))
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Without a parenthesised default, a second "[...]" after
                                        ' the type bracket supplies one literal default value.
                                        closeBracketIndex = leftValueS.IndexOf("["c, _
                                                                                closeBracketIndex + 1)
                                        If closeBracketIndex <> -1 Then
                                            closeBracketIndex2 = leftValueS.IndexOf("]"c, _
                                                                                    closeBracketIndex)
                                        Else
                                            closeBracketIndex2 = -1
                                        End If
                                        If closeBracketIndex2 <> -1 Then
                                            defaultValues.Add(leftValueS.Substring(closeBracketIndex + 1, _
                                                                                   closeBracketIndex2 - closeBracketIndex - 1))
                                        Else
                                            ' When no second bracket pair exists, the default list
                                            ' stays empty rather than holding an empty string as
                                            ' in the section and substring paths.
                                            defaultValues.Clear()
                                        End If
                                    End If
                                    ' The per-value defaults and the separator from the expression
                                    ' branch are passed along with the target names and the value
                                    ' without its '#'.
                                    VerifySpecialChecksString(checkValues, _
                                                              typeValue, _
                                                              targetSectionsColl(i), _
                                                              targetEntriesColl(j), _
                                                              targetValueS, _
                                                              targetEntryControls, _
                                                              defaultValues, checkTypesValues, checkDefaultsValues, _
                                                              logUseSharp, _
                                                              listSeparatorS)
                                Else
                                    ' A check not starting with '(' is handed to
                                    ' VerifySpecialCheckValue as plain text, with the value after
                                    ' '#' removal and the marker flag.
                                    VerifySpecialCheckValue(targetSectionsColl(i), _
                                                            targetEntriesColl(j), _
                                                            specCheck, _
                                                            targetValueS, logUseSharp)
                                End If
                        End Select


                End Select
            Next j
        Next i
    End Sub

End Class

End Namespace
