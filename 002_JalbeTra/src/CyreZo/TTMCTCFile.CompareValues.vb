' Resolves comparison operands for check lines against the sections and entries of loaded check
' files. CreateCompareValue has ReadCheckValues parse a check line, takes the single parsed check,
' and reads its section and entry either from this object or from another file held in
' ListCheckFileList. ComputeCheckValue parses an operation name followed by a braced,
' semicolon-separated list of numbers and bracketed references, and turns each item into a Double.
' Depending on the operation, it then subtracts the values into Value or copies them into
' CompareValues. Both methods rely on ListCheckFileList, and the second rewrites the shared nfi
' format before every conversion.
Imports JalbeTra.TTDate
Imports System.Windows.Forms
Imports JalbeTra.TTDateTime

Imports System.Collections.Specialized

Namespace CyreZo
    Partial Public Class TTMCTCFile
        Inherits CyreZo

        ''' <summary>
        ''' Returns String.Empty when no list holds exactly one check or the extern file is not
        ''' loaded, so those cases look the same as an entry whose value is empty.
        ''' </summary>
        Private Function CreateCompareValue(ByVal CheckLine As String, ByVal SectionName As String, ByVal EntryName As String, ByVal areChecksforResult As Boolean) As String
            Dim Check As strSpecialCheckValues
            Dim TargetFile As TTMCTCFile

            Dim TargetValue As String

            Dim CheckValues As ArrayList = Nothing
            Dim SignalNameCheckValues As ArrayList = Nothing
            Dim TableOptionsCheckValues As ArrayList

            'Default Checks analyse 
            TableOptionsCheckValues = Nothing
            ' ReadCheckValues fills the three lists by reference, and areChecksforResult is passed
            ' through unchanged.
            ReadCheckValues(CheckLine, CheckValues, SignalNameCheckValues, TableOptionsCheckValues, areChecksforResult)

            ' The lists are tried in this order, and only a list with exactly one element is used;
            ' a list holding two checks falls through to the next list.
            If CheckValues.Count = 1 Then
                Check = CType(CheckValues.Item(0), strSpecialCheckValues)
            ElseIf SignalNameCheckValues.Count = 1 Then
                Check = CType(SignalNameCheckValues.Item(0), strSpecialCheckValues)
                ' Signal-name checks and table-option checks take their section and entry from the
                ' caller's arguments, while a plain check keeps the ones parsed from the line.
                Check.SectionName = SectionName
                Check.EntryName = EntryName
            ElseIf TableOptionsCheckValues.Count = 1 Then
                Check = CType(TableOptionsCheckValues.Item(0), strSpecialCheckValues)
                Check.SectionName = SectionName
                Check.EntryName = EntryName
            Else
                Return String.Empty
            End If

            If Check.isExternFile Then
                'Correct File connected with the Check file whitout path
                TargetFile = CType(ListCheckFileList.Item(Check.ExternFileNameExtension), TTMCTCFile)
                If TargetFile Is Nothing Then
                    Return String.Empty
                End If
            Else
                'the check is in the same file of the "MCTC Line"
                TargetFile = Me
            End If

            TargetValue = TargetFile.Item(Check.SectionName, Check.EntryName)

            Return TargetValue

        End Function

        ''' <summary>
        ''' Returns False when there is no brace, an item fails to convert, a referenced file is not
        ''' loaded, or a section or entry is absent. OperationString is assigned even when a later
        ''' step fails.
        ''' </summary>
        Private Function ComputeCheckValue(ByVal line As String, ByRef Value As Double, ByRef CompareValues() As Double, ByRef OperationString As String) As Boolean

            Dim CommaPos As Integer
            Dim SpecialCheckItems() As String, ValuesComputation() As Double
            Dim FieldName As String = String.Empty
            Dim TargetFile As TTMCTCFile
            Dim TargetValue As String
            Dim i As Integer

            CommaPos = line.IndexOf("{"c)
            If CommaPos <> -1 Then
                OperationString = line.Substring(0, CommaPos)
            Else
                'Error: no operation string
                Return False
            End If
            ' Drops the brace and the final character, which is expected to be the closing brace.
            ' For "OP{1;2.5}" the body becomes "1;2.5".
            line = line.Substring(CommaPos + 1, line.Length - CommaPos - 2)

            'Se array monodimensionale -> Values()
            Dim sepchars(0) As [Char]
            sepchars(0) = ";"c

            ' Empty pieces, such as the one left by a trailing ";", are discarded, so the array is
            ' sized from real items only.
            SpecialCheckItems = line.Split(sepchars, StringSplitOptions.RemoveEmptyEntries)
            ReDim ValuesComputation(SpecialCheckItems.Length - 1)

            For i = 0 To SpecialCheckItems.Length - 1
                'Not ValuesKey
                If Not SpecialCheckItems(i).StartsWith("[") Or Not SpecialCheckItems(i).EndsWith("]") Then
                    Try
                        CommaPos = SpecialCheckItems(i).IndexOf("."c)

                        If CommaPos = -1 Then
                            nfi.NumberDecimalDigits = 0
                        Else
                            ' The digits after the point set NumberDecimalDigits. For "12.50" the
                            ' point is at index 2, giving 5 - 1 - 2 = 2.
                            nfi.NumberDecimalDigits = SpecialCheckItems(i).Length - 1 - CommaPos
                        End If

                        ValuesComputation(i) = Convert.ToDouble(SpecialCheckItems(i), nfi)

                    Catch ex As Exception
                        Return False
                    End Try
                Else
                    SpecialCheckItems(i) = SpecialCheckItems(i).Substring(1, SpecialCheckItems(i).Length - 2)
                    'separatore del carattere di virgola
                    sepchars(0) = ","c

                    Dim CheckItem() As String
                    ' A reference reads file,section,entry. With an empty file part, as in
                    ' "[,Sec,Ent]", the current object is searched instead of ListCheckFileList.
                    CheckItem = SpecialCheckItems(i).Split(sepchars)
                    FieldName = String.Empty

                    'Search if the Key is in Default file
                    If CheckItem(0).Length <> 0 Then
                        TargetFile = CType(ListCheckFileList.Item(CheckItem(0)), TTMCTCFile)
                        If TargetFile Is Nothing Then
                            Return False
                        End If

                        ' Both the section and the entry must exist; otherwise the whole
                        ' computation fails instead of using a default.
                        If TargetFile.ContainsKey(CheckItem(1)) AndAlso TargetFile.Item(CheckItem(1)).Contains(CheckItem(2)) Then
                            TargetValue = TargetFile.Item(CheckItem(1), CheckItem(2))
                        Else
                            Return False
                        End If
                    Else
                        'check if checkvalue is in current object
                        If (Me.ContainsKey(CheckItem(1))) AndAlso Item(CheckItem(1)).Contains(CheckItem(2)) Then
                            TargetValue = Me.Item(CheckItem(1), CheckItem(2))
                        Else
                            Return False
                        End If
                    End If
                    'TargetValue now contains the value but this value has to be converted into the double
                    Try
                        CommaPos = TargetValue.IndexOf("."c)

                        If CommaPos = -1 Then
                            nfi.NumberDecimalDigits = 0
                        Else
                            nfi.NumberDecimalDigits = TargetValue.Length - 1 - CommaPos
                        End If

                        ValuesComputation(i) = Convert.ToDouble(TargetValue, nfi)

                    Catch ex As Exception
                        Return False
                    End Try
                End If
            Next

            ' CompareValues is cleared before the operation is applied, so after MINUS or an
            ' unlisted operation it stays Nothing.
            CompareValues = Nothing
            Select Case OperationString
                Case MINUS
                    ' Every later value is subtracted from the first: values 10, 3 and 2 give
                    ' Value = 5.
                    Value = ValuesComputation(0)
                    For i = 1 To ValuesComputation.Count - 1
                        Value = Value - ValuesComputation(i)
                    Next

                Case TRA, OUT, ABS_DIFF_MINORE_UGUALE, ABS_DIFF_MAGGIORE, DIFF
                    ' These operations leave Value untouched and hand all operands to the caller
                    ' in their written order.
                    ReDim CompareValues(ValuesComputation.Count - 1)
                    For i = 0 To ValuesComputation.Count - 1
                        CompareValues(i) = ValuesComputation(i)
                    Next

            End Select

            'create OK
            Return True

        End Function

    End Class

End Namespace
