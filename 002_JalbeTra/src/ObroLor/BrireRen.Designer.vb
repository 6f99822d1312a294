Namespace ObroLor
	Partial Friend Class BrireRen
		Inherits Control

		Private components As System.ComponentModel.IContainer

		Private WithEvents BtnStop As New Button
		Private WithEvents TrkBar As New TrackBar
		Private WithEvents LblTestVal As New Label
		Private WithEvents LblTitle As New Label
		Private WithEvents LblExpTitle As New Label
		Private WithEvents LblUnit As New Label

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
		End Sub

	End Class

End Namespace
