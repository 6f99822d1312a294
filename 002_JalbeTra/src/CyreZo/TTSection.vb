' Parses one INI-style section from text into a name and a key/value dictionary, compares
' sections, and writes a section back to text. Only the string constructor parses: it checks the
' header row and each entry row against the two patterns, and on the first mismatch it leaves an
' empty name and no entries. SameAs with a string parses its argument the same way before
' comparing.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

Namespace CyreZo
    ''' <summary>
    ''' Classe che mappa il concetto di SECTION 
    ''' di un file INI Standard Windows/UNIX
    ''' </summary>
    ''' <remarks></remarks>
    <CLSCompliant(True)> Public Class TTSection

#Region "Costanti"

        ''' <summary>
        ''' The first character class also holds '[', so a header passes as two or more characters
        ''' from '[', letters, digits and '_' followed by ']'. The constructor then drops the first
        ''' and last character, e.g. "[Linea]" gives "Linea".
        ''' </summary>
        Private Const RegexMCTCSectionString As String = "^[[A-Za-z0-9_]{2,}\]$"
        ''' <summary>
        ''' An entry is a key of letters, digits, '_' or '%', then '=', then either nothing or a
        ''' value drawn from the listed character ranges, which include '=' itself.
        ''' </summary>
        Private Const RegexEntryValueString As String = "^([A-Za-z0-9_%]{1,}(=)|[A-Za-z0-9_%]{1,}(=)[\x20-\x7F\xA0-\xFF\u20AC\u0081\u201A\u0192\u201E\u2026\u2020\u2021\u02C6\u2030\u0160\u2039\u0152\u008D\u017D\u008F\u0090\u2018\u2019\u201C\u201D\u2022\u2013\u2014\u02DC\u2122\u0161\u203A\u0153\u009D\u017E\u0178]{1,})$"

#End Region

#Region "Member"

        Private SectionNameVar As String
        Private EntryAndValueListVar As Dictionary(Of String, String)

#End Region

#Region "Proprietà"

        Public Property SectionName() As String
            Get
                Return SectionNameVar
            End Get
            Set(value As String)
                SectionNameVar = value
            End Set
        End Property

        Public Property EntryAndValueList() As Dictionary(Of String, String)
            Get
                Return EntryAndValueListVar
            End Get
            Set(value As Dictionary(Of String, String))
                EntryAndValueListVar = value
            End Set
        End Property

#End Region

#Region "Metodi"

        Public Sub New()
            EntryAndValueListVar = New Dictionary(Of String, String)()
        End Sub

        Public Sub New(SectionString As String)

            Me.EntryAndValueListVar = New Dictionary(Of String, String)()
            Dim SectionRowArray As String()
            Dim RowSeparator As String() = New String() {vbCrLf}
            ' Rows are split on CR+LF only, and empty rows are dropped; an empty input leaves no
            ' rows, so reading row 0 below throws IndexOutOfRangeException.
            SectionRowArray = SectionString.Split(RowSeparator, StringSplitOptions.RemoveEmptyEntries)

            ' La prima riga contiene il nome della sezione
            If Regex.Match(SectionRowArray(0), RegexMCTCSectionString).Length <> SectionRowArray(0).Length Then

                SectionNameVar = String.Empty
                Exit Sub
            Else
                SectionNameVar = SectionRowArray(0).Substring(1, SectionRowArray(0).Length - 2)
            End If

            ' Le righe successive contengono la lista
            Dim entrySeparatorIndex As Integer
            For rowIndex As Integer = 1 To SectionRowArray.Length - 1
                ' Se il formato di questa entry è valido
                If Regex.Match(SectionRowArray(rowIndex), RegexEntryValueString).Length <> SectionRowArray(rowIndex).Length Then
                    ' One bad row discards the whole section, including entries already added, so
                    ' callers see either a fully parsed section or an empty one.
                    SectionNameVar = String.Empty
                    Me.EntryAndValueListVar.Clear()
                    Exit Sub
                Else
                    ' Individua il carattere di separazione con il valore 
                    ' ( TENERE IL CONTO DI EVENTUALI CARATTERI '=' NEL VALORE
                    ' DELLA VARIBILE )
                    entrySeparatorIndex = SectionRowArray(rowIndex).IndexOf("="c)
                    ' IndexOf finds the first '=', so the key never contains one and later '='
                    ' signs stay in the value: "Targa=AB=1" gives key "Targa" and value "AB=1". A
                    ' repeated key makes Add throw ArgumentException.
                    Me.EntryAndValueListVar.Add _
                    (SectionRowArray(rowIndex).Substring(0, entrySeparatorIndex), _
                    SectionRowArray(rowIndex).Substring(entrySeparatorIndex + 1))
                End If
            Next
        End Sub

        Public Function SameAs(ByVal SectionString As String) As Boolean
            Dim otherSection As New TTSection(SectionString)
            Return Me.SameAs(otherSection)
        End Function

        'Confronta la sezione con un'altra sezione MCTC
        Public Function SameAs(ByVal SectionObject As TTSection) As Boolean
            If Not String.Equals(SectionObject.SectionName, _
               Me.SectionNameVar) Then
                Return False
            End If

            If SectionObject.EntryAndValueList.Count <> Me.EntryAndValueListVar.Count Then
                Return False
            End If

            ' Works on a copy so the other section keeps its entries; since the counts already
            ' match and keys are unique, an empty copy at the end means each key has an ordinally
            ' equal value on both sides, in any order.
            Dim RemainingEntries As New Dictionary(Of String, String)(SectionObject.EntryAndValueListVar)

            For Each kv As KeyValuePair(Of String, String) In Me.EntryAndValueListVar
                If RemainingEntries.ContainsKey(kv.Key) AndAlso _
                String.Equals _
                (kv.Value, RemainingEntries(kv.Key)) Then
                    RemainingEntries.Remove(kv.Key)
                End If
            Next

            If RemainingEntries.Count > 0 Then Return False

            Return True
        End Function


        Public Overrides Function ToString() As String
            Dim sectionBuilder As New StringBuilder
            sectionBuilder.Append("[")
            sectionBuilder.Append(Me.SectionNameVar)
            sectionBuilder.Append("]")
            ' CR+LF, which lets the output be parsed again by the string constructor.
            sectionBuilder.Append(vbCrLf)

            For Each kv As KeyValuePair(Of String, String) In Me.EntryAndValueListVar
                sectionBuilder.Append(kv.Key)
                sectionBuilder.Append("=")
                sectionBuilder.Append(kv.Value)
                sectionBuilder.Append(vbCrLf)
            Next
            Return sectionBuilder.ToString
        End Function


#End Region

    End Class
End Namespace
