Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TTDisplayCommunication
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CommunicationContainer = New System.Windows.Forms.SplitContainer
        Me.TimerBlinking = New System.Windows.Forms.Timer(Me.components)
        Me.CommunicationContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'CommunicationContainer
        '
        Me.CommunicationContainer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CommunicationContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommunicationContainer.Location = New System.Drawing.Point(0, 0)
        Me.CommunicationContainer.Name = "CommunicationContainer"
        '
        'CommunicationContainer.Panel1
        '
        Me.CommunicationContainer.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CommunicationContainer.Panel1MinSize = 0
        '
        'CommunicationContainer.Panel2
        '
        Me.CommunicationContainer.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CommunicationContainer.Panel2MinSize = 0
        Me.CommunicationContainer.Size = New System.Drawing.Size(50, 25)
        Me.CommunicationContainer.SplitterDistance = 25
        Me.CommunicationContainer.SplitterWidth = 1
        Me.CommunicationContainer.TabIndex = 0
        '
        'TTDisplayCommunication
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CommunicationContainer)
        Me.DoubleBuffered = True
        Me.Name = "TTDisplayCommunication"
        Me.Size = New System.Drawing.Size(50, 25)
        Me.CommunicationContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CommunicationContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents TimerBlinking As System.Windows.Forms.Timer
End Class
End Namespace
