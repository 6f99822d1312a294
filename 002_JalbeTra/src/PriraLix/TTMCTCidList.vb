' Holds the section and entry pairs whose values ReadSelectedAc2File fills in, one TTMCTCSection
' per pair. Add skips a pair that is already present, and the Item functions look up a value by
' pair or collect the values of every item with a given entry name. All lookups go through one
' linear IndexOf that matches both names, or only the entry name when the section is empty.
Namespace PriraLix
    ''' <summary>
    ''' One requested pair; Value stays Nothing until it is filled by a read.
    ''' </summary>
    <CLSCompliant(True)> _
    Public Class TTMCTCSection

        Private SectionNameVar As String
        Private EntryNameVar As String
        Private ValueVar As String
        Public Property SectionName() As String
            Get
                Return SectionNameVar
            End Get
            Set(ByVal Value As String)
                SectionNameVar = Value
            End Set
        End Property

        Public Property EntryName() As String
            Get
                Return EntryNameVar
            End Get
            Set(ByVal Value As String)
                EntryNameVar = Value
            End Set
        End Property

        'Valore Ricevuto Sulla Base di Section ed EntryName
        Public Property Value() As String
            Get
                Return ValueVar
            End Get
            Set(ByVal Value As String)
                ValueVar = Value
            End Set
        End Property
    End Class

    <CLSCompliant(True)> _
    Public Class TTListOfMCTCSection
        Inherits System.Collections.Generic.List(Of TTMCTCSection)

        'Aggiunge Un elemento alla Collection
        Public Overloads Sub Add(ByVal SectionName As String, ByVal EntryName As String)
            ' Duplicates are found through IndexOf, where an empty SectionName matches any
            ' section: Add("", "K") is skipped when K already exists under any section.
            Dim NewIdDevice As TTMCTCSection

            'Inserisce Solo Se Non Esiste Gia'
            If (IndexOf(SectionName, EntryName) <> -1) Then Return

            NewIdDevice = New TTMCTCSection
            NewIdDevice.SectionName = SectionName
            NewIdDevice.EntryName = EntryName
            MyBase.Add(NewIdDevice)
        End Sub

        'Recupera Value Sulla Base di SectionName e EntryName
        Public Function Item(ByVal SectionName As String, ByVal EntryName As String) As String
            Dim i As Integer

            ' Returns Nothing both for an unknown pair and for a pair whose Value was never set.
            i = IndexOf(SectionName, EntryName)
            If (i = -1) Then Return Nothing
            Return (MyBase.Item(i).Value)
        End Function
        ''' <summary>
        ''' Collects the Value of every item with this EntryName, whatever its section, in list
        ''' order; returns Nothing, not an empty collection, when no item matches.
        ''' </summary>
        Public Function Item(ByVal EntryName As String) As Collections.Specialized.StringCollection
            Dim i As Integer
            Dim SC As Collections.Specialized.StringCollection = Nothing

            For i = 0 To MyBase.Count - 1
                If (String.Equals(MyBase.Item(i).EntryName, EntryName)) Then
                    If (SC Is Nothing) Then SC = New Collections.Specialized.StringCollection
                    SC.Add(MyBase.Item(i).Value)
                End If
            Next

            Return SC
        End Function

        'Gestione Indice
        Private Overloads Function IndexOf(ByVal EntryName As String) As Integer
            ' The entry-only forms pass an empty section, which matches any section.
            Return IndexOf(String.Empty, EntryName)
        End Function
        Private Overloads Function IndexOf(ByVal SectionName As String, ByVal EntryName As String) As Integer
            Return IndexOf(SectionName, EntryName, 0)
        End Function

        Private Overloads Function IndexOf(ByVal EntryName As String, ByVal StartIndex As Integer) As Integer
            Return IndexOf(String.Empty, EntryName, StartIndex)
        End Function

        ''' <summary>
        ''' Linear scan from StartIndex where the first match wins. With items (A,K) then (B,K),
        ''' IndexOf("B","K") gives 1 and IndexOf("","K") gives 0. And and Or evaluate both sides, so
        ''' SectionName.Length is read on every pass and a Nothing SectionName throws.
        ''' </summary>
        Private Overloads Function IndexOf(ByVal SectionName As String, ByVal EntryName As String, ByVal StartIndex As Integer) As Integer
            Dim i As Integer

            For i = StartIndex To MyBase.Count - 1
                If ((String.Equals(SectionName, MyBase.Item(i).SectionName) And String.Equals(EntryName, MyBase.Item(i).EntryName)) Or _
                (SectionName.Length = 0 And String.Equals(EntryName, MyBase.Item(i).EntryName))) Then Return i
            Next
            Return -1
        End Function
    End Class

End Namespace
