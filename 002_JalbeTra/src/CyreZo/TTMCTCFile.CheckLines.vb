' Parses the check-condition syntax of TTMCTCFile into check records and validates section lists.
' ReadCheckValues splits a line on semicolons, parses each plain condition itself and hands every
' other condition to ReadCheckAndComputeValue. The results are sorted into three caller-supplied
' ArrayLists, which are cleared or created first. ReadCheckAndComputeValue reads values from this
' file or from files in ListCheckFileList, combines them numerically and stores the result as the
' literal value of a check record. It changes the shared nfi format object, and that change stays
' after it returns. VerifyListOfSections tests each entry's section list against ContainsKey, and
' ReadTypeValue turns a type word into enTypeValue.
Imports System.IO
Imports System.Math

Namespace CyreZo
    Partial Public Class TTMCTCFile : Inherits CyreZo

#Region "Check Conditions Reader"

        ''' <summary>
        ''' Returns True only when every entry in ListEntries names at least one section for which
        ''' ContainsKey is True, so an empty ListEntries gives True. The sections come from
        ''' CheckFile with the LISTOFSECTIONS key as comma-separated text.
        ''' </summary>
        Private Function VerifyListOfSections(ByVal ListEntries As Collections.Specialized.StringCollection) As Boolean

            Dim i As Integer
            Dim j As Integer
            Dim Entry As String
            Dim Entries As String()

            For i = 0 To ListEntries.Count - 1

                'legge le sezioni di un Entry
                Entry = CheckFile(LISTOFSECTIONS, ListEntries(i))

                ' Empty items are dropped, so "A,,B" gives {"A","B"}. An entry whose list is empty
                ' gives no items, the loop below never runs, and j stays 0, which equals the
                ' length and fails the check.
                Entries = Entry.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                For j = 0 To Entries.Length - 1

                    ' Leaving early keeps j below Entries.Length, and that is how the test after
                    ' the loop tells a match from a full scan.
                    If ContainsKey(Entries(j)) Then Exit For

                Next

                ' A single entry with no matching section rejects the whole list.
                If j = Entries.Length Then
                    Return False
                End If

            Next

            Return True

        End Function

#Region "Read And Compute Check Values Function"

        ''' <summary>
        ''' Parses one computed condition and, on success, appends one record to ListCheck. The
        ''' expected shape is one skipped character, then the function symbol, then "{...}" holding
        ''' colon-separated bracketed references, then one character and bracketed operator and
        ''' optional value. Returns False without adding anything when a brace is missing, when a
        ''' recognised function meets an empty referenced value, or when no type is read.
        ''' </summary>
        Private Function ReadCheckAndComputeValue(ByVal line As String, _
                                                  ByRef ListCheck As ArrayList) As Boolean

            Dim indexEndSymbol As Integer
            Dim symbolsList() As String
            Dim indexBeginSymbol As Integer
            Dim TokensList As Collections.Specialized.StringCollection
            Dim isOKToken As Boolean
            Dim checkToken As strSpecialCheckValues
            Dim symbol As String
            Dim typeValue As String

            ' Everything between the first character and the first '{' is the function symbol. The
            ' first character itself is skipped.
            indexBeginSymbol = line.IndexOf("{"c)
            If indexBeginSymbol = -1 Then
                Return False
            End If

            symbol = line.Substring(1, indexBeginSymbol - 1)

            ' From here on, line holds only the text after '{'.
            line = line.Substring(indexBeginSymbol + 1, line.Length - indexBeginSymbol - 1)

            indexEndSymbol = line.IndexOf("}"c)
            If indexEndSymbol = -1 Then
                Return False
            End If

            ' Skips the '}' and the one character after it. The rest holds the bracketed operator
            ' and value, so "[op][7]" later splits into {"op","7"}.
            Dim rightEqual As String = line.Substring(indexEndSymbol + 2)

            line = line.Substring(0, indexEndSymbol)

            Dim rigthEqualSymbols() As String
            typeValue = String.Empty

            ' Each reference is one colon-separated item of the form "[file
            ' key,section,entry,type]". Empty items are dropped.
            Dim values() As String = line.Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)

            'inizializza collection per la memorizzazione dei tokens
            TokensList = New Collections.Specialized.StringCollection

            Dim i As Integer
            Dim j As Integer
            Dim indexDotPosition As Integer
            Dim value As Double
            Dim file As TTMCTCFile
            Dim k As Integer

            isOKToken = True
            For i = 0 To values.Length - 1

                'elimina le prime e le ultime parentesi quadre
                values(i) = values(i).Substring(1, values(i).Length - 2)

                ' Once the outer brackets are cut off, the item must split into exactly four comma
                ' fields. Any other count marks the expression bad and skips the whole computation
                ' below, leaving value at 0.
                symbolsList = values(i).Split(","c)

                If symbolsList.Length = 4 Then

                    ' An empty file field reads from this file. Otherwise the field is a key into
                    ' ListCheckFileList.
                    If symbolsList(0).Length = 0 Then
                        file = Me
                    Else
                        file = CType(ListCheckFileList(symbolsList(0)), TTMCTCFile)
                    End If

                    ' The file's default indexer, given the second and third fields, supplies the
                    ' text value. Tokens keep the order of the references, and that order matters
                    ' for DIFF and ABS_DIFF.
                    TokensList.Add(file(symbolsList(1), symbolsList(2)))

                    ' Only the first reference's type field is kept; the type fields of later
                    ' references are ignored.
                    If typeValue.Length = 0 Then
                        typeValue = symbolsList(3)
                    End If

                Else
                    isOKToken = False
                End If

            Next

            ' When any reference was malformed, no function runs, yet the record is still built
            ' below with value 0.
            If isOKToken Then

                ' A symbol that matches none of the three cases also leaves value at 0.
                Select Case symbol

                    Case ABS_DIFF

                        'controlla che siano presenti tutti i token
                        For j = 0 To TokensList.Count - 1
                            ' An empty value in any reference rejects the whole condition before
                            ' any number is parsed.
                            If TokensList(j).Length = 0 Then
                                Return False
                            End If
                        Next

                        indexDotPosition = TokensList(0).IndexOf(".")
                        If indexDotPosition = -1 Then
                            nfi.NumberDecimalDigits = 0
                        Else
                            nfi.NumberDecimalDigits = TokensList(0).Length - indexDotPosition - 1
                            If TokensList(0).Length - indexDotPosition - 1 < 0 Then
                                nfi.NumberDecimalDigits = 0
                            End If
                        End If

                        ' The first token is the starting value that the later tokens are
                        ' subtracted from.
                        value = Convert.ToDouble(TokensList(0), nfi)

                        For j = 1 To TokensList.Count - 1

                            indexDotPosition = TokensList(j).IndexOf(".")

                            If indexDotPosition = -1 Then
                                nfi.NumberDecimalDigits = 0
                            Else
                                nfi.NumberDecimalDigits = TokensList(j).Length - indexDotPosition - 1
                                If TokensList(j).Length - indexDotPosition - 1 < 0 Then
                                    nfi.NumberDecimalDigits = 0
                                End If
                            End If

                            value = value - Convert.ToDouble(TokensList(j), nfi)

                            ' Abs is applied after each subtraction, so the result is folded step
                            ' by step. For example, "10.5","3.25","2" gives |10.5-3.25| = 7.25,
                            ' then |7.25-2| = 5.25, which is printed with 0 decimals because "2"
                            ' has none.
                            value = Abs(value)

                        Next

                    ' Works like ABS_DIFF without Abs: "10","3","2" gives 10-3-2 = 5, and the
                    ' result may be negative.
                    Case DIFF

                        'controlla che siano presenti tutti i token
                        For k = 0 To TokensList.Count - 1
                            If TokensList(k).Length = 0 Then
                                Return False
                            End If
                        Next

                        indexDotPosition = TokensList(0).IndexOf(".")
                        If indexDotPosition = -1 Then
                            nfi.NumberDecimalDigits = 0
                        Else
                            nfi.NumberDecimalDigits = TokensList(0).Length - indexDotPosition - 1
                            If TokensList(0).Length - indexDotPosition - 1 < 0 Then
                                nfi.NumberDecimalDigits = 0
                            End If
                        End If

                        value = Convert.ToDouble(TokensList(0), nfi)

                        For k = 1 To TokensList.Count - 1

                            indexDotPosition = TokensList(k).IndexOf(".")

                            If indexDotPosition = -1 Then
                                nfi.NumberDecimalDigits = 0
                            Else
                                nfi.NumberDecimalDigits = TokensList(k).Length - indexDotPosition - 1
                                If TokensList(k).Length - indexDotPosition - 1 < 0 Then
                                    nfi.NumberDecimalDigits = 0
                                End If
                            End If

                            value = value - Convert.ToDouble(TokensList(k), nfi)

                        Next

                    ' Averages all tokens. For example, "1.5","2.5" gives 4 / 2 = 2, printed as
                    ' "2.0" because the last token has one decimal.
                    Case MEAN

                        'controlla che siano presenti tutti i token
                        For k = 0 To TokensList.Count - 1
                            If TokensList(k).Length = 0 Then
                                Return False
                            End If
                        Next

                        ' The sum starts at 0 here because this loop, unlike the two above,
                        ' includes the first token.
                        value = 0

                        For k = 0 To TokensList.Count - 1

                            indexDotPosition = TokensList(k).IndexOf(".")

                            If indexDotPosition = -1 Then
                                nfi.NumberDecimalDigits = 0
                            Else
                                nfi.NumberDecimalDigits = TokensList(k).Length - indexDotPosition - 1
                                If TokensList(k).Length - indexDotPosition - 1 < 0 Then
                                    nfi.NumberDecimalDigits = 0
                                End If
                            End If

                            value = value + Convert.ToDouble(TokensList(k), nfi)

                        Next

                        value = value / TokensList.Count

                End Select

            End If


            ' A computed record has no extern file, section or entry; its value is the literal
            ' result text.
            checkToken = New strSpecialCheckValues
            checkToken.ExternFileNameExtension = String.Empty
            checkToken.EntryName = String.Empty
            checkToken.isExternFile = False

            ' "[op][7]" gives {"op","7"}, while "[op]" gives only the operator.
            rigthEqualSymbols = rightEqual.Split(New Char() {"["c, "]"c}, StringSplitOptions.RemoveEmptyEntries)

            'legge il simbolo dell'operazione
            Select Case rigthEqualSymbols(0)
                Case VUOTO : checkToken.OperationSymbol = enOperationSymbol.VUOTO
                Case UGUALE : checkToken.OperationSymbol = enOperationSymbol.UGUALE
                Case MAGGIORE : checkToken.OperationSymbol = enOperationSymbol.MAGGIORE
                Case MAGGIORE_UGUALE : checkToken.OperationSymbol = enOperationSymbol.MAGGIORE_UGUALE
                Case MINORE : checkToken.OperationSymbol = enOperationSymbol.MINORE
                Case MINORE_UGUALE : checkToken.OperationSymbol = enOperationSymbol.MINORE_UGUALE
                Case DIVERSO : checkToken.OperationSymbol = enOperationSymbol.DIVERSO
                Case STRUMENTALE : checkToken.OperationSymbol = enOperationSymbol.STRUMENTALE
                Case MANUALE : checkToken.OperationSymbol = enOperationSymbol.MANUALE
                Case _AND : checkToken.OperationSymbol = enOperationSymbol._AND
                Case NOT_AND : checkToken.OperationSymbol = enOperationSymbol.NOT_AND

                Case LUNGHEZZA_MAGGIORE : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_MAGGIORE
                Case LUNGHEZZA_MINORE : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_MINORE
                Case LUNGHEZZA_DIVERSA : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_DIVERSA
                Case LUNGHEZZA_UGUALE : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_UGUALE
                Case SUBSTRING : checkToken.OperationSymbol = enOperationSymbol.SUBSTRING
                Case INIZIO_DIVERSO : checkToken.OperationSymbol = enOperationSymbol.INIZIO_DIVERSO
                Case INIZIO_UGUALE : checkToken.OperationSymbol = enOperationSymbol.INIZIO_UGUALE

                ' Operator text that is not recognised maps to NONE instead of failing the
                ' condition.
                Case Else : checkToken.OperationSymbol = enOperationSymbol.NONE
            End Select

            checkToken.SectionName = String.Empty
            ' When no type field was read, or the first one was empty, the condition fails and
            ' nothing is added to ListCheck.
            If typeValue.Length = 0 Then
                Return False
            End If
            ' Only the first character of the type field is stored.
            checkToken.TypeValue = typeValue(0)

            ' Format "N" uses nfi.NumberDecimalDigits as last set above, together with nfi's group
            ' separator, so 5.25 with 0 digits is written "5".
            checkToken.Value = value.ToString("N", nfi)


            ' The optional second bracketed piece is the comparison value; without it the value is
            ' empty.
            If rigthEqualSymbols.Length > 1 Then
                checkToken.OperationValue = rigthEqualSymbols(1)
            Else
                checkToken.OperationValue = String.Empty
            End If
            ListCheck.Add(checkToken)

            Return True

        End Function

#End Region

#Region "Read Check Values Function"

        ''' <summary>
        ''' Parses one semicolon-separated line of conditions into three lists. Wildcard checks go
        ''' to ListStarCheck, checks whose entry is wrapped in braces go to ListICheckValues, and
        ''' everything else goes to ListCheck. The lists are ByRef, so a caller may pass Nothing and
        ''' get new lists. When areChecksForResult is True, a condition made of the reference alone,
        ''' with no operator, is accepted.
        ''' </summary>
        Private Sub ReadCheckValues(ByVal line As String, _
                                    ByRef ListCheck As ArrayList, _
                                    ByRef ListStarCheck As ArrayList, _
                                    ByRef ListICheckValues As ArrayList, _
                                    ByVal areChecksForResult As Boolean)

            Dim indexColon As Integer
            Dim isOKToken As Boolean
            Dim checkToken As strSpecialCheckValues

            'Se la lista è già allocata svuotala altrimenti allocala
            If ListCheck Is Nothing Then
                ListCheck = New ArrayList
            Else
                ListCheck.Clear()
            End If

            'Se la lista è già allocata svuotala altrimenti allocala
            If ListStarCheck Is Nothing Then
                ListStarCheck = New ArrayList
            Else
                ListStarCheck.Clear()
            End If

            'Se la lista è già allocata svuotala altrimenti allocala
            If ListICheckValues Is Nothing Then
                ListICheckValues = New ArrayList
            Else
                ListICheckValues.Clear()
            End If

            Dim separators(0) As Char
            separators(0) = ";"c
            ' Empty pieces, such as those from ";;" or a trailing ';', are dropped.
            Dim tokens() As String = line.Split(separators, StringSplitOptions.RemoveEmptyEntries)

            'scansione dei tokens
            Dim i As Integer
            For i = 0 To tokens.Length - 1

                'sono degli expr separati da virgole
                indexColon = tokens(i).IndexOf(","c)

                ' A first comma at index 1 means one leading character and an empty file field; at
                ' index 5 it means a four-character file field. Any other position sends the token
                ' to ReadCheckAndComputeValue.
                If indexColon = 1 Or indexColon = 5 Then

                    checkToken = New strSpecialCheckValues
                    isOKToken = True

                    Dim separ(1) As Char

                    separ(0) = "["c
                    separ(1) = "]"c

                    ' For example, "[,SEC,ENT,T][op][5]" gives {",SEC,ENT,T","op","5"}: reference,
                    ' operator and value.
                    Dim tokenExpr() As String = tokens(i).Split(separ, StringSplitOptions.RemoveEmptyEntries)
                    ' Three pieces are expected by default. The operators VUOTO, MANUALE and
                    ' STRUMENTALE take no value, so they need two.
                    Dim nTokens As Integer = 3

                    ' A result check may be just the reference. It then gets an empty value, and
                    ' below it gets no operator.
                    If areChecksForResult And tokenExpr.Length = 1 Then
                        checkToken.OperationValue = String.Empty
                    ElseIf tokenExpr.Length > 1 Then
                        If String.Equals(tokenExpr(1), VUOTO) Then
                            nTokens = 2
                            checkToken.OperationValue = String.Empty
                        End If

                        If String.Equals(tokenExpr(1), MANUALE) Then
                            nTokens = 2
                            checkToken.OperationValue = MANUALE
                        End If

                        If String.Equals(tokenExpr(1), STRUMENTALE) Then
                            nTokens = 2
                            checkToken.OperationValue = STRUMENTALE
                        End If
                    End If

                    ' A wrong piece count rejects only this condition; the other conditions on the
                    ' line still go through.
                    If tokenExpr.Length = nTokens Or (areChecksForResult And tokenExpr.Length = 1) Then

                        separators(0) = ","c
                        ' Reusing separators, which now holds ',', splits the reference into file
                        ' list, section, entry and type. RemoveEmptyEntries is not used, so an
                        ' empty file field still counts as a field.
                        Dim tokenExprExpr() As String = tokenExpr(0).Split(separators)

                        If tokenExprExpr.Length = 4 Then

                            'check if "in altro file"
                            If tokenExprExpr(0).Length = 0 Then
                                checkToken.isExternFile = False
                            Else
                                checkToken.isExternFile = True

                                ' The file field may list several extensions separated by '|'. The
                                ' first one whose file exists, built from Me.FileName with that
                                ' extension, is taken; if none exists, the first one stays. For
                                ' example, "aa|bb" with only the .bb file present gives "bb".
                                Dim ExternFileExtension() As String = Split(tokenExprExpr(0), "|")

                                For j As Integer = 0 To ExternFileExtension.Length - 1
                                    checkToken.ExternFileNameExtension = ExternFileExtension(0)
                                    If IO.File.Exists(IO.Path.ChangeExtension(Me.FileName, ExternFileExtension(j))) Then
                                        checkToken.ExternFileNameExtension = ExternFileExtension(j)
                                        Exit For
                                    End If
                                Next
                            End If

                            ' Section and entry are stored unchecked, and the routing at the end
                            ' looks at them.
                            checkToken.SectionName = tokenExprExpr(1)
                            checkToken.EntryName = tokenExprExpr(2)
                            ' The type must be a single character; a longer or empty one rejects
                            ' the condition.
                            If tokenExprExpr(3).Length <> 1 Then
                                isOKToken = False
                            Else
                                checkToken.TypeValue = tokenExprExpr(3)(0)
                            End If

                        Else
                            isOKToken = False
                        End If

                    Else
                        isOKToken = False
                    End If

                    ' A result-only check skips this block, so its OperationSymbol is never set
                    ' here.
                    If isOKToken And Not (areChecksForResult And tokenExpr.Length = 1) Then

                        ' tokenExpr(1) exists here because nTokens is at least 2 and the piece
                        ' count has matched.
                        Select Case (tokenExpr(1))

                            Case VUOTO : checkToken.OperationSymbol = enOperationSymbol.VUOTO

                            Case UGUALE : checkToken.OperationSymbol = enOperationSymbol.UGUALE
                            Case MAGGIORE : checkToken.OperationSymbol = enOperationSymbol.MAGGIORE
                            Case MAGGIORE_UGUALE : checkToken.OperationSymbol = enOperationSymbol.MAGGIORE_UGUALE
                            Case MINORE : checkToken.OperationSymbol = enOperationSymbol.MINORE
                            Case MINORE_UGUALE : checkToken.OperationSymbol = enOperationSymbol.MINORE_UGUALE
                            Case DIVERSO : checkToken.OperationSymbol = enOperationSymbol.DIVERSO
                            Case STRUMENTALE : checkToken.OperationSymbol = enOperationSymbol.STRUMENTALE
                            Case MANUALE : checkToken.OperationSymbol = enOperationSymbol.MANUALE
                            Case _AND : checkToken.OperationSymbol = enOperationSymbol._AND
                            Case NOT_AND : checkToken.OperationSymbol = enOperationSymbol.NOT_AND

                            Case LUNGHEZZA_MAGGIORE : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_MAGGIORE
                            Case LUNGHEZZA_MINORE : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_MINORE
                            Case LUNGHEZZA_DIVERSA : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_DIVERSA
                            Case LUNGHEZZA_UGUALE : checkToken.OperationSymbol = enOperationSymbol.LUNGHEZZA_UGUALE
                            Case SUBSTRING : checkToken.OperationSymbol = enOperationSymbol.SUBSTRING
                            Case INIZIO_DIVERSO : checkToken.OperationSymbol = enOperationSymbol.INIZIO_DIVERSO
                            Case INIZIO_UGUALE : checkToken.OperationSymbol = enOperationSymbol.INIZIO_UGUALE

                            Case Else : checkToken.OperationSymbol = enOperationSymbol.NONE

                        End Select

                        ' tokenExpr(nTokens - 1) is the last expected piece. In the two-piece
                        ' forms it is VUOTO, MANUALE or STRUMENTALE, so OperationValue ends up
                        ' empty and replaces the value set earlier. Otherwise the third piece is
                        ' the value.
                        If Not String.Equals(tokenExpr(nTokens - 1), VUOTO) _
                        AndAlso Not String.Equals(tokenExpr(nTokens - 1), STRUMENTALE) _
                        AndAlso Not String.Equals(tokenExpr(nTokens - 1), MANUALE) _
                        Then
                            checkToken.OperationValue = tokenExpr(2)
                        Else
                            checkToken.OperationValue = String.Empty
                        End If
                    End If

                    If isOKToken Then

                        ' The order of these tests matters: a '*' at either end of the section or
                        ' the entry wins over braces. For example, entry "*AB" goes to
                        ' ListStarCheck, "{AB}" to ListICheckValues and "AB" to ListCheck.
                        If checkToken.SectionName.StartsWith("*") Or checkToken.SectionName.EndsWith("*") Then

                            ListStarCheck.Add(checkToken)

                        ElseIf checkToken.EntryName.StartsWith("*") Or checkToken.EntryName.EndsWith("*") Then

                            ListStarCheck.Add(checkToken)

                        ElseIf checkToken.EntryName.StartsWith("{") And checkToken.EntryName.EndsWith("}") Then

                            ListICheckValues.Add(checkToken)

                        Else
                            ListCheck.Add(checkToken)
                        End If

                    End If

                Else
                    'cerca delle condizioni con le quadre

                    If Not ReadCheckAndComputeValue(tokens(i), ListCheck) Then
                        ' A failed computed condition discards the whole line, including
                        ' conditions already accepted, and ends parsing. A bad plain condition, by
                        ' contrast, is only skipped.
                        ListCheck.Clear()
                        ListStarCheck.Clear()
                        ListICheckValues.Clear()

                        Exit Sub
                    End If

                End If

            Next

        End Sub

#End Region

#Region "Read TypeValue Function"

        ''' <summary>
        ''' Maps a type word to enTypeValue by matching it against the named constants. Any text
        ''' that matches none of them gives NONE instead of an error.
        ''' </summary>
        Private Function ReadTypeValue(ByVal line As String) As enTypeValue

            Select Case line

                Case OBBLIGATORIO : Return enTypeValue.OBBLIGATORIO
                Case VUOTO : Return enTypeValue.VUOTO
                Case UGUALE : Return enTypeValue.UGUALE
                Case SUBSTRING_UGUALE : Return enTypeValue.SUBSTRING_UGUALE
                Case DIVERSO : Return enTypeValue.DIVERSO
                Case SUBSTRING : Return enTypeValue.SUBSTRING

                Case MINORE_UGUALE : Return enTypeValue.MINORE_UGUALE
                Case MAGGIORE_UGUALE : Return enTypeValue.MAGGIORE_UGUALE

                Case MINORE : Return enTypeValue.MINORE
                Case MAGGIORE : Return enTypeValue.MAGGIORE

                Case DATA_MINORE : Return enTypeValue.DATA_MINORE
                Case DATA_MAGGIORE : Return enTypeValue.DATA_MAGGIORE
                Case PRESENTE : Return enTypeValue.PRESENTE
                Case ASSENTE : Return enTypeValue.ASSENTE

                Case OBB_ASSECON1RUOTA : Return enTypeValue.OBB_ASSECON1RUOTA
                Case OBB_ASSECON2RUOTE : Return enTypeValue.OBB_ASSECON2RUOTE
                Case VUOTO_ASSECON1RUOTA : Return enTypeValue.VUOTO_ASSECON1RUOTA
                Case VUOTO_ASSECON2RUOTE : Return enTypeValue.VUOTO_ASSECON2RUOTE

                Case CONFRONTO : Return enTypeValue.CONFRONTO

                Case UGUALE_CON_CHAR_SPECIALE : Return enTypeValue.UGUALE_CON_CHAR_SPECIALE
                Case DIVERSO_CON_CHAR_SPECIALE : Return enTypeValue.DIVERSO_CON_CHAR_SPECIALE

                Case UGUALE_CON_CHAR_SPECIALE_2 : Return enTypeValue.UGUALE_CON_CHAR_SPECIALE_2
                Case DIVERSO_CON_CHAR_SPECIALE_2 : Return enTypeValue.DIVERSO_CON_CHAR_SPECIALE_2

                ' Callers see NONE for every type word this list does not cover.
                Case Else : Return enTypeValue.NONE

            End Select

        End Function

#End Region

#End Region

    End Class
End Namespace
