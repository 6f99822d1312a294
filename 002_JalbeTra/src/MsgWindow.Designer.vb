Option Explicit On
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgWindow
    Inherits JalbeTra.ValsaTra.TTMsgWindow

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MsgWindow))
        Me.SuspendLayout()
        '
        'MsgWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ButtonsText = CType(resources.GetObject("$this.ButtonsText"), System.Collections.Specialized.StringCollection)
        Me.ClientSize = New System.Drawing.Size(944, 144)
        Me.Infos = CType(resources.GetObject("$this.Infos"), System.Collections.Specialized.StringCollection)
        Me.InfosFonts = CType(resources.GetObject("$this.InfosFonts"), System.Collections.Generic.List(Of System.Drawing.Font))
        Me.InfosForeColor = CType(resources.GetObject("$this.InfosForeColor"), System.Collections.Generic.List(Of System.Drawing.Color))
        Me.Name = "MsgWindow"
        Me.ResumeLayout(False)

    End Sub
End Class
