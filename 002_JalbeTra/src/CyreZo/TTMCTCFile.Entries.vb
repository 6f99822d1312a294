Imports System.IO
Imports System.Collections.Specialized
Imports System.Text.RegularExpressions

Namespace CyreZo

    Partial Public Class TTMCTCFile
        Inherits CyreZo

        ''' <summary>
        ''' Verifica la presenza di tutte le voci per una determinata sezione
        ''' </summary>
        ''' <param name="SectionName">Nome della sezione in esame</param>
        ''' <param name="OptionalEntryCollection">Collection delle voci facoltative per ogni sezione</param>
        ''' <param name="isLastSection">Specifica se è l'ultima sezione in esame</param>
        ''' <returns>False in caso ci siano errori, True altrimenti</returns>
        ''' <remarks>Vengono inseriti errori bloccanti in caso non ci siano sufficienti voci, eccezion fatta per quelle facoltative</remarks>
        Private Function VerifyPresenceAllEntries(ByVal SectionName As String, ByVal OptionalEntryCollection() As Dictionary(Of String, String), ByVal isLastSection As Boolean) As Boolean
            Dim myEntryList As StringCollection = Item(SectionName)
            Dim myFileEntryList As StringCollection

            ' A missing or empty section in the data file is a blocking error.
            If (myEntryList Is Nothing) OrElse (myEntryList.Count = 0) Then
                AddErrorToList(TTErrorClass.enErrorCode.ERR_FILE_FORMAT, TTErrorClass.enErrorType.ERROR_TYPE)
                Return False
            End If

            myFileEntryList = CheckFile.Item(SectionName)
            ' A section missing from the check file is a blocking error, and the message names the
            ' full path of the check file.
            If (myFileEntryList Is Nothing) OrElse (myFileEntryList.Count = 0) Then
                AddErrorToList(TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, System.IO.Path.GetFullPath(CheckFileNameVar))
                Return False
            End If

            Dim bSomeWarnings As Boolean = False
            Dim found As Boolean
            Dim idx As Integer, idx2 As Integer, idxOfF As Integer

            For idx = 0 To myFileEntryList.Count - 1 ' ciclo per ogni voce obbligatoria della MCTC
                idx2 = 0
                found = False
                For idx2 = 0 To myEntryList.Count - 1 'Cerca nelle voci dell'ins file se è presente
                    If String.Equals(myEntryList(idx2), myFileEntryList(idx)) Then
                        found = True
                        ' Each match consumes one file entry. A duplicate entry in the file is
                        ' left behind and is later reported as not required.
                        myEntryList.RemoveAt(idx2) 'Elimina la voce dalla collection: verrà emesso un warning nel caso non si trovi una voce dentro al file
                        Exit For
                    End If
                Next

                'Cerca nelle voci facoltative
                If Not (found) AndAlso (OptionalEntryCollection.Length > 0) Then
                    For idxOfF = 0 To OptionalEntryCollection.Length - 1
                        ' The optional list for a section is a single string, and an entry counts
                        ' as optional when its name occurs anywhere within that string.
                        If OptionalEntryCollection(idxOfF).ContainsKey(SectionName) AndAlso (OptionalEntryCollection(idxOfF)(SectionName).Contains(myFileEntryList(idx))) Then
                            found = True
                            Exit For
                        End If
                    Next
                End If

                If Not found Then
                    AddErrorToList(SectionName, myFileEntryList(idx), -1, TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND, TTErrorClass.enErrorType.WARNING_TYPE)
                    bSomeWarnings = True
                End If
            Next
            If isLastSection Then
                'verifica la presenza delle voci speciali a patto che sia l'ultima sezione
                If CheckFile.ContainsKey(SPECIALPOSITIONENTRY) Then
                    ' Special entries are looked for only among entries that no required entry has
                    ' consumed. If none remain, the first special entry is reported missing.
                    If myEntryList.Count = 0 Then 'verifica che non siano finite le entry per aggiungere le speciali nella giusta posizione
                        AddErrorToList(SectionName, CheckFile(SPECIALPOSITIONENTRY)(0), -1, TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND, TTErrorClass.enErrorType.WARNING_TYPE)
                        Return False
                    End If
                    For idx = 0 To CheckFile(SPECIALPOSITIONENTRY).Count - 1
                        found = False
                        For idx2 = 0 To myEntryList.Count - 1 'Cerca nelle voci dell'ins file se è presente
                            If String.Equals(myEntryList(idx2), CheckFile(SPECIALPOSITIONENTRY)(idx)) Then
                                found = True
                                myEntryList.RemoveAt(idx2) 'Elimina la voce dalla collection: verrà emesso un warning nel caso non si trovi una voce dentro al file
                                Exit For
                            End If
                        Next
                        If Not found Then
                            AddErrorToList(SectionName, CheckFile(SPECIALPOSITIONENTRY)(idx), -1, TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_FOUND, TTErrorClass.enErrorType.WARNING_TYPE)
                            ' The first missing special entry ends the check, so unexpected
                            ' entries in this section are not reported.
                            Return False
                        End If
                    Next
                End If
            End If
            ' Optional entries that are present in the file are removed here so that they are not
            ' warned about as unexpected.
            If myEntryList.Count > 0 AndAlso OptionalEntryCollection.Length > 0 Then
                For idx = 0 To (myEntryList.Count - 1)
                    For idx2 = 0 To OptionalEntryCollection.Length - 1
                        If OptionalEntryCollection(idx2).ContainsKey(SectionName) AndAlso (OptionalEntryCollection(idx2)(SectionName).Contains(myEntryList(idx))) Then
                            myEntryList.RemoveAt(idx)
                            ' Step back so the entry that slid into the removed slot is examined
                            ' on the next pass.
                            idx -= 1
                            Exit For
                        End If
                    Next
                    ' The For limit was fixed when the loop started, so after removals this exit
                    ' stops idx from running past the shrunken list.
                    If myEntryList.Count = 0 OrElse idx + 1 >= myEntryList.Count Then Exit For
                Next
            End If

            'Emette un warning per ogni voce in errore: voci non previste dallo standard MCTC nel file ins
            If myEntryList.Count > 0 Then
                For idx = 0 To (myEntryList.Count - 1)
                    AddErrorToList(SectionName, myEntryList(idx), -1, TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_REQUIRED, TTErrorClass.enErrorType.WARNING_TYPE)
                Next
            End If

            ' Missing required entries and unexpected entries only add warnings, so the result is
            ' still True.
            Return True
        End Function

        ''' <summary>
        ''' Verifica che non siano presenti: 
        ''' - Errori bloccanti
        ''' - Voci non facoltative della sezione FotoTarga.
        ''' </summary>
        Private Function VerifyFileImm() As Boolean
            Dim FotoTargaName As String = FOTOTARGA
            Dim myFotoTargaCollection As StringCollection = Item(FotoTargaName)
            Dim checkboxline As String = Nothing
            Dim foundPrimaLettera As Boolean = False
            Dim idx As Integer = 0

            Dim Asciicode As Integer
            Dim primAscii As Integer = 65
            Dim primAssciMin As Integer = 97
            Dim ultAscii As Integer = 90
            Dim ultAssciMin As Integer = 122

            'Parametri possibili nell'ins: +/ e optional =
            Dim AsciiBarra As Integer = 47
            Dim AsciiEquale As Integer = 61
            Dim AsciiPiu As Integer = 43

            Dim primNumbers As Integer = 48
            Dim ultNumbers As Integer = 57

            Dim valueStr As String
            Dim hasErrors As Boolean = False

            Dim n As Integer

            ' The check stops at the first section other than FotoTarga.
            For Each evalSectionName As String In GetSections() 'Verifica ci siano solo sezioni fototarga: 1 è sempre presente
                If (evalSectionName <> FotoTargaName) Then
                    AddErrorToList(evalSectionName, "", "", TTErrorClass.enErrorCode.ERR_MCTC_SECTIONS_NOT_REQUIRED, TTErrorClass.enErrorType.WARNING_TYPE)
                    Return False
                End If
            Next

            ' The checksum has its own format rules and is checked only after all other entries.
            If (myFotoTargaCollection.Contains(CODICEANTIFALSIFICAZIONEENTRY)) Then 'Elimina la voce di checksum in modo da processarla dopo
                myFotoTargaCollection.Remove(CODICEANTIFALSIFICAZIONEENTRY)
            End If

            For Each contentEntry As String In myFotoTargaCollection
                checkboxline = Item(FotoTargaName, contentEntry)
                ' The warning is recorded against the entry after the short numbered line, not the
                ' short line itself.
                If (hasErrors) Then
                    AddErrorToList(FotoTargaName, contentEntry, checkboxline, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE)
                    Return False
                End If

                ' Only letters, digits, '+', '/' and '=' are accepted. The first other character
                ' ends the check.
                For Each Carattere As Char In checkboxline
                    Asciicode = AscW(Carattere)
                    If Asciicode >= primAscii AndAlso Asciicode <= ultAscii Then
                        'Non serve fare niente
                    ElseIf Asciicode >= primAssciMin AndAlso Asciicode <= ultAssciMin Then
                        'Non serve fare niente
                    ElseIf Asciicode >= primNumbers AndAlso Asciicode <= ultNumbers Then
                        'Non serve fare niente
                    ElseIf (Asciicode = AsciiBarra OrElse Asciicode = AsciiEquale OrElse Asciicode = AsciiPiu) Then
                        'Non serve fare niente
                    Else
                        AddErrorToList(FotoTargaName, contentEntry, checkboxline, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE)
                        Return False
                    End If
                Next

                If checkboxline.Length <> 100 Then     'Ha un valore che non sia una checkbox: caso base

                    If contentEntry = DIMENSIONEORIGINALE Then
                        hasErrors = False
                        ' Values longer than 7 characters are rejected.
                        If checkboxline.Length > 7 Then 'Massima risoluzione 4 cifre x 4 cifre = 16 milioni, max 8 caratteri + 1 che verrà diviso
                            AddErrorToList(FotoTargaName, contentEntry, checkboxline, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE)
                            Return False
                        End If
                    ElseIf checkboxline.Length > 100 Then
                        ' This records the warning without returning, so later entries are still
                        ' checked.
                        AddErrorToList(FotoTargaName, contentEntry, checkboxline, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE)
                    Else
                        ' -1 marks a name that is not numeric. An entry literally named "-1" is
                        ' therefore treated as non-numeric.
                        n = -1
                        Try
                            n = Convert.ToInt32(contentEntry) 'Check se è numerico
                        Catch ex As Exception
                            'Non essendo numerica non serve fare che altri check qui
                        End Try
                        ' A numbered line shorter than 100 characters is tolerated only if it is
                        ' the last entry. Any entry after it fails at the hasErrors check and
                        ' returns False.
                        If n <> -1 Then
                            hasErrors = True
                        Else
                            AddErrorToList(FotoTargaName, contentEntry, checkboxline, TTErrorClass.enErrorCode.ERR_MCTC_ENTRIES_NOT_REQUIRED, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If

                    End If
                Else 'Essere in questo caso significa che è una checkbox. Abbiamo la certezza che sia una checkbox?
                    ' A value of exactly 100 characters is taken as a numbered line, so its entry
                    ' name must be the running count: the first such line must be named 1, the
                    ' next 2, and so on, with no gaps.
                    idx = idx + 1
                    If Not (contentEntry.Equals(idx.ToString)) Then
                        AddErrorToList(FotoTargaName, contentEntry, checkboxline, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                End If

            Next

            valueStr = Item(FotoTargaName, CODICEANTIFALSIFICAZIONEENTRY)
            'Verify the check key
            VerifyValueFormat(FotoTargaName, CODICEANTIFALSIFICAZIONEENTRY, valueStr, True, "K"c, False, MAXLEN_CHECKSUM_ENTRY, 0, enPosition.LAST, Nothing)

            ' Warnings that did not return early, such as over-long values or unexpected entries,
            ' are caught here.
            If ContainsErrorsOrWarnings() Then
                Return False
            End If

            Return foundPrimaLettera
        End Function

        ''' <summary>
        ''' This checks each entry's value against its descriptor in the check file, or against the
        ''' special-position section. Entries found in neither place get no format check here.
        ''' </summary>
        Private Function VerifyAllValuesFormat() As Boolean
            Dim strChecks() As Char
            Dim sectionNames As StringCollection = GetSections()
            ReDim strChecks(0)
            Dim entryCollection As StringCollection
            strChecks(0) = ","c

            For idx As Integer = 0 To sectionNames.Count - 1
                Dim sectionName As String = sectionNames.Item(idx)
                entryCollection = Item(sectionName)
                For idx2 As Integer = 0 To (entryCollection.Count - 1)

                    Dim entryName As String = entryCollection.Item(idx2)
                    Dim checksStr As String
                    Dim evalValueStr As String
                    Dim evalList() As String

                    If CheckFile.ContainsKey(sectionName) And CheckFile.Item(sectionName).Contains(entryName) Then
                        checksStr = CheckFile.Item(sectionName, entryName) 'Valore della voce in esame nel file CheckVarMCTC
                        CheckFile.ContainsErrorsOrWarnings()

                        ' The pattern is anchored, so the match length equals the string length
                        ' only when the whole descriptor fits. A bad descriptor is a blocking
                        ' error and stops every remaining check.
                        If Regex.Match(checksStr, RegexCheckValueString).Length <> checksStr.Length Then
                            AddErrorToList(sectionName, entryCollection.Item(idx2), -1, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.ERROR_TYPE, Path.GetFullPath(CheckFile.FileName))
                            Return False
                        End If

                        ' For example, "1,A,0,10,20" gives must = True, alfa = 'A', notRipetibile
                        ' = False, a name limit of 10 and a value limit of 20.
                        evalList = checksStr.Split(strChecks)

                        Dim must As Boolean
                        If (evalList(0).Chars(0) = "1"c) Then
                            must = True
                        Else
                            must = False
                        End If
                        Dim alfa As Char = evalList(1).Chars(0)
                        Dim notRipetibile As Boolean
                        If (evalList(2).Chars(0) = "1"c) Then
                            notRipetibile = True
                        Else
                            notRipetibile = False
                        End If

                        ' The pattern allows any number of digits, so a length beyond the Int32
                        ' range throws OverflowException here instead of being recorded.
                        Dim maxNumCharName As Integer = Convert.ToInt32(evalList(3))
                        Dim maxNumCharValue As Integer = Convert.ToInt32(evalList(4))

                        evalValueStr = Item(sectionName, entryCollection.Item(idx2))

                        ' The result is not used. Failures count only through the error list
                        ' checked at the end.
                        VerifyValueFormat(sectionName, entryCollection.Item(idx2), evalValueStr, must, alfa, notRipetibile, maxNumCharName, maxNumCharValue, CyreZo.enPosition.NONE, evalList)

                    ElseIf CheckFile.ContainsKey(SPECIALPOSITIONENTRY) And CheckFile.Item(SPECIALPOSITIONENTRY).Contains(entryCollection.Item(idx2)) Then
                        'Caso speciale per le voci previste da MCTC ma non presenti nel CheckFile

                        Dim specialPosValueStr As String = Item(sectionName, entryCollection.Item(idx2))
                        checksStr = CheckFile.Item(SPECIALPOSITIONENTRY, entryCollection.Item(idx2))

                        Dim checksStrSpecialPosEntry() As String = checksStr.Split(strChecks)
                        Dim alfaSpeciale As Char

                        If (checksStrSpecialPosEntry.Length) > 0 Then
                            alfaSpeciale = checksStrSpecialPosEntry(0).Chars(0)
                        Else
                            alfaSpeciale = "K"c
                        End If
                        Dim notRipetibileSpeciale As Boolean = False 'Setta notRipetibile

                        Dim maxNumCharValueSpeciale As Integer = MAXLEN_CHECKSUM_ENTRY 'FORMATO della checkentry come ANNOCCSS
                        Dim posSpeciale As enPosition

                        ' A special descriptor is validated only when it has at least two fields.
                        ' For example, "K,LAST" gives type 'K' and position LAST.
                        If checksStrSpecialPosEntry.Length > 1 Then
                            Select Case checksStrSpecialPosEntry(1)
                                Case LAST
                                    posSpeciale = enPosition.LAST
                                Case Else
                                    posSpeciale = enPosition.NONE
                            End Select

                            VerifyValueFormat(sectionName, entryCollection.Item(idx2), specialPosValueStr, True, alfaSpeciale, notRipetibileSpeciale, maxNumCharValueSpeciale, 0, posSpeciale, checksStrSpecialPosEntry)
                        End If

                    End If
                Next
            Next
            ' Errors and warnings recorded before this call also make the result False.
            If Me.ContainsErrorsOrWarnings Then
                Return False
            End If
            Return True
        End Function

    End Class

End Namespace
