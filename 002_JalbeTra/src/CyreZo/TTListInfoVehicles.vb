#Region "Imports"

Imports System.ComponentModel
Imports System.Collections.Generic
Imports JalbeTra.ObroLor

#End Region

Namespace CyreZo
#Region "TTListInfoVehicles"

    ''' <summary>
    ''' Classe per la gestione delle informazioni relative ai veicolii
    ''' </summary>
    ''' <remarks></remarks>
    <System.CLSCompliant(True)> _
     Public Class TTListInfoVehicles
        Inherits CollectionBase

#Region "TTListInfoItemLists.Interface"

        ''' <summary>
        ''' Proprietà INDEX che recupera o imposta l'elemento
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Default ReadOnly Property Item(ByVal index As Integer) As TTVehicle
            Get
                ' An index at or past Count returns Nothing instead of throwing.
                If index < MyBase.List.Count Then
                    Return CType(MyBase.List.Item(index), TTVehicle)
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region "TTListInfoItemLists.Methods"
        ''' <summary>
        ''' Metodo che aggiunge un oggetto alla lista
        ''' </summary>
        ''' <param name="VehicleObject"></param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal VehicleObject As TTVehicle)
            ' Vehicles are not checked for duplicates, unlike the error list.
            MyBase.List.Add(VehicleObject)
        End Sub


        ''' <summary>
        ''' Aggiunge alla lista corrente gli elementi contenuti nella lista passata il input
        ''' </summary>
        ''' <param name="ListVehiclesInfo"></param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal ListVehiclesInfo As TTListInfoVehicles)
            ' A missing source list adds nothing.
            If ListVehiclesInfo Is Nothing Then
                Exit Sub
            End If

            ' The upper bound is read once when the loop starts. Passing this same list therefore
            ' appends a single copy of its items instead of looping forever.
            For i As Integer = 0 To ListVehiclesInfo.Count - 1
                Add(ListVehiclesInfo(i))
            Next

        End Sub

#End Region

    End Class

#End Region

End Namespace
