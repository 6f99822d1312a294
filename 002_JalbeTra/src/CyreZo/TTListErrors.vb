Imports System.ComponentModel
Imports System.Collections.Generic

Namespace CyreZo

#Region "TTListErrors"

    ''' <summary>
    ''' Classe base del layer ValsaTra per la gestione della lista degli errori
    ''' </summary>
    ''' <remarks></remarks>
    <System.CLSCompliant(True)> _
    Public Class TTListErrors
        Inherits CollectionBase

#Region "TTListErrors.Methods"

        ''' <summary>
        ''' Metodo che aggiunge un oggetto alla lista
        ''' </summary>
        ''' <param name="ErrorObject"></param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal ErrorObject As TTErrorClass)
            ' Duplicates are dropped without notice. An entry counts as a duplicate when
            ' ErrorCode, NumberLine, SectionName, EntryName and TypeError all match, so each Add
            ' costs one scan of the list.
            If Not Contains(ErrorObject) Then
                MyBase.List.Add(ErrorObject)
            End If
        End Sub

#End Region

#Region "TTListErrors.Interface"

        ''' <summary>
        ''' Proprietà INDEX che recupera o imposta l'elemento
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Default ReadOnly Property Item(ByVal index As Integer) As TTErrorClass
            Get
                ' An index at or past Count returns Nothing instead of throwing. A negative index
                ' still goes to the inner list.
                If index < MyBase.List.Count Then
                    Return CType(MyBase.List.Item(index), TTErrorClass)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Restituisce True se la lista contiene errori di tipo ERROR_TYPE
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ContainsErrors() As Boolean

            ' An empty list never holds errors.
            If MyBase.List.Count = 0 Then Return False

            For i As Integer = 0 To MyBase.List.Count - 1
                ' Both conditions must hold: an entry of ERROR_TYPE whose code is OK does not
                ' count, and neither does a non-OK entry of another type.
                If Not (Item(i).ErrorCode = TTErrorClass.enErrorCode.OK) And Item(i).TypeError = TTErrorClass.enErrorType.ERROR_TYPE Then
                    Return True
                End If
            Next

            Return False

        End Function

#End Region

#Region "DLLComFunctionClass.Interface.Load/Store"

        ''' <summary>
        ''' Verifica se un elemento è contenuto nella lista
        ''' </summary>
        ''' <param name="ErrorObject"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function Contains(ByVal ErrorObject As TTErrorClass) As Boolean
            For i As Integer = 0 To Count - 1
                With Item(i)
                    ' The VB And evaluates every comparison, and ErrorObject must not be Nothing
                    ' once the list has entries. The shared String.Equals treats two Nothing names
                    ' as equal.
                    If .ErrorCode = ErrorObject.ErrorCode And .NumberLine = ErrorObject.NumberLine _
                        And String.Equals(.SectionName, ErrorObject.SectionName) And String.Equals(.EntryName, ErrorObject.EntryName) _
                        And .TypeError = ErrorObject.TypeError Then

                        Return True
                    End If
                End With
            Next

            Return False
        End Function

#End Region

    End Class

#End Region


End Namespace
