Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTHorizontalDisplay
    Inherits System.Windows.Forms.Panel

    'Panel overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Panel Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Panel Form Designer
    'It can be modified using the Panel Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'TTHorizontalDisplay
        '
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
