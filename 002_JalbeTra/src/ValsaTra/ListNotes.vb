' Holds notes keyed by file type in a list of pairs, read and written through the default
' property. A lookup returns the note of the first entry with that type, or Nothing. An assignment
' replaces that entry's note or appends a new pair.
Namespace ValsaTra

Public Class ListNotes
    Inherits List(Of ListNotes.strNotes)
    Structure strNotes
        Dim TypeFile As Note.enFileType
        Dim Note As String
    End Structure
    Default Public Property Item(ByVal ValueType As Note.enFileType) As String
        Get
            For i As Integer = 0 To Me.Count - 1
                ' strNotes is a structure, so this is a copy. The setter must therefore write it
                ' back with MyBase.Item(i).
                Dim tmpStruct As strNotes = (MyBase.Item(i))
                If tmpStruct.TypeFile = ValueType Then
                    Return tmpStruct.Note
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As String)
            For i As Integer = 0 To Me.Count - 1
                Dim tmpStruct As strNotes = (MyBase.Item(i))
                If tmpStruct.TypeFile = ValueType Then
                    tmpStruct.Note = value
                    MyBase.Item(i) = tmpStruct
                    Return
                End If
            Next
            Me.Add(ValueType, value)
        End Set
    End Property
    ''' <summary>
    ''' Appends without checking for an existing entry of the same type, so a duplicate is never
    ''' seen by the default property.
    ''' </summary>
    Overloads Sub Add(ByVal TypeFile As Note.enFileType, ByVal Value As String)
        Dim tmpStruct As strNotes = New strNotes
        tmpStruct.TypeFile = TypeFile
        tmpStruct.Note = Value
        MyBase.Add(tmpStruct)
    End Sub
End Class


End Namespace
