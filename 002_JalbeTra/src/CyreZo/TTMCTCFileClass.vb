' Evaluates one check condition against a value and reports whether it holds. A condition carries
' a section and entry name, a Value, a comparand in OperationValue, a type letter and an operation
' symbol. When the comparand has exactly four comma-separated parts, it is first replaced by an
' entry read through the two-key default indexer, either on this instance or on another TTMCTCFile
' taken from ListCheckFileList. The condition is passed ByRef, so the caller sees the rewritten
' OperationValue and, for SUBSTRING, the shortened Value. The resolved comparand is also returned
' through NewOperationValue.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Drawing
Imports System.Collections.Specialized
Imports System.Drawing.Printing
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Namespace CyreZo
    Partial Public Class TTMCTCFile
        Inherits CyreZo

#Region "TTMCTCFile Private Variables"

#End Region

#Region "TTMCTCFile CheckFile Function"

        ''' <summary>
        ''' Returns whether Value satisfies OperationSymbol against OperationValue, reading the
        ''' comparison by TypeValue: "N" as numbers, "D" and "d" as dates in DDMMYYYY form, "X" and
        ''' "G" as flag strings. Both parameters are ByRef because the method writes the resolved
        ''' comparand into each of them.
        ''' </summary>
        Private Function isTheConditionOk(ByRef SpecialCheckValue As strSpecialCheckValues, ByRef NewOperationValue As String) As Boolean

            ' Starts as passed, and every branch can only set it to False. So an unlisted symbol
            ' passes, and so does a comparison symbol whose TypeValue is not N, D or d.
            Dim Ok As Boolean = True
            Dim i As Integer
            Dim Separators As Char()
            Dim OperationValues As String()
            Dim NewValue As Double
            Dim OldValue As Double
            Dim NewValueD As Date
            Dim OldValueD As Date
            Dim nStr1 As String
            Dim nStr2 As String
            Dim ListaDipendenzeDB As TTMCTCFile


            ' The reference lookup runs only when both the section and the entry name are
            ' non-empty; otherwise the comparand is used as written.
            If SpecialCheckValue.SectionName.Length > 0 And SpecialCheckValue.EntryName.Length > 0 Then
                Separators = New [Char](0 To 0) {}
                Separators(0) = ","c
                OperationValues = SpecialCheckValue.OperationValue.Split(Separators)

                ' Only a comparand with exactly four parts is read as a reference. For example,
                ' "F,SEC,KEY,x" reads entry (SEC, KEY) from the file registered under F, and
                ' ",SEC,KEY,x" reads it from this instance. Any other part count leaves the
                ' comparand as a literal.
                If OperationValues.Count = 4 Then 'Potrebbe essere una lettura da altro file nell'ambito di una select
                    If OperationValues(0).Length > 0 Then 'File diverso
                        ' ListCheckFileList is looked up by the first part, and the result is cast
                        ' to TTMCTCFile, so the registered object must be of that type.
                        ListaDipendenzeDB = CType(ListCheckFileList(OperationValues(0)), TTMCTCFile)
                    Else
                        ListaDipendenzeDB = Me
                    End If

                    ' This overwrites the comparand on the caller's condition as well, since it
                    ' arrives ByRef. Every branch below compares against the looked-up text, not
                    ' against the reference.
                    SpecialCheckValue.OperationValue = ListaDipendenzeDB(OperationValues(1), OperationValues(2))

                End If
            End If

            ' Captured before the Select, so the caller gets the resolved comparand even though
            ' the SUBSTRING branch later rewrites OperationValue again.
            NewOperationValue = SpecialCheckValue.OperationValue

            ' Each case either compares Value with the comparand or, for SUBSTRING, reshapes
            ' Value. A failing comparison only clears Ok and never throws on purpose.
            Select Case SpecialCheckValue.OperationSymbol
                Case enOperationSymbol.VUOTO
                    ' Ordinal, case-sensitive equality of the whole strings, with no wildcard
                    ' handling.
                    If Not String.Equals(SpecialCheckValue.OperationValue, SpecialCheckValue.Value) Then
                        Ok = False
                    End If
                Case enOperationSymbol.UGUALE
                    ' A leading "*" makes the comparand a suffix test, so "*01" matches "AB01". A
                    ' trailing "*" makes it a prefix test. The leading form is checked first, so
                    ' "*A*" requires the value to end with the literal "A*".
                    If SpecialCheckValue.OperationValue.StartsWith("*") Then
                        If Not SpecialCheckValue.Value.EndsWith(SpecialCheckValue.OperationValue.Substring(1)) Then Ok = False
                    Else
                        If SpecialCheckValue.OperationValue.EndsWith("*") Then
                            If Not SpecialCheckValue.Value.StartsWith(SpecialCheckValue.OperationValue.Substring(0, SpecialCheckValue.OperationValue.Length - 1)) Then Ok = False
                        Else
                            If Not String.Equals(SpecialCheckValue.OperationValue, SpecialCheckValue.Value) Then Ok = False
                        End If
                    End If
                Case enOperationSymbol.DIVERSO
                    ' Uses the same wildcard rules as the UGUALE branch with the result inverted:
                    ' a suffix, prefix or exact match fails the condition.
                    If SpecialCheckValue.OperationValue.StartsWith("*") Then
                        If SpecialCheckValue.Value.EndsWith(SpecialCheckValue.OperationValue.Substring(1)) Then Ok = False
                    Else
                        If SpecialCheckValue.OperationValue.EndsWith("*") Then
                            If SpecialCheckValue.Value.StartsWith(SpecialCheckValue.OperationValue.Substring(0, SpecialCheckValue.OperationValue.Length - 1)) Then Ok = False
                        Else
                            If String.Equals(SpecialCheckValue.OperationValue, SpecialCheckValue.Value) Then Ok = False
                        End If
                    End If
                Case enOperationSymbol.MAGGIORE

                    ' In every ordering branch, a parse failure on either side counts as a failed
                    ' condition rather than an error. Both numbers are parsed with nfi, and the
                    ' test is strict, so "12" against "10" passes while "10" against "10" fails.
                    If SpecialCheckValue.TypeValue = "N"c Then
                        Try
                            NewValue = Convert.ToDouble(SpecialCheckValue.Value, nfi)
                            OldValue = Convert.ToDouble(SpecialCheckValue.OperationValue, nfi)
                            If NewValue <= OldValue Then Ok = False

                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "D"c Then
                        Try
                            ' Characters 0-1 are the day, 2-3 the month and 4-7 the year. A string
                            ' shorter than eight characters, or an impossible day or month, raises
                            ' ArgumentOutOfRangeException, which is caught below as a failure.
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.Value.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.Value.Substring(0, 2)))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            ' Strict comparison: two equal dates fail this branch.
                            If NewValueD <= OldValueD Then Ok = False
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                            Exit Select
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "d"c Then
                        Try
                            nStr1 = SpecialCheckValue.Value.Substring(0, 2)
                            nStr2 = SpecialCheckValue.Value.Substring(2, 2)
                            ' The "d" variant accepts "00" as the day or month of Value only,
                            ' treating it as 01. A value known only to the month or year therefore
                            ' compares as the first day of that period. The comparand gets no such
                            ' substitution and must be a full date.
                            If nStr1 = "00" Then nStr1 = "01"
                            If nStr2 = "00" Then nStr2 = "01"
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(nStr2), Convert.ToInt32(nStr1))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD <= OldValueD Then Ok = False
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    End If

                ' Unlike MAGGIORE, equality passes here: the value fails only when it is smaller
                ' than the comparand. The parsing and failure rules are the same.
                Case enOperationSymbol.MAGGIORE_UGUALE
                    If SpecialCheckValue.TypeValue = "N"c Then
                        Try
                            NewValue = Convert.ToDouble(SpecialCheckValue.Value, nfi)
                            OldValue = Convert.ToDouble(SpecialCheckValue.OperationValue, nfi)
                            If NewValue < OldValue Then Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                            Exit Select
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "D"c Then
                        Try
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.Value.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.Value.Substring(0, 2)))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD < OldValueD Then Ok = False
                            Exit Select
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "d"c Then
                        Try
                            nStr1 = SpecialCheckValue.Value.Substring(0, 2)
                            nStr2 = SpecialCheckValue.Value.Substring(2, 2)
                            If nStr1 = "00" Then nStr1 = "01"
                            If nStr2 = "00" Then nStr2 = "01"
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(nStr2), Convert.ToInt32(nStr1))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD < OldValueD Then Ok = False
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    End If
                ' Strict less-than, so equal values fail; for example, "10" against "10" fails.
                Case enOperationSymbol.MINORE
                    If SpecialCheckValue.TypeValue = "N"c Then
                        Try
                            NewValue = Convert.ToDouble(SpecialCheckValue.Value, nfi)
                            OldValue = Convert.ToDouble(SpecialCheckValue.OperationValue, nfi)
                            If NewValue >= OldValue Then Ok = False

                        Catch ex1 As FormatException
                            Ok = False
                            Exit Select
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "D"c Then
                        Try
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.Value.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.Value.Substring(0, 2)))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD >= OldValueD Then Ok = False
                            Exit Select
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "d"c Then
                        Try
                            nStr1 = SpecialCheckValue.Value.Substring(0, 2)
                            nStr2 = SpecialCheckValue.Value.Substring(2, 2)
                            If nStr1 = "00" Then nStr1 = "01"
                            If nStr2 = "00" Then nStr2 = "01"
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(nStr2), Convert.ToInt32(nStr1))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD >= OldValueD Then Ok = False
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    End If

                ' Fails only when the value is greater than the comparand, so equal numbers or
                ' dates pass.
                Case enOperationSymbol.MINORE_UGUALE
                    If SpecialCheckValue.TypeValue = "N"c Then
                        Try
                            NewValue = Convert.ToDouble(SpecialCheckValue.Value, nfi)
                            OldValue = Convert.ToDouble(SpecialCheckValue.OperationValue, nfi)
                            If NewValue > OldValue Then Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                            Exit Select
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "D"c Then
                        Try
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.Value.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.Value.Substring(0, 2)))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD > OldValueD Then Ok = False
                            Exit Select
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    ElseIf SpecialCheckValue.TypeValue = "d"c Then
                        Try
                            nStr1 = SpecialCheckValue.Value.Substring(0, 2)
                            nStr2 = SpecialCheckValue.Value.Substring(2, 2)
                            If nStr1 = "00" Then nStr1 = "01"
                            If nStr2 = "00" Then nStr2 = "01"
                            NewValueD = New Date(Convert.ToInt32((SpecialCheckValue.Value.Substring(4, 4))), Convert.ToInt32(nStr2), Convert.ToInt32(nStr1))
                            OldValueD = New Date(Convert.ToInt32((SpecialCheckValue.OperationValue.Substring(4, 4))), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(2, 2)), Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, 2)))
                            If NewValueD > OldValueD Then Ok = False
                        Catch ex3 As ArgumentOutOfRangeException
                            Ok = False
                        Catch ex1 As FormatException
                            Ok = False
                        Catch ex2 As OverflowException
                            Ok = False
                        End Try
                    End If

                Case enOperationSymbol.STRUMENTALE
                    ' Reads the first character without a length check, so an empty Value raises
                    ' IndexOutOfRangeException out of this method instead of returning False.
                    If SpecialCheckValue.Value(0) = "#"c Then
                        Ok = False
                    End If

                Case enOperationSymbol.MANUALE
                    ' The mirror of STRUMENTALE: it passes only when Value begins with "#". The
                    ' same exception on an empty Value applies.
                    If SpecialCheckValue.Value(0) <> "#"c Then
                        Ok = False
                    End If

                ' Finds the 1-based position of the last flag character in Value, or 0 if there is
                ' none, and compares it with the integer comparand. For example, with TypeValue
                ' "X" and Value "NSNSN" the position is 4, so OperationValue "4" passes.
                Case enOperationSymbol._AND
                    Dim NewValueChr As Char
                    ' For a TypeValue other than X or G, the flag character stays Chr(0), so the
                    ' position is 0 unless Value holds that character.
                    If SpecialCheckValue.TypeValue = "X"c Then 'Campo non assente
                        NewValueChr = "S"c
                    ElseIf SpecialCheckValue.TypeValue = "G"c Then
                        NewValueChr = "1"c '"SI"
                    End If

                    Dim NewValue2 As Integer = 0
                    For i = 0 To SpecialCheckValue.Value.Length - 1
                        If SpecialCheckValue.Value(i) = NewValueChr Then
                            NewValue2 = i + 1
                        End If
                    Next
                    ' A non-numeric comparand makes Convert.ToInt32 raise FormatException, which
                    ' is not caught here. The same holds for the NOT_AND and length branches.
                    If NewValue2 <> Convert.ToInt32(SpecialCheckValue.OperationValue) Then Ok = False

                ' Uses the same last-position search as _AND, but the condition fails when that
                ' position equals the comparand. For example, "SNN" with TypeValue "X" and
                ' comparand "1" fails.
                Case enOperationSymbol.NOT_AND
                    Dim NewValueChr As Char
                    If SpecialCheckValue.TypeValue = "X"c Then 'Campo non assente
                        NewValueChr = "S"c
                    ElseIf SpecialCheckValue.TypeValue = "G"c Then
                        NewValueChr = "1"c '"SI"
                    End If

                    Dim NewValue3 As Integer = 0
                    For i = 0 To SpecialCheckValue.Value.Length - 1
                        If SpecialCheckValue.Value(i) = NewValueChr Then
                            NewValue3 = i + 1
                        End If
                    Next
                    If NewValue3 = Convert.ToInt32(SpecialCheckValue.OperationValue) Then Ok = False

                ' The length tests compare Value.Length with the integer comparand.
                ' LUNGHEZZA_MAGGIORE is strict, so "ABC" against "3" fails.
                Case enOperationSymbol.LUNGHEZZA_MAGGIORE
                    If SpecialCheckValue.Value.Length <= Convert.ToInt32(SpecialCheckValue.OperationValue) Then Ok = False

                ' Also strict, so a value whose length equals the comparand fails.
                Case enOperationSymbol.LUNGHEZZA_MINORE
                    If SpecialCheckValue.Value.Length >= Convert.ToInt32(SpecialCheckValue.OperationValue) Then Ok = False

                Case enOperationSymbol.LUNGHEZZA_UGUALE
                    If SpecialCheckValue.Value.Length <> Convert.ToInt32(SpecialCheckValue.OperationValue) Then Ok = False

                Case enOperationSymbol.LUNGHEZZA_DIVERSA
                    If SpecialCheckValue.Value.Length = Convert.ToInt32(SpecialCheckValue.OperationValue) Then Ok = False

                ' Not a comparison: it cuts Value down in place and passes unless the cut throws.
                Case enOperationSymbol.SUBSTRING
                    Try
                        ' Strips leading and trailing "[" and then "]", so "[2,5]" becomes "2,5".
                        ' The trimmed text also reaches the caller's OperationValue, but
                        ' NewOperationValue keeps the untrimmed form.
                        SpecialCheckValue.OperationValue = SpecialCheckValue.OperationValue.Trim(CChar("[")).Trim(CChar("]"))
                        ' The first number is a zero-based start index and the second an exclusive
                        ' end index, not a length. A comparand with no comma makes Substring
                        ' throw, and the catch turns that into a failure.
                        Dim iPos As Integer = Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(0, SpecialCheckValue.OperationValue.IndexOf(",")))
                        Dim iLength As Integer = Convert.ToInt32(SpecialCheckValue.OperationValue.Substring(SpecialCheckValue.OperationValue.IndexOf(",") + 1))
                        ' For example, "[2,5]" on "ABCDEFG" gives start 2 and length 3.
                        Dim nLength As Integer = iLength - iPos
                        ' Clamps the length to what remains after the start, so "[2,5]" on "ABC"
                        ' yields "C". A start past the end leaves a negative length, Substring
                        ' throws, and the condition fails.
                        If nLength > SpecialCheckValue.Value.Length - iPos Then
                            nLength = SpecialCheckValue.Value.Length - iPos
                        End If
                        ' With "[2,5]" on "ABCDEFG" this leaves "CDE", and the ByRef parameter
                        ' carries it back to the caller.
                        SpecialCheckValue.Value = SpecialCheckValue.Value.Substring(iPos, nLength)
                    Catch ex As Exception
                        Ok = False
                    End Try

                ' Culture-sensitive prefix test. An empty comparand is a prefix of every value, so
                ' this branch then always fails. A null argument is caught as a failure.
                Case enOperationSymbol.INIZIO_DIVERSO
                    Try
                        If SpecialCheckValue.Value.StartsWith(SpecialCheckValue.OperationValue) Then
                            Ok = False
                        End If
                    Catch ex As Exception
                        Ok = False
                    End Try

                ' Passes only when Value begins with the comparand, so an empty comparand always
                ' passes. Any exception, such as one from a null string, counts as a failure.
                Case enOperationSymbol.INIZIO_UGUALE
                    Try
                        If Not SpecialCheckValue.Value.StartsWith(SpecialCheckValue.OperationValue) Then
                            Ok = False
                        End If
                    Catch ex As Exception
                        Ok = False
                    End Try

            End Select
            Return Ok
        End Function

#End Region

    End Class

End Namespace
