' This code checks the values read from a data file against rules held in a check file, and
' records a warning for each value that breaks a rule. GetSpecialCheckFiles runs first. It loads
' companion files that share the data file's base name and keeps them in ListCheckFileList, keyed
' by extension. VerifySpecialCheckValue splits a control string into an operator keyword and an
' operand. It checks a literal operand itself and passes a parenthesised operand to
' CompareReadValue. CompareReadValue handles numeric expressions through ComputeCheckValue and
' ComputeReadValue, and handles bracketed references to entries in this file or a loaded
' companion, so those references only resolve once the companions are loaded. The comparison
' helpers return False when a check fails and True when it passes or cannot be evaluated, and the
' caller raises a warning only on False.
Imports System.IO
Imports System.Data.SqlClient

Imports System.Collections.Specialized
Namespace CyreZo
'UGUALE = VALORE SINGOLO O SEZIONI
'Minore = VALORE NUMERICO
'maggiore = VALORE NUMERICO
'diverso = VALORE SIGNOLO O SEZIONI, diverso da valore read
'<> in, out = se sezioni
'<> in, out = se singoli valori
'<> in, out = se singoli valori
'MINORE_UGUALE
'MAGGIORE_UGUALE
'MANUALE = vi DEVE ESSERE SEMPRE il segno "#"
'STRUMENTALE = non deve essere inserito MAI "#"
Partial Public Class TTMCTCFile
    Inherits CyreZo

    'CONTENGONO OGGETTI di classi TTMCTCFile!!!

    Public Enum enMctcType
        NONE
        MCTC_NET_1
        MCTC_NET_2
    End Enum

    ''' <summary>
    ''' Loads the companion files listed in the SPECIALCHECKFILES section of CheckFile into
    ''' ListCheckFileList. Each key's value is an ordered list of candidate extensions, and at most
    ''' one file per key is stored.
    ''' </summary>
    Private Sub GetSpecialCheckFiles()
        Dim colFileNames As System.Collections.Specialized.StringCollection
        Dim i As Integer
        Dim ExtImm As String
        Dim j As Integer
        Dim sName As String
        Dim tmpCheckFile As TTMCTCFile
        Dim atmp As String()

        ' The key list is read before the error check; if CheckFile already has errors or
        ' warnings, nothing is loaded and ListCheckFileList stays as it was.
        colFileNames = CheckFile.Item(SPECIALCHECKFILES)

        If CheckFile.ContainsErrorsOrWarnings() Then
            Exit Sub
        End If

        For i = 0 To colFileNames.Count - 1
            'cerco il file speciale
            ExtImm = CheckFile.Item(SPECIALCHECKFILES, colFileNames.Item(i))
            ' A value with several extensions separated by "|" gives a list of candidates that are
            ' tried in order. For example, two candidates mean the second is tried only if the
            ' first fails to load.
            atmp = Split(ExtImm, "|")
            For j = 0 To atmp.Length - 1
                ' The default candidate path is SpecialFileCheckPath plus the data file's base
                ' name plus the extension, so the extension string must carry its own leading dot.
                sName = Path.Combine(SpecialFileCheckPath, Path.GetFileNameWithoutExtension(FileName)) & atmp(j)
                'nuovo adeguamento
                If Path.GetExtension(FileName).ToUpper = ".IMM" AndAlso atmp(j).ToUpper = ".FOT" Then
                    ' For an .IMM data file, a .FOT candidate is always taken from the data file's
                    ' own directory, whether or not a copy exists in SpecialFileCheckPath.
                    sName = Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName)) & atmp(j)
                ElseIf Not File.Exists(sName) Then
                    ' Any other candidate that is missing from SpecialFileCheckPath falls back to
                    ' the data file's directory; no existence check is made there, and a missing
                    ' file surfaces through the error checks below.
                    sName = Path.Combine(Path.GetDirectoryName(FileName), Path.GetFileNameWithoutExtension(FileName)) & atmp(j)
                End If

                ' A candidate counts only if both construction and ReadFromFile leave it free of
                ' errors and warnings; otherwise the next extension is tried.
                tmpCheckFile = New TTMCTCFile(sName)
                If Not tmpCheckFile.ContainsErrorsOrWarnings() Then
                    tmpCheckFile.ReadFromFile(False)
                    If Not tmpCheckFile.ContainsErrorsOrWarnings() Then
                        ' The file is stored under the extension text exactly as written in the
                        ' check file. A bracketed reference in CompareReadValue must use that same
                        ' text to find it.
                        Me.ListCheckFileList.Add(atmp(j), tmpCheckFile)
                        ' Leaves the extension loop only, so the next key in SPECIALCHECKFILES is
                        ' still processed.
                        Exit For
                    End If
                End If

            Next
        Next
    End Sub


    ''' <summary>
    ''' Checks one read value against one control string and adds a warning to this file's error
    ''' list when the check fails. Value is passed ByVal, so the "#" prefix added for manual entries
    ''' never reaches the caller.
    ''' </summary>
    Private Sub VerifySpecialCheckValue(ByVal SectionName As String, ByVal EntryName As String, ByVal ControlString As String, ByVal Value As String, ByVal EntryValueWasManual As Boolean) 'verifica il valore con i valori speciali specificati sul file di check
        Dim valueString As String
        Dim atmp() As String
        Dim valsplit As Char()
        Dim dblValue1 As Double
        Dim dblValue2 As Double
        Dim i As Integer
        valueString = String.Empty
        ' Everything from the first "(" onward becomes the parenthesised operand. The operand must
        ' close the string: text after ")" makes valueString fail its EndsWith test below, and the
        ' check returns with no warning.
        If ControlString.Contains("(") And ControlString.Contains(")") Then
            i = ControlString.IndexOf("("c)
            valueString = ControlString.Substring(i)
            ControlString = ControlString.Substring(0, i)
        End If
        valsplit = New Char() {"["c, "]"c}
        ' Splitting on both brackets with empty entries removed turns a string such as KEY[10]
        ' into {KEY, 10}. atmp(0) is the operator keyword and atmp(1) the literal operand, which
        ' the literal branches below require to be present.
        atmp = ControlString.Split(valsplit, StringSplitOptions.RemoveEmptyEntries)
        ' The Select has no Case Else, so a keyword not listed here performs no check at all; TRA
        ' and OUT are only handled in ComputeReadValue.
        Select Case atmp(0)
            Case TTMCTCFile.UGUALE
                ' A parenthesised operand is evaluated by CompareReadValue with the parentheses
                ' stripped. A False result means the check failed.
                If valueString.StartsWith("(") Then
                    ' An unclosed parenthesis is treated as an unusable rule and skipped silently
                    ' rather than reported.
                    If Not valueString.EndsWith(")") Then Return
                    If Not Me.CompareReadValue(valueString.Substring(1, valueString.Length - 2), Value, atmp(0)) Then
                        ' The warning's line number is derived from the entry name and value,
                        ' unlike the parse-failure warnings below, which use only the section
                        ' name.
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                Else
                    If atmp(1).StartsWith("(") Then
                        If Not atmp(1).EndsWith(")") Then Return
                        If Not Me.CompareReadValue(atmp(1).Substring(1, atmp(1).Length - 2), Value, atmp(0)) Then
                            Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If
                    Else
                        ' An empty read value is never checked against a literal operand.
                        If Value.Length > 0 Then
                            ' String.Equals is ordinal and case-sensitive, so "10" and "10.0"
                            ' count as different and raise the warning.
                            If String.Equals(atmp(1), Value) = False Then 'valore diverso
                                Me.AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName, String.Empty, String.Empty, TTMCTCFile.enTypeValue.UGUALE, atmp(1))
                            End If
                        End If
                    End If
                End If
            Case TTMCTCFile.MAGGIORE_UGUALE
                If valueString.StartsWith("(") Then
                    If Not valueString.EndsWith(")") Then Return
                    If Not Me.CompareReadValue(valueString.Substring(1, valueString.Length - 2), Value, atmp(0)) Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                Else
                    If atmp(1).StartsWith("(") Then
                        If Not atmp(1).EndsWith(")") Then Return
                        If Not Me.CompareReadValue(atmp(1).Substring(1, atmp(1).Length - 2), Value, atmp(0)) Then
                            Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If
                    Else
                        If Value.Length > 0 Then
                            Try
                                ' Both sides are parsed with the shared nfi format. A parse
                                ' failure on either side jumps to the Catch below.
                                dblValue2 = Convert.ToDouble(Value, Me.nfi)
                                dblValue1 = Convert.ToDouble(atmp(1), Me.nfi)
                                ' With a literal of 10, a read value of 9.5 warns, while 10 passes
                                ' because equality satisfies the greater-or-equal rule.
                                If dblValue2 < dblValue1 Then
                                    Me.AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName, String.Empty, String.Empty, TTMCTCFile.enTypeValue.MAGGIORE_UGUALE, dblValue1.ToString)
                                End If
                            Catch ex As SystemException
                                ' An unparseable value or literal is reported as a warning and
                                ' ends the check.
                                Me.AddErrorToList(SectionName, EntryName, ComputeErrorLineNumber(SectionName), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                Return
                            End Try
                        End If
                    End If
                End If
            Case TTMCTCFile.MAGGIORE
                If valueString.StartsWith("(") Then
                    If Not valueString.EndsWith(")") Then Return
                    If Not Me.CompareReadValue(valueString.Substring(1, valueString.Length - 2), Value, atmp(0)) Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                Else
                    If atmp(1).StartsWith("(") Then
                        If Not atmp(1).EndsWith(")") Then Return
                        If Not Me.CompareReadValue(atmp(1).Substring(1, atmp(1).Length - 2), Value, atmp(0)) Then
                            Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If
                    Else
                        If Value.Length > 0 Then
                            Try
                                dblValue2 = Convert.ToDouble(Value, Me.nfi)
                                dblValue1 = Convert.ToDouble(atmp(1), Me.nfi)
                                ' Strict comparison: with a literal of 10, a read value of 10
                                ' warns and 10.1 passes.
                                If dblValue2 <= dblValue1 Then
                                    Me.AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName, String.Empty, String.Empty, TTMCTCFile.enTypeValue.MAGGIORE, dblValue1.ToString)
                                End If
                            Catch ex As SystemException
                                Me.AddErrorToList(SectionName, EntryName, ComputeErrorLineNumber(SectionName), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                Return
                            End Try
                        End If
                    End If
                End If

            Case TTMCTCFile.MINORE_UGUALE
                If valueString.StartsWith("(") Then
                    If Not valueString.EndsWith(")") Then Return
                    If Not Me.CompareReadValue(valueString.Substring(1, valueString.Length - 2), Value, atmp(0)) Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                Else
                    If atmp(1).StartsWith("(") Then
                        If Not atmp(1).EndsWith(")") Then Return
                        If Not Me.CompareReadValue(atmp(1).Substring(1, atmp(1).Length - 2), Value, atmp(0)) Then
                            Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If
                    Else
                        If Value.Length > 0 Then
                            Try
                                dblValue2 = Convert.ToDouble(Value, Me.nfi)
                                dblValue1 = Convert.ToDouble(atmp(1), Me.nfi)
                                ' With a literal of 10, only values above 10 warn; 10 itself
                                ' passes.
                                If dblValue2 > dblValue1 Then
                                    Me.AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName, String.Empty, String.Empty, TTMCTCFile.enTypeValue.MINORE_UGUALE, dblValue1.ToString)
                                End If
                            Catch ex As SystemException
                                Me.AddErrorToList(SectionName, EntryName, ComputeErrorLineNumber(SectionName), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                Return
                            End Try
                        End If
                    End If
                End If

            Case TTMCTCFile.MINORE
                If valueString.StartsWith("(") Then
                    If Not valueString.EndsWith(")") Then Return
                    If Not Me.CompareReadValue(valueString.Substring(1, valueString.Length - 2), Value, atmp(0)) Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                Else
                    If atmp(1).StartsWith("(") Then
                        If Not atmp(1).EndsWith(")") Then Return
                        If Not Me.CompareReadValue(atmp(1).Substring(1, atmp(1).Length - 2), Value, atmp(0)) Then
                            Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If
                    Else
                        If Value.Length > 0 Then
                            Try
                                dblValue2 = Convert.ToDouble(Value, Me.nfi)
                                dblValue1 = Convert.ToDouble(atmp(1), Me.nfi)
                                ' Strict: with a literal of 10, 10 warns and 9.9 passes.
                                If dblValue2 >= dblValue1 Then
                                    Me.AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName, String.Empty, String.Empty, TTMCTCFile.enTypeValue.MINORE, dblValue1.ToString)
                                End If
                            Catch ex As SystemException
                                Me.AddErrorToList(SectionName, EntryName, ComputeErrorLineNumber(SectionName), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                                Return
                            End Try
                        End If
                    End If
                End If
            Case TTMCTCFile.DIVERSO
                If valueString.StartsWith("(") Then
                    If Not valueString.EndsWith(")") Then Return
                    If Not Me.CompareReadValue(valueString.Substring(1, valueString.Length - 2), Value, atmp(0)) Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                Else
                    If atmp(1).StartsWith("(") Then
                        If Not atmp(1).EndsWith(")") Then Return
                        If Not Me.CompareReadValue(atmp(1).Substring(1, atmp(1).Length - 2), Value, atmp(0)) Then
                            Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(EntryName, Value), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                        End If
                    Else
                        If Value.Length > 0 Then
                            ' The warning fires only on an exact ordinal match with the literal.
                            If String.Equals(atmp(1), Value) = True Then 'valore uguale
                                Me.AddErrorToList(SectionName, EntryName, Value, TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE, Me.FileName, String.Empty, String.Empty, TTMCTCFile.enTypeValue.DIVERSO, atmp(1))
                            End If
                        End If
                    End If
                End If

            Case TTMCTCFile.STRUMENTALE
                'controllo che non ci sia il caratter "#"
                'io faccio diventare , se c'è, il carattere che devo controllare uguale a
                'questo carattere ma lo devo solo TOGLIERE!
                If EntryValueWasManual Then Value = "#" & Value
                ' The manual flag is turned into a leading "#", so every manual entry warns here,
                ' as does any value that already starts with "#". An empty value that is not
                ' manual is not checked.
                If Value.Length > 0 Then
                    If Value(0) = "#"c Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(SectionName), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                End If
            Case TTMCTCFile.MANUALE
                'in questo caso devo controllare che ci sia il carattere "#"
                'devo FARLO DIVENTARE SE E' MANUALE
                If EntryValueWasManual Then Value = "#" & Value
                ' After the prefix, a manual entry always starts with "#" and passes, even when
                ' empty. A non-manual value passes only if its own text starts with "#", and an
                ' empty non-manual value is skipped.
                If Value.Length > 0 Then
                    If Value(0) <> "#"c Then
                        Me.AddErrorToList(SectionName, EntryName, Me.ComputeErrorLineNumber(SectionName), TTErrorClass.enErrorCode.ERR_MCTC_VALUE_FORMAT_SPECIAL_CHECK, TTErrorClass.enErrorType.WARNING_TYPE)
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Evaluates an expression through ComputeCheckValue, which fills ComputeValue, the
    ''' CompareValues range and the operator in CompareString, then tests value against the result.
    ''' It returns False only when the test fails and True otherwise, including when the expression
    ''' cannot be evaluated or the operator is not listed.
    ''' </summary>
    Private Function ComputeReadValue(ByVal line As String, ByRef ComputeValue As Double, ByRef CompareValues As Double(), ByRef CompareString As String, value As String) As Boolean 'ritorna il valore true in caso di problemi (lancio errori) 

        ' ComputeCheckValue may overwrite CompareString because it is passed ByRef. The operator
        ' chosen below therefore comes from the expression, not from the caller.
        If Not Me.ComputeCheckValue(line, ComputeValue, CompareValues, CompareString) Then Return True

        Select Case CompareString
            Case TTMCTCFile.MAGGIORE_UGUALE
                ' Conversion errors on value are not caught here and reach the caller.
                If Convert.ToDouble(value, nfi) < ComputeValue Then Return False
            Case TTMCTCFile.MAGGIORE
                If Convert.ToDouble(value, nfi) <= ComputeValue Then Return False
            Case TTMCTCFile.MINORE
                If Convert.ToDouble(value, nfi) >= ComputeValue Then Return False
            Case TTMCTCFile.MINORE_UGUALE
                If Convert.ToDouble(value, nfi) > ComputeValue Then Return False
            Case TTMCTCFile.UGUALE
                If Convert.ToDouble(value, nfi) <> ComputeValue Then Return False
            Case TTMCTCFile.DIVERSO
                If Convert.ToDouble(value, nfi) = ComputeValue Then Return False
            Case TTMCTCFile.TRA 'il valore ritornato deve stare all'interno di un range
                ' TRA is inclusive at both ends: with a range of 10 and 20, 10 and 20 pass and 25
                ' fails. CompareValues must hold at least two elements.
                If Convert.ToDouble(value, nfi) < CompareValues(0) Or Convert.ToDouble(value, nfi) > CompareValues(1) Then Return False
            Case TTMCTCFile.OUT
                ' OUT is the inverse of TRA: with a range of 10 and 20, 15 fails, while 9 and 21
                ' pass.
                If Convert.ToDouble(value, nfi) >= CompareValues(0) And Convert.ToDouble(value, nfi) <= CompareValues(1) Then Return False

        End Select
        'errore = rilevato dalla funzione ComputeCheckValue()
        Return True
    End Function

    'questa funzione ritorna TRUE solo se sono s elezioni o valori singoli uguali senza distinzione del tipo
    'o DIVERSO o UGUALE
    Private Function CompareReadValue(ByVal line As String, ByVal Value As String, ByRef CompareString As String) As Boolean 'ritorna il valore true in caso di problemi (lancio errori) 
        ' Returns False when Value fails the rule in line and True when it passes or when the rule
        ' cannot be applied. A line not starting with "[" is a numeric expression; otherwise line
        ' is a ";"-separated list of bracketed references to entries in this file or a loaded
        ' companion.
        Dim ComputeValue As Double
        Dim valsplit As Char()
        Dim atmp As String()
        Dim tmpValue As String
        Dim i As Integer
        Dim IsValueValid As Boolean
        Dim value2compare As String
        Dim file2go As TTMCTCFile
        ' Both times are built on today's date in the "H" branches, so only the time of day is
        ' compared.
        Dim timecomp1, timecomp2 As New DateTime

        'tratto un singolo VALORE NUMERICO
        If Not line.StartsWith("[") Then
            ' CompareValues holds a range when the expression has two bounds, as TRA and OUT use
            ' in ComputeReadValue.
            Dim CompareValues As Double() = Nothing  'tengo coll'array di double perchè posso avere anche due valori numerici ad es TRA 10-20
            'tratto la stringa uguale = VALORE NUMERICO
            'Value contiene una stringa che rappresenta comunque un VALORENUMERICO
            If CompareString.Length > 0 Then
                tmpValue = String.Empty
                ' A throwaway string receives the operator that ComputeCheckValue yields, so the
                ' caller's keyword in CompareString stays in control. An expression that cannot be
                ' evaluated passes.
                If Not Me.ComputeCheckValue(line, ComputeValue, CompareValues, tmpValue) Then Return True
                Dim tmpXmlValue As Double
                Try
                    'Gestione Decimali
                    i = Value.IndexOf(Convert.ToChar("."))
                    ' NumberDecimalDigits is set on the shared nfi and stays changed for any later
                    ' formatting that uses nfi; a value with no "." sets it to 0.
                    If i = -1 Then
                        nfi.NumberDecimalDigits = 0
                    Else
                        ' For "12.345", the "." sits at index 2 and the length is 6, so 6 - 1 - 2
                        ' = 3 decimal digits.
                        nfi.NumberDecimalDigits = Value.Length - 1 - i
                    End If
                    'FINE GESTIONE DECIMALI
                    tmpXmlValue = Convert.ToDouble(Value, Me.nfi)
                Catch ex As Exception
                    ' An unparseable read value makes the check fail.
                    Return False
                End Try
                ' A value that passes does not return here. It falls through to the piece loop
                ' below, where a line such as 10 gives one piece without "[", and that piece
                ' returns True.
                Select Case CompareString
                    Case TTMCTCFile.UGUALE
                        If tmpXmlValue <> ComputeValue Then Return False
                    Case TTMCTCFile.DIVERSO
                        If tmpXmlValue = ComputeValue Then Return False
                    Case TTMCTCFile.MAGGIORE
                        If tmpXmlValue <= ComputeValue Then Return False
                    Case TTMCTCFile.MINORE
                        If tmpXmlValue >= ComputeValue Then Return False
                    Case TTMCTCFile.MAGGIORE_UGUALE
                        If tmpXmlValue < ComputeValue Then Return False
                    Case TTMCTCFile.MINORE_UGUALE
                        If tmpXmlValue > ComputeValue Then Return False
                End Select

            Else
                ' With no operator supplied, the operator comes from the expression itself through
                ' ComputeReadValue.
                Return Me.ComputeReadValue(line, ComputeValue, CompareValues, CompareString, Value)
            End If
        End If 'tratto le selezioni 
        'Tratto le selezioni e i valori singoli. In questi casi non posso solo avere UGUALE e DIVERSO
        valsplit = New Char() {";"c}
        ' Empty pieces from doubled or trailing ";" are dropped. A line with no pieces at all
        ' reaches the final Return True.
        atmp = line.Split(valsplit, StringSplitOptions.RemoveEmptyEntries)
        For i = 0 To atmp.Length - 1
            'considero UGUALE e DIVERSO
            If Not atmp(i).StartsWith("[") Or Not atmp(i).EndsWith("]") Then Return True
            IsValueValid = True
            ' The brackets are removed before splitting, so "[FOT,SEC,KEY,N]" becomes
            ' "FOT,SEC,KEY,N".
            atmp(i) = atmp(i).Substring(1, atmp(i).Length - 2)
            valsplit = New Char() {","c}
            'trovo una vera stringa di check splittata in array di stringhe di 3 elementi
            Dim atmp2 As String() = atmp(i).Split(valsplit)
            value2compare = String.Empty
            ' A non-empty first field must match an extension key stored by GetSpecialCheckFiles.
            If Not atmp2(0).Length = 0 Then 'trovo il file con altri valori di check da controllare
                ' ListDictionary returns Nothing for an extension that was never stored; such a
                ' reference is skipped like a missing section or entry.
                file2go = DirectCast(Me.ListCheckFileList.Item(atmp2(0)), TTMCTCFile)
                ' A missing section or entry in the companion marks the piece as not valid. The
                ' piece is then skipped, not failed.
                If file2go IsNot Nothing AndAlso file2go.ContainsKey(atmp2(1)) Then
                    If file2go.Item(atmp2(1)).Contains(atmp2(2)) Then
                        value2compare = file2go.Item(atmp2(1), atmp2(2))
                    Else
                        IsValueValid = False
                    End If
                Else
                    IsValueValid = False
                End If

            Else
                ' With an empty first field, the referenced value is looked up in this file's own
                ' sections.
                If Me.ContainsKey(atmp2(1)) Then
                    If Me.Item(atmp2(1)).Contains(atmp2(2)) Then
                        value2compare = Me.Item(atmp2(1), atmp2(2))
                    Else
                        IsValueValid = False
                    End If
                Else
                    IsValueValid = False
                End If
            End If
            'confronto stringa DIVERSO o UGUALE
            If IsValueValid Then
                ' Each valid piece must pass on its own; the first failure returns False. An
                ' operator not listed here leaves the piece unchecked.
                Select Case CompareString
                    Case TTMCTCFile.UGUALE
                        ' Equality compares the raw strings and ignores the type field, so three
                        ' fields are enough for UGUALE and DIVERSO.
                        If String.Equals(Value, value2compare) = False Then Return False
                    Case TTMCTCFile.DIVERSO
                        If String.Equals(Value, value2compare) = True Then Return False
                    Case TTMCTCFile.MAGGIORE
                        Try
                            ' Ordered operators read the fourth field. "N" compares as numbers and
                            ' "H" as times; any other code leaves the piece unchecked.
                            If atmp2(3) = "N" Then
                                ' For example, a read value of 5 against a referenced 3 passes,
                                ' while 3 against 3 fails the strict comparison. Under "N" an
                                ' empty string on either side throws FormatException and fails.
                                If Convert.ToDouble(Value, nfi) <= Convert.ToDouble(value2compare.ToString, nfi) Then Return False
                            ElseIf atmp2(3) = "H" Then
                                If Value.Length <> 0 AndAlso value2compare.Length <> 0 Then
                                    ' "H" values are read as HHmmss from the first six characters,
                                    ' e.g. "093015" is 09:30:15. Both sides get today's date, so
                                    ' only the time of day is compared. A string shorter than six
                                    ' characters or an hour above 23 makes the piece fail, like
                                    ' format and overflow errors.
                                    timecomp1 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(Value.Substring(0, 2)), Convert.ToInt32(Value.Substring(2, 2)), Convert.ToInt32(Value.Substring(4, 2)))
                                    timecomp2 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(value2compare.Substring(0, 2)), Convert.ToInt32(value2compare.Substring(2, 2)), Convert.ToInt32(value2compare.Substring(4, 2)))
                                    ' Equal times fail the strict greater-than rule. If either
                                    ' side is empty, the "H" comparison is skipped.
                                    If DateTime.Compare(timecomp1, timecomp2) <= 0 Then Return False
                                End If
                            End If

                        Catch ex As ArgumentOutOfRangeException
                            ' A short time string, a field out of range, text that is not a
                            ' number, or an overflow all fail the piece rather than escaping.
                            Return False
                        Catch ex As FormatException
                            Return False
                        Catch ex As OverflowException
                            Return False
                        End Try
                    ' Mirror of MAGGIORE with the comparisons reversed; the same catches turn bad
                    ' input into a failed piece.
                    Case TTMCTCFile.MINORE
                        Try
                            If atmp2(3) = "N" Then
                                ' Strict: a read value equal to the referenced value fails.
                                If Convert.ToDouble(Value, nfi) >= Convert.ToDouble(value2compare.ToString, nfi) Then Return False
                            ElseIf atmp2(3) = "H" Then
                                If Value.Length <> 0 AndAlso value2compare.Length <> 0 Then
                                    timecomp1 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(Value.Substring(0, 2)), Convert.ToInt32(Value.Substring(2, 2)), Convert.ToInt32(Value.Substring(4, 2)))
                                    timecomp2 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(value2compare.Substring(0, 2)), Convert.ToInt32(value2compare.Substring(2, 2)), Convert.ToInt32(value2compare.Substring(4, 2)))
                                    ' An equal time fails the strict less-than rule.
                                    If DateTime.Compare(timecomp1, timecomp2) >= 0 Then Return False
                                End If
                            End If

                        Catch ex As ArgumentOutOfRangeException
                            Return False
                        Catch ex As FormatException
                            Return False
                        Catch ex As OverflowException
                            Return False
                        End Try
                    ' Equality passes here. Only a read value below the reference fails, whether
                    ' compared as a number or as a time.
                    Case TTMCTCFile.MAGGIORE_UGUALE
                        Try
                            If atmp2(3) = "N" Then
                                If Convert.ToDouble(Value, nfi) < Convert.ToDouble(value2compare.ToString, nfi) Then Return False
                            ElseIf atmp2(3) = "H" Then
                                If Value.Length <> 0 AndAlso value2compare.Length <> 0 Then
                                    timecomp1 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(Value.Substring(0, 2)), Convert.ToInt32(Value.Substring(2, 2)), Convert.ToInt32(Value.Substring(4, 2)))
                                    timecomp2 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(value2compare.Substring(0, 2)), Convert.ToInt32(value2compare.Substring(2, 2)), Convert.ToInt32(value2compare.Substring(4, 2)))
                                    If DateTime.Compare(timecomp1, timecomp2) < 0 Then Return False
                                End If
                            End If

                        Catch ex As ArgumentOutOfRangeException
                            Return False
                        Catch ex As FormatException
                            Return False
                        Catch ex As OverflowException
                            Return False
                        End Try
                    ' Equality passes here. Only a read value above the reference fails.
                    Case TTMCTCFile.MINORE_UGUALE
                        Try
                            If atmp2(3) = "N" Then
                                If Convert.ToDouble(Value, nfi) > Convert.ToDouble(value2compare.ToString, nfi) Then Return False
                            ElseIf atmp2(3) = "H" Then
                                If Value.Length <> 0 AndAlso value2compare.Length <> 0 Then
                                    timecomp1 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(Value.Substring(0, 2)), Convert.ToInt32(Value.Substring(2, 2)), Convert.ToInt32(Value.Substring(4, 2)))
                                    timecomp2 = New DateTime(Today.Year, Today.Month, Today.Day, Convert.ToInt32(value2compare.Substring(0, 2)), Convert.ToInt32(value2compare.Substring(2, 2)), Convert.ToInt32(value2compare.Substring(4, 2)))
                                    If DateTime.Compare(timecomp1, timecomp2) > 0 Then Return False
                                End If
                            End If

                        Catch ex As ArgumentOutOfRangeException
                            Return False
                        Catch ex As FormatException
                            Return False
                        Catch ex As OverflowException
                            Return False
                        End Try
                End Select
            End If
        Next
        ' Reached when every bracketed piece passed or was skipped as unresolved.
        Return True
    End Function

    ''' <summary>
    ''' Returns False for any input without reading its arguments. Under the convention above, a
    ''' caller would read that as a failed check.
    ''' </summary>
    Private Function CompareReadValue_(ByVal line As String, ByVal Value As String, ByRef CompareString As String) As Boolean 'ritorna il valore true in caso di problemi (lancio errori) 
        Return False
    End Function

End Class
End Namespace
