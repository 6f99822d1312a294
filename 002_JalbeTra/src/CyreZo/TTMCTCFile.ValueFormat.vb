' Checks the text of one entry against the format rule chosen by a one-character type code. It
' returns True when the value passes; on failure it records a warning through AddErrorToList and
' returns False. Empty and '#'-prefixed manual values are resolved first, and then ValueType
' selects the check: most codes match a regex whose length bounds come from ValueDimension and
' NumDecimal. P, V and W compare against dash-separated lists read from CheckFile, Q collects
' numbered constants from sections of FileMCTCVar (reloading it first when it is marked unused),
' and K splits a checksum value into fixed-width fields. Exceptions raised by any check are caught
' and reported, so callers only see the Boolean and the error list, and ManualEntriesVar keeps the
' manual values seen along the way.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Convert
Imports System.Collections.Specialized
Imports JalbeTra.CyreZo.TTErrorClass
Imports JalbeTra.TTReflection
Imports JalbeTra.TTPrinterFile.MPrinterFile

Namespace CyreZo
    Partial Public Class TTMCTCFile : Inherits CyreZo
        ''' <summary>
        ''' Verifica il formato del valore di una voce in base al tipo indicato
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function VerifyValueFormat _
            (ByVal Sectionname As String, _
             ByVal EntryName As String, _
             ByVal Value As String, _
             ByVal isMandatory As Boolean, _
             ByVal ValueType As Char, _
             ByVal isManual As Boolean, _
             ByVal ValueDimension As Integer, _
             ByVal NumDecimal As Integer, _
             ByVal Position As CyreZo.enPosition, _
             ByVal ListCheckControls As String()) As Boolean

            ' Every check below sits inside this Try, so a malformed regex built from the pattern
            ' constants, a failed conversion or a bad lookup ends in the Catch at the bottom and
            ' never reaches the caller.
            Try

                ' The function name holds False from here, so the "Return VerifyValueFormat"
                ' statements in the A and integer N branches return False, the same as the
                ' explicit Return False elsewhere.
                VerifyValueFormat = False

                'Gestione Valore Mancante
                If Value.Length = 0 Then
                    ' An empty value passes when it is optional. A mandatory one is reported as
                    ' ERR_MCTC_MANDATORY_VALUE, and unlike the format errors below this report
                    ' carries no ListCheckControls.
                    If isMandatory Then
                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_MANDATORY_VALUE, TTErrorClass.enErrorType.WARNING_TYPE)
                        Return False
                    Else
                        Return True
                    End If
                End If

                'Gestione Valore con manuale
                If Value.Chars(0) = "#"c Then
                    ' A leading '#' marks a value entered by hand, and it is accepted only for
                    ' entries whose definition allows manual input.
                    If isManual = False Then
                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_NOT_MANUAL_VALUE, TTErrorClass.enErrorType.WARNING_TYPE)
                        Return False
                    End If

                    ' The value, still with its '#', is stored only when looking up EntryName
                    ' gives Nothing, so an entry already present keeps its earlier value.
                    If ManualEntriesVar(EntryName) Is Nothing Then
                        ManualEntriesVar.Add(EntryName, Value)
                    End If
                    ' The '#' is removed so that the type checks see only the payload; for example
                    ' "#12" is checked as "12". A lone "#" leaves an empty string, which then
                    ' meets the type checks rather than the missing-value rule above.
                    Value = Value.Substring(1)
                End If

                'Cache con i risultati
                Dim valu As String
                ' Shared loop index for the list scans in the P, Q, V and W branches.
                Dim num2 As Integer

                'Gestisce i diversi contenuti propri alle variabili di tipo MCTC
                Select Case ValueType
                    ' The 'd' check takes an 8-character value in three parts: two characters, two
                    ' characters and a final four. Zero pairs are allowed under the rules traced
                    ' below, and every failure is gathered in ris2 and reported once.
                    Case "d"c

                        'Controlli date modificabili dall'utente
                        Dim controlloSingolo As String
                        Dim controlloDoppio As String
                        ' ris2 becomes True on any failure, so a single report at the end of the
                        ' branch covers all the cases.
                        Dim ris2 As Boolean = False
                        Dim val As String
                        Dim val2 As String

                        ' Any length other than 8 fails before the substrings are taken, which
                        ' also keeps Substring from going out of range.
                        If Value.Length <> 8 Then
                            ris2 = True
                        Else
                            controlloSingolo = Value.Substring(0, 2)
                            controlloDoppio = Value.Substring(2, 2)
                            val = Value.Substring(4, 4)

                            ' Both pairs at "00" means only the year is given. For example,
                            ' "00002021" becomes "2021" and ValueDimension drops to 4, so the year
                            ' pattern's match must be 4 characters long. Value is replaced, so an
                            ' error report shows the 4-character year.
                            If controlloSingolo = "00" AndAlso controlloDoppio = "00" Then
                                Value = val
                                ValueDimension = 4
                                If Not Regex.Match(Value, RegexYearValueString).Length = ValueDimension Then
                                    ris2 = True
                                End If
                            ElseIf controlloDoppio = "00" AndAlso Not controlloSingolo = "00" Then
                                ' A zero second pair under a non-zero first pair is rejected
                                ' outright; for example, "15002020" fails.
                                ris2 = True
                            Else
                                ' The zero pairs are replaced with "01" in a copy, so that a
                                ' partly zero value can still satisfy the full date pattern while
                                ' Value stays unchanged for the error report. For example,
                                ' "00052020" is tested as "01052020".
                                val2 = Value
                                If Value.Substring(0, 2) = "00" Then
                                    val2 = "01" & Value.Substring(2)
                                End If
                                If Value.Substring(2, 2) = "00" Then
                                    val2 = Value.Substring(0, 2) & "01" & Value.Substring(4)
                                End If

                                ' The length of the match is compared with ValueDimension rather
                                ' than only testing for a match, so the matched text must be
                                ' exactly as long as the declared dimension.
                                If Not Regex.Match(val2, RegexDateValueString).Length = ValueDimension Then
                                    ris2 = True
                                End If
                            End If
                        End If

                        ' This is the single report point for every 'd' failure traced above.
                        If ris2 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The 'D' check applies the date pattern with no zero-pair handling, so a
                    ' value containing "00" parts passes only if the pattern itself accepts it.
                    Case "D"c

                        'Controlli date non modificabili dall'utente
                        If Not Regex.Match(Value, RegexDateValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' Time values must produce a match exactly ValueDimension characters long
                    ' under the hour pattern.
                    Case "H"c

                        'Controllo orario
                        If Not Regex.Match(Value, RegexHourValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' Year values use the same length-of-match rule as the dates. The Return below
                    ' yields False through the assignment made at the start.
                    Case "A"c

                        'Controlli anno (yyyy)
                        If Not Regex.Match(Value, RegexYearValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return VerifyValueFormat
                        End If

                    ' The pattern is built inline: from 1 to ValueDimension characters, each of
                    ' which is a letter, digit, space, comma, apostrophe, slash, dot, plus sign,
                    ' parenthesis, ampersand, hyphen or one of the listed accented vowels. For
                    ' example, ValueDimension 30 gives the quantifier "{1,30}".
                    Case "F"c

                        'Controlli file generici
                        If Regex.Match(Value, "^[a-zA-Z0-9\x20\,'/.+()&\-àéèìòù]{1," & ValueDimension.ToString & "}$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The 'N' check handles unsigned numbers. The pattern is the number prefix
                    ' followed by the computed count and "}$", so that count sets the length bound
                    ' on the integer digits.
                    Case "N"c

                        'Controlli interi (numero intero positivo)

                        'Solo interi
                        If NumDecimal = 0 Then
                            ' When NumDecimal is zero, the integer quantifier receives the whole
                            ' ValueDimension.
                            If Regex.Match(Value, RegexNumberValueStringWithoutDimension & ValueDimension.ToString & "}$").Length = 0 Then
                                AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                Return VerifyValueFormat
                            End If
                        Else
                            'Interi e decimali
                            If Regex.Match(Value, RegexNumberValueStringWithoutDimension & (ValueDimension - NumDecimal - 1).ToString & RegexDecimalValueStringWithoutDimension & NumDecimal.ToString & "}$").Length = 0 Then
                                ' This report is reached when the decimal pattern fails. That
                                ' pattern gives the integer part ValueDimension - NumDecimal - 1,
                                ' keeping one position for the separator; for example,
                                ' ValueDimension 7 with NumDecimal 2 allows 4 integer digits, a
                                ' separator and 2 decimals.
                                AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                Return False
                            End If
                        End If

                        'Controllo aggiuntivo soltanto per la versione MCTC_NET_2
                        If Me.FileMctcType = TTMCTCFile.enMctcType.MCTC_NET_2 AndAlso Not Value.Equals(String.Empty) Then

                            'Segnala il caso di un numero con zeri non significativi a sinistra
                            If Value.Chars(0) = "0"c And Value.Length > 1 Then
                                ' Only for MCTC_NET_2 files, a leading zero followed by another
                                ' digit is rejected. "05" fails, while "0" and a zero followed by
                                ' a non-digit separator pass. Chars(1) is read only after the
                                ' length test has held.
                                If Char.IsDigit(Value.Chars(1)) Then
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                    Return False
                                End If
                            End If
                        End If

                    ' The 'O' check handles signed numbers. The sign is removed into valP for
                    ' matching, but every report quotes the original Value.
                    Case "O"c 'Numeri con segno

                        'Alcune variabili (ad esempio CF000501796) ammetto come valore sia interi sia decimali che '-'.
                        'Rimuovo tale segno qualora sia presente

                        Dim valP As String = Value
                        ' Only the first character is dropped, so a value such as "+-3" is matched
                        ' as "-3".
                        If valP.StartsWith("+") Or valP.StartsWith("-") Then
                            valP = valP.Remove(0, 1)
                        End If

                        'Solo interi
                        If NumDecimal = 0 Then
                            ' One position of ValueDimension is kept for the sign; for example,
                            ' ValueDimension 5 gives the digits a quantifier of 4, as in "-1234".
                            If Regex.Match(valP, RegexNumberValueStringWithoutDimension & (ValueDimension - 1).ToString & "}$").Length = 0 Then
                                AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                Return False
                            End If
                        Else
                            'Interi e decimali
                            If Regex.Match(valP, RegexNumberValueStringWithoutDimension & (ValueDimension - 1 - NumDecimal - 1).ToString & RegexDecimalValueStringWithoutDimension & NumDecimal.ToString & "}$").Length = 0 Then
                                ' This report is reached when the signed decimal pattern fails.
                                ' That pattern keeps one position for the sign and one for the
                                ' separator; for example, ValueDimension 8 with NumDecimal 2 gives
                                ' 8 - 1 - 2 - 1 = 4 integer digits.
                                AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                Return False
                            End If
                        End If

                        'Controllo aggiuntivo soltanto per la versione MCTC_NET_2
                        If Me.FileMctcType = TTMCTCFile.enMctcType.MCTC_NET_2 AndAlso Not Value.Equals(String.Empty) Then

                            'Segnala il caso di un numero con zeri non significativi a sinistra
                            If valP.Chars(0) = "0"c And valP.Length > 1 Then
                                ' The same leading-zero rule as for 'N' is applied to the unsigned
                                ' part, so on MCTC_NET_2 files "-05" fails while "-0" passes.
                                If Char.IsDigit(valP.Chars(1)) Then
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                    Return False
                                End If
                            End If
                        End If

                    ' The value must be exactly ValueDimension uppercase ASCII letters; for
                    ' example, with dimension 3 "ABC" passes and "Abc" or "AB" fail.
                    Case "C"c

                        'Controlli caratteri (stringa di caratteri)
                        If Not Regex.Match(Value, "^[A-Z]{" & ValueDimension.ToString & "}$").Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The value must be exactly ValueDimension ASCII digits, with no sign or
                    ' separator.
                    Case "M"c

                        'Controlli per i numeri della matricola dello strumento
                        If Not Regex.Match(Value, "^[0-9]{" & ValueDimension.ToString & "}$").Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The value must be exactly ValueDimension ASCII letters or digits, so spaces
                    ' and punctuation fail, as does any shorter text.
                    Case "t"c

                        'Campo Note
                        If Not Regex.Match(Value, "^[a-zA-Z0-9]{" & ValueDimension.ToString & "}$").Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' Logic values must give a match whose length equals ValueDimension under the
                    ' logic pattern.
                    Case "L"c

                        'Controlli per le variabili logiche (0 1 2 3 4 9)
                        If Not Regex.Match(Value, RegexLogicValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' Each of the ValueDimension characters must be S or N; with dimension 2 only
                    ' SN, NS, SS and NN pass.
                    Case "X"c

                        'Controlli per le variabili della personalizzazione stampante COMBINATI DI SERIE/NO (valori SN, NS, SS, NN)
                        If Regex.Match(Value, "^[SN]{" & ValueDimension.ToString & "}$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The 'B' check uses a fixed binary pattern, while the 'G' check below builds
                    ' its pattern with ValueDimension as the count.
                    Case "B"c

                        'Controlli per le variabili logiche binarie senza dimensioni (1 o 0)
                        If Not Regex.Match(Value, RegexLogicBinaryValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The count and "}$" complete the binary prefix, so the number of binary
                    ' characters is bounded by ValueDimension.
                    Case "G"c

                        'Controlli per le variabili logiche binarie (1 o 0)
                        If Regex.Match(Value, RegexLogicBinaryValueStringWithoutDimension & ValueDimension.ToString & "}$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The count appended to the prefix bounds the length of the instrument type
                    ' value.
                    Case "T"c 'Tipo --> !! DISMESSO !!

                        'Controllo sul tipo strumento (tipo 1 cifra + modello 1 cifra + gamme 2 cifre)
                        '(0 3 4 5 6 7 8 9) (N S A L) (1 2) #### ########
                        If Regex.Match(Value, RegexTTypeValueStringWithoutDimension & ValueDimension.ToString & "}$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The appended text closes a quantifier and then a group opened in the prefix.
                    ' If the pieces do not form a valid regex, Regex raises an exception, which
                    ' the outer Catch reports.
                    Case "U"c 'Gruppi utente

                        'Controllo sul gruppo utente (2 0 ; 3 0  ; 4 9 ; 5 0)
                        If Regex.Match(Value, RegexUTypeValueStringWithoutDimension & ValueDimension.ToString & "})$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' Exception values must give a match exactly ValueDimension characters long
                    ' under their fixed pattern; the 'R' check below follows the same rule with
                    ' its own pattern.
                    Case "E"c

                        'Controlli per le eccezioni (PP - AA - 000A - 1 - RSS - 1 - LTC - S - LLTC)
                        If Not Regex.Match(Value, RegexETypeValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    Case "R"c

                        'Controlli per la ripetizione strutturale (43 36 09 0)
                        If Not Regex.Match(Value, RegexRTypeValueString).Length = ValueDimension Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The 'P' check compares against the allowed values stored under
                    ' PREDEFINEDVALUES in CheckFile for this entry name.
                    Case "P"c


                        'Controlli sui valori predefiniti relativi al tipo elettrico (modifica dal prolo 2.3)
                        '----------------------------------------------------------------------------------

                        'Non impongo mai un controllo di correttezza sul valore se questo è vuoto
                        'Noto da Aggiornamento 4152
                        If Value.Length = 0 Then
                            Return True
                        End If

                        ' The read is checked for errors straight after the lookup, and a failed
                        ' read is reported with the full path of the check file instead of
                        ' ListCheckControls.
                        valu = CheckFile(PREDEFINEDVALUES, EntryName)

                        If CheckFile.ContainsErrorsOrWarnings() Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(CheckFile.FileName))
                            Return False
                        End If

                        ' The stored string is split on '-' with empty pieces dropped, and the
                        ' value must equal one piece exactly, case included. For example, "A-B--C"
                        ' gives A, B and C, and "b" does not match "B".
                        Dim sep2(0) As Char
                        sep2(0) = "-"c
                        Dim seriePredefinita As String() = valu.Split(sep2, StringSplitOptions.RemoveEmptyEntries)
                        For num2 = 0 To seriePredefinita.Length - 1
                            If String.Equals(seriePredefinita(num2), Value) Then
                                Return True
                            End If
                        Next

                        ' No piece of the list matched the value.
                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                        Return False


                    Case "Q"c

                        'Controlli sui valori predefiniti relativi al mctc (modifica dal prolo 2.4)
                        '-------------------------------------------------------------------------
                        ' The file's own check closes mctc.ini when it ends, so a later value is
                        ' checked against it read again, as that check does.
                        If FileMCTCVar IsNot Nothing AndAlso FileMCTCVar.isUnsedFile Then
                            ' A new reader is built from FileMCTCNameVar and read before any
                            ' lookup, so that the constants below come from the file's current
                            ' contents.
                            FileMCTCVar = New TTConfigurationFile(FileMCTCNameVar)
                            FileMCTCVar.ReadFromFile()
                        End If
                        ' Without a reader the constants cannot be resolved, and the error names
                        ' this file instead of giving the value's controls.
                        If FileMCTCVar Is Nothing Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName)
                            Return False
                        End If

                        'Non impongo mai un controllo di correttezza sul valore se questo è vuoto
                        'Noto da Aggiornamento 4152
                        If Value.Length = 0 Then
                            Return True
                        End If

                        ' Each dash-separated item read here is either a bare section name of
                        ' FileMCTCVar, or a prefix followed by "[f,s,e]" or "[f,s,e(n)]". Here f
                        ' is a key of ListCheckFileList or empty for this file, s a section and e
                        ' an entry.
                        valu = CheckFileVar(PREDEFINEDMCTCVALUES, EntryName)

                        If CheckFileVar.ContainsErrorsOrWarnings() Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(CheckFile.FileName))
                            Return False
                        End If

                        Dim sep1(0) As Char
                        sep1(0) = "-"c
                        ' Each item is tried in turn. The first constant equal to the value
                        ' returns True, and an item that cannot be resolved to a section is
                        ' skipped.
                        Dim seriePredefinita As String() = valu.Split(sep1, StringSplitOptions.RemoveEmptyEntries)
                        For num2 = 0 To seriePredefinita.Length - 1
                            Dim ris2 As Boolean = False
                            Dim valu2 As String
                            ' num3 is the position of the first '['. At -1 the whole item is taken
                            ' as a section name.
                            Dim num3 As Integer = seriePredefinita(num2).IndexOf("["c)
                            Dim sez As String

                            If num3 <> -1 Then

                                ' Prendo la stringa della sezione e la stringa che mi 
                                ' definisce quale posizione di carattere della varaibile controllare
                                sez = seriePredefinita(num2).Substring(0, num3)
                                ' The prefix before '[' is kept in sez so that part of another
                                ' entry's value can be appended to it below.
                                valu2 = seriePredefinita(num2).Substring(num3)

                                If Not valu2.EndsWith("]") Or Not valu2.StartsWith("[") Then
                                    AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                    Return False
                                End If

                                ' The brackets are stripped, and sep1 is reused for ',' because
                                ' the '-' split has already been done.
                                valu2 = valu2.Substring(1, valu2.Length - 2)
                                sep1(0) = ","c

                                ' Split in tre della stringa che mi definisce su quale file leggere e su quale parte
                                ' del file leggere relativamente alle sezioni come lunghezza variabile e carattere
                                ' meno significativo
                                Dim pierSezione() As String = valu2.Split(sep1)

                                ' Exactly three fields are required, and the first may be empty;
                                ' for example, "[,S1,E1(2)]" gives "", "S1" and "E1(2)".
                                If pierSezione.Length <> 3 Then
                                    AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                    Return False
                                End If

                                Dim len As Integer
                                Dim tmpvalue As String
                                Dim testPier As String
                                ' A '(' in the third field marks a length to take from the
                                ' looked-up value.
                                Dim indStart As Integer = pierSezione(2).IndexOf("("c)

                                If indStart = -1 Then
                                    ' Caso in cui non ho indicato che questa variabile sia una variabile mctc che
                                    ' varia in lunghezza
                                    testPier = pierSezione(2)
                                    ' When len stays -1, the looked-up value is only checked for
                                    ' existence. The length step below is skipped and ris2 stays
                                    ' False, so this item adds no constants and the loop moves on.
                                    len = -1
                                Else
                                    If Not pierSezione(2).EndsWith(")") Then
                                        AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                        Return False
                                    End If
                                    ' For example, "E1(3)" gives testPier "E1" and len 3. Text
                                    ' between the parentheses that is not a number, or is empty,
                                    ' makes the conversion throw, and this is reported as a
                                    ' section format error.
                                    testPier = pierSezione(2).Substring(0, indStart)
                                    Try
                                        len = Convert.ToInt32(pierSezione(2).Substring(indStart + 1, pierSezione(2).Length - indStart - 2))
                                    Catch ex As SystemException
                                        AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                        Return False
                                    End Try
                                End If

                                ' An empty first field means the entry is looked up in this file.
                                ' The section and entry are both tested for presence before the
                                ' value is read.
                                If pierSezione(0).Length = 0 Then
                                    ' in questo caso la variabile che mi indica quale file e quale carattere controllare
                                    ' è in questo stesso file
                                    If Me.ContainsKey(pierSezione(1)) AndAlso Me.Item(pierSezione(1)).Contains(testPier) Then
                                        tmpvalue = Me.Item(pierSezione(1), testPier)
                                    Else
                                        AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                        Return False
                                    End If
                                Else
                                    ' caso in cui la variabile che mi indica quale file controllare è in un altro file
                                    Dim TTMCTCInifile As TTMCTCFile = DirectCast(ListCheckFileList(pierSezione(0)), TTMCTCFile)
                                    ' The same presence tests are applied to the file found in
                                    ' ListCheckFileList under the first field's key.
                                    If TTMCTCInifile.ContainsKey(pierSezione(1)) AndAlso TTMCTCInifile.Item(pierSezione(1)).Contains(testPier) Then
                                        tmpvalue = TTMCTCInifile.Item(pierSezione(1), testPier)
                                    Else
                                        AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                        Return False
                                    End If
                                End If

                                If len <> -1 Then
                                    ' non è una stringa semplice ma variabile perchè ho il carattere meno significativo
                                    If len < tmpvalue.Length Then
                                        sez &= tmpvalue.Substring(0, len)
                                        ' in questo caso devo cercare fra tutte le sezioni di quale file
                                        ' è parte della stringa cercata

                                        ' Richiamo tutte le sezioni del file e controlo se iniziano con
                                        ' la stringa puntata e relativo frammento.
                                        Dim allsec As StringCollection = FileMCTCVar.GetSections()
                                        ' indStart is reused as the loop index, and the first
                                        ' match in the order returned by GetSections wins.
                                        For indStart = 0 To allsec.Count - 1
                                            If allsec(indStart).StartsWith(sez) Then
                                                sez = allsec(indStart)
                                                ris2 = True
                                                Exit For
                                            End If
                                        Next


                                    Else
                                        AddErrorToList(Sectionname, EntryName, ComputeErrorLineNumber(Sectionname), TTErrorClass.enErrorCode.ERR_MCTC_SECTION_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                        Return False
                                    End If
                                End If

                            Else
                                ' An item without brackets is itself the section whose constants
                                ' are compared.
                                sez = seriePredefinita(num2)
                                ris2 = True
                            End If

                            If ris2 Then

                                ' NUMEROCOSTANTI gives how many constants the section holds, which
                                ' are read as C1, C2 and so on below.
                                Dim numeroVariabili As String = FileMCTCVar(sez, NUMEROCOSTANTI)

                                If FileMCTCVar.ContainsErrorsOrWarnings() Then
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_INI_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(FileMCTCVar.FileName), ListCheckControls)
                                    Return False
                                End If

                                Dim indValue As Integer
                                Try
                                    ' Text that is not a number, or that overflows, is turned into
                                    ' 0 and then reported below with the full path of FileMCTCVar.
                                    indValue = Convert.ToInt32(numeroVariabili)
                                Catch exFe As System.FormatException
                                    indValue = 0
                                Catch exOv As System.OverflowException
                                    indValue = 0
                                End Try

                                If indValue = 0 Then
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_INI_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(FileMCTCVar.FileName), ListCheckControls)
                                    Return False
                                End If

                                Dim valueMCTC As String
                                For indice As Integer = 1 To indValue
                                    ' For example, a count of "3" reads C1, C2 and C3. A read
                                    ' error on any of them ends the check with False, and an
                                    ' exact, case-sensitive equality returns True at once.
                                    valueMCTC = FileMCTCVar(sez, "C" & indice.ToString)

                                    If FileMCTCVar.ContainsErrorsOrWarnings Then
                                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_INI_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(FileMCTCVar.FileName), ListCheckControls)
                                        Return False
                                    End If

                                    If String.Equals(Value, valueMCTC) Then
                                        Return True
                                    End If
                                Next

                            End If

                        Next


                        'Nessuno dei valori riportati dalle variabili predefinite corrisponde
                        'al valore inserito dall'utente
                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                        ' This line is reached when no item resolved to a section holding a
                        ' constant equal to the value.
                        Return False

                    Case "S"c

                        'Controlli su stringhe generiche alfanumeriche o numeriche
                        If Regex.Match(Value, RegexStringValueStringWithoutDimension & ValueDimension.ToString & "}$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    ' The 'V' check reads the allowed protocol versions from
                    ' PREDEFINEDSPECIALVALUES and compares them with the same '-' split and exact
                    ' match as 'P'. A mismatch is reported as ERR_MCTC_PROTOCOL_VERSION without
                    ' ListCheckControls.
                    Case "V"c

                        'Controllo sulla versione del protocollo (xyz ; abc ; kuv) 
                        valu = CheckFile(PREDEFINEDSPECIALVALUES, EntryName)

                        If CheckFile.ContainsErrorsOrWarnings() Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(CheckFile.FileName))
                            Return False
                        End If

                        Dim sep2(0) As Char
                        sep2(0) = "-"c
                        Dim serieValori As String() = valu.Split(sep2, StringSplitOptions.RemoveEmptyEntries)
                        For num2 = 0 To serieValori.Length - 1
                            If String.Equals(serieValori(num2), Value) Then
                                Return True
                            End If
                        Next

                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_PROTOCOL_VERSION, TTErrorClass.enErrorType.WARNING_TYPE)
                        Return False

                    ' The 'W' check reads the same section as 'V' but reports a mismatch as
                    ' ERR_MCTC_PROTOCOL_DATE.
                    Case "W"c

                        'Controllo sull'intervallo delle date accettate
                        valu = CheckFile(PREDEFINEDSPECIALVALUES, EntryName)

                        If CheckFile.ContainsErrorsOrWarnings() Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_CHECK_FILE, TTErrorClass.enErrorType.WARNING_TYPE, Path.GetFullPath(CheckFile.FileName))
                            Return False
                        End If

                        'In questo caso, la stringa di controllo è in realtà una sottochiave del file MCTC.INI
                        'Recupero tale valore se presente
                        If valu.Equals(MCTC_INI_VAL) AndAlso Not DataProtocolMctcIni.Equals(String.Empty) Then
                            ' When the stored text is the MCTC_INI_VAL marker, the list is taken
                            ' from DataProtocolMctcIni. If that is empty, the marker text itself
                            ' is split and compared.
                            valu = DataProtocolMctcIni
                        End If

                        Dim sep2(0) As Char
                        sep2(0) = "-"c
                        Dim serieValori As String() = valu.Split(sep2, StringSplitOptions.RemoveEmptyEntries)
                        For num2 = 0 To serieValori.Length - 1
                            If String.Equals(serieValori(num2), Value) Then
                                Return True
                            End If
                        Next

                        AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_PROTOCOL_DATE, TTErrorClass.enErrorType.WARNING_TYPE)
                        Return False

                    ' Stringa holds the checksum body, and its length (172 for LAST, 28 otherwise)
                    ' sets the offset of every field read after it. TipCollInVar holds the
                    ' protocol digit expected when TIPOCOLLEGAMENTO is present.
                    Case "K"c ' controllo checksum

                        '-----------------------------------
                        ' CONTROLLO VALIDITA CHECKSUM 
                        '-----------------------------------
                        Dim Stringa As String = String.Empty
                        Dim TipCollInVar As Integer = 0

                        '-> verifico cosa devo controllare
                        Select Case Position
                            Case CyreZo.enPosition.LAST
                                ' Layout of a LAST checksum value: characters 0-171 are the key
                                ' body, 172-176 the 5-digit key id, 177-184 the 8-character key
                                ' date, 185 the protocol digit, and 186 onward the homologation. A
                                ' shorter value has no complete body and is rejected.
                                If Value.Length >= 172 Then
                                    ' The first 172 characters are taken as the body; the fields
                                    ' after it are sliced from the offsets given by the body's
                                    ' length.
                                    Stringa = Value.Substring(0, 172)
                                Else
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                    Return False
                                End If

                                'set a valore non valido per controllare se attribuisce una volta il tipo di collegamento
                                'dalla chiave associata a TIPOCOLLEGAMENTO
                                TipCollInVar = 4

                                'caso della chiave di checksum determinata 
                                If Not ContainsEntry(TIPOCOLLEGAMENTO) Is Nothing Then
                                    ' When TIPOCOLLEGAMENTO is present, its text is mapped to a
                                    ' connection code. Text matching none of the four cases leaves
                                    ' the value set above, so the later comparison fails.
                                    ' GetHashCode on an Integer returns the integer itself.
                                    Select Case ContainsEntry(TIPOCOLLEGAMENTO)
                                        Case DIR : TipCollInVar = CType(TTResult2File.Collegamento.DIR, Integer).GetHashCode
                                        Case RETE : TipCollInVar = CType(TTResult2File.Collegamento.RETE, Integer).GetHashCode
                                        Case RS_SENZA_ESITO : TipCollInVar = CType(TTResult2File.Collegamento.RSSE, Integer).GetHashCode
                                        Case RS_CON_ESITO : TipCollInVar = CType(TTResult2File.Collegamento.RSCE, Integer).GetHashCode
                                    End Select
                                End If

                                'verifica della posizione se è ultimo o ultimo meno 1
                                If Not isLastEntryOfFile(Sectionname, EntryName) Then
                                    ' A LAST checksum is accepted only when isLastEntryOfFile
                                    ' holds for this section and entry.
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                    Return False
                                End If

                            Case Else
                                If Value.Length >= 28 Then
                                    ' Every other position uses a 28-character body, so the key id
                                    ' sits at characters 28-32, the key date at 33-40 and the
                                    ' protocol digit at 41.
                                    Stringa = Value.Substring(0, 28)
                                Else
                                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                                    Return False
                                End If

                                'valore 999 tanto rimarrà lo stesso perchè il controllo con RS_SEN_ESITO e RS_CON_ESITO prende il 
                                'valore direttamente dal file checkfile.ini riporta il valore atteso senza richiamare nessuna chiave
                                TipCollInVar = 999

                                ' CHECKSUMRS_CONTROL in CheckFileVar gives, for this entry, either
                                ' one of the two RS constants directly or the name of an entry in
                                ' this file whose value sets the connection type.
                                Dim keyToSearch As String = CheckFileVar(CHECKSUMRS_CONTROL, EntryName)

                                If keyToSearch = RS_CON_ESITO Then
                                    TipCollInVar = CType(TTResult2File.Collegamento.RSCE, Integer).GetHashCode

                                ElseIf keyToSearch = RS_SENZA_ESITO Then
                                    TipCollInVar = CType(TTResult2File.Collegamento.RSSE, Integer).GetHashCode
                                Else
                                    ' ESTERNO maps to the same code as RS_SENZA_ESITO, and
                                    ' INTEGRATO to the same code as RS_CON_ESITO. An entry that is
                                    ' absent or unmatched leaves 999.
                                    Dim valoreKey As String = ContainsEntry(keyToSearch)
                                    Select Case valoreKey
                                        Case DIR : TipCollInVar = CType(TTResult2File.Collegamento.DIR, Integer).GetHashCode
                                        Case RETE : TipCollInVar = CType(TTResult2File.Collegamento.RETE, Integer).GetHashCode
                                        Case RS_SENZA_ESITO, ESTERNO : TipCollInVar = CType(TTResult2File.Collegamento.RSSE, Integer).GetHashCode
                                        Case RS_CON_ESITO : TipCollInVar = CType(TTResult2File.Collegamento.RSCE, Integer).GetHashCode
                                        Case INTEGRATO : TipCollInVar = CType(TTResult2File.Collegamento.RSCE, Integer).GetHashCode
                                    End Select

                                End If

                        End Select

                        'Controllo dei primi caratteri
                        Dim pattern As String = "^[a-zA-Z0-9=+/]{" & Stringa.Length & "}$"
                        ' The quantifier equals Stringa's own length, so the whole body must
                        ' consist of letters, digits, '=', '+' and '/'.
                        If Not Regex.Match(Stringa, pattern).Length = Stringa.Length Then
                            ' The body contains a character outside the allowed set.
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                        'Controllo dell'identificativo chiave
                        Dim IdKey As String = String.Empty
                        ' If the value ends before five characters follow the body, IdKey stays
                        ' empty and fails the five-digit match.
                        If Value.Length >= Stringa.Length + 5 Then IdKey = Value.Substring(Stringa.Length, 5)
                        pattern = "^[0-9]{5}$"
                        If Not Regex.Match(IdKey, pattern).Length = 5 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_ID, TTErrorClass.enErrorType.WARNING_TYPE)
                            Return False
                        End If

                        'Controllo della data chiave
                        Dim keyDate As String = String.Empty
                        ' The date is the 8 characters after the key id, and the match under the
                        ' date pattern must be 8 characters long; a value too short leaves keyDate
                        ' empty and fails.
                        If Value.Length >= Stringa.Length + IdKey.Length + 8 Then keyDate = Value.Substring(Stringa.Length + IdKey.Length, 8)
                        pattern = RegexDateValueString
                        If Not Regex.Match(keyDate, pattern).Length = 8 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_KEYDATE, TTErrorClass.enErrorType.WARNING_TYPE)
                            Return False
                        End If

                        'Controllo del protocollo
                        Dim Prot As String = String.Empty
                        ' Prot is the single character after the key date, or empty when the value
                        ' ends there.
                        If Value.Length >= Stringa.Length + IdKey.Length + keyDate.Length + 1 Then Prot = Value.Substring(Stringa.Length + IdKey.Length + keyDate.Length, 1)

                        ' For files whose extension equals AC2, ignoring case, the protocol
                        ' character must be the RETE code written as text, whatever
                        ' TIPOCOLLEGAMENTO holds.
                        If System.IO.Path.GetExtension(FileName).ToUpper = AC2.ToUpper Then
                            If Prot <> (CType(TTResult2File.Collegamento.RETE, Integer).GetHashCode.ToString) Then
                                AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_PROTOCOL, TTErrorClass.enErrorType.WARNING_TYPE)
                                Return False
                            End If
                        Else

                            ' For other files check starts as True and is cleared by any rule that
                            ' fails. For example, with TIPOCOLLEGAMENTO present and TipCollInVar
                            ' equal to 2, a Prot of "2" passes and "3" fails.
                            Dim check As Boolean = True

                            ' An empty Prot is treated as a non-digit and reported as
                            ' ERR_MCTC_CHECKSUM_PROTOCOL.
                            If Prot.Length > 0 AndAlso Char.IsDigit(Prot.Chars(0)) Then
                                ' A zero protocol digit is rejected in every case.
                                If CType(Prot, Integer) = 0 Then
                                    check = False
                                Else

                                    ' Without TIPOCOLLEGAMENTO there is no expected code, so any
                                    ' digit from 1 to 4 is accepted and a higher one is rejected.
                                    If ContainsEntry(TIPOCOLLEGAMENTO) Is Nothing Then
                                        If CType(Prot, Integer) < 0 OrElse CType(Prot, Integer) > 4 Then
                                            check = False
                                            ' The jump skips the comparison below, which only
                                            ' applies when TIPOCOLLEGAMENTO is present.
                                            GoTo exit_loop
                                        End If
                                    End If

                                    'verica protocollo con attribuzione una tantum atribuzione della variabile
                                    'in base al contenuto della chiave TIPOCOLLEGAMENTO
                                    If Not ContainsEntry(TIPOCOLLEGAMENTO) Is Nothing Then
                                        'se la variabile è diversa dalla variabile memorizzata non ammessa
                                        If Not CType(Prot, Integer) = TipCollInVar Then check = False
                                    End If
                                End If
                            Else
                                ' A non-digit, or an empty Prot, clears check.
                                check = False
                            End If
' Both the jump above and the normal flow arrive here to report a cleared check.
exit_loop:
                            'verifica protocollo attribuzione da definire naturalmente è diverso 
                            If Not check Then
                                AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_PROTOCOL, TTErrorClass.enErrorType.WARNING_TYPE)
                                Return False
                            End If
                        End If

                        'Controllo omologazione in formato originale
                        Dim omol As String = String.Empty
                        ' The homologation is everything after the protocol character. It stays
                        ' empty when nothing is left, and the match test below then decides
                        ' whether an empty homologation fails.
                        If Value.Length > Stringa.Length + IdKey.Length + keyDate.Length + Prot.Length Then omol = Value.Substring(Stringa.Length + IdKey.Length + keyDate.Length + Prot.Length)
                        pattern = RegexStringForChecksum
                        If Regex.Match(omol, pattern).Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_CHECKSUM_HOMOL, TTErrorClass.enErrorType.WARNING_TYPE)
                            Return False
                        End If

                        'Fine caso della chiave di controllo checksum ("K"c)
                    Case "Y"c

                        'Controlli variabili criptate (alfanumeriche a lunghezza fissa)
                        If Not Regex.Match(Value, "^[a-zA-Z0-9=+/]{" & ValueDimension.ToString & "}$").Length = ValueDimension Then
                            ' The 'Y' check requires exactly ValueDimension characters from
                            ' letters, digits, '=', '+' and '/', the same set as the checksum
                            ' body.
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                    Case "y"c

                        'Controlli variabili criptate (alfanumeriche a lunghezza variabile)
                        If Regex.Match(Value, "^[a-zA-Z0-9=+/]{1," & ValueDimension.ToString & "}$").Length = 0 Then
                            AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT, TTErrorClass.enErrorType.WARNING_TYPE, ListCheckControls)
                            Return False
                        End If

                End Select

                ' A value reaches here when its branch passed, or when ValueType matches no Case,
                ' so an unknown type code is accepted.
                Return True

            Catch ex As Exception
                ' The report first quotes the entry. If building it throws as well, a report with
                ' empty section, entry and value is added instead, and the function still returns
                ' False.
                Try
                    AddErrorToList(Sectionname, EntryName, Value, TTErrorClass.enErrorCode.EXCEPTION_SOURCE_CODE, TTErrorClass.enErrorType.WARNING_TYPE)
                Catch ex2 As Exception
                    AddErrorToList("", "", "", TTErrorClass.enErrorCode.EXCEPTION_SOURCE_CODE, TTErrorClass.enErrorType.WARNING_TYPE)
                End Try
                Return False
            End Try

        End Function

    End Class
End Namespace
