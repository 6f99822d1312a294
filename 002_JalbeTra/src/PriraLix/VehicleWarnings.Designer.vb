Namespace PriraLix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VehicleWarnings
    Inherits JalbeTra.ValsaTra.FenleNix

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ColorBlend1 As System.Drawing.Drawing2D.ColorBlend = New System.Drawing.Drawing2D.ColorBlend
        Me.WarningList = New System.Windows.Forms.ListView
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Esc = New JalbeTra.ValsaTra.TTButtonH
        Me.LblMctcType = New System.Windows.Forms.Label
        Me.TitleBar = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'WarningList
        '
        Me.WarningList.BackColor = System.Drawing.Color.WhiteSmoke
        Me.WarningList.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WarningList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.WarningList.GridLines = True
        Me.WarningList.Location = New System.Drawing.Point(14, 111)
        Me.WarningList.Name = "WarningList"
        Me.WarningList.Size = New System.Drawing.Size(992, 540)
        Me.WarningList.TabIndex = 82
        Me.WarningList.UseCompatibleStateImageBehavior = False
        '
        'Esc
        '
        Me.Esc.BackColor = System.Drawing.SystemColors.Control
        ColorBlend1.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(180, Byte), Integer))}
        ColorBlend1.Positions = New Single() {0.0!, 0.6!, 1.0!}
        Me.Esc.BackColorGradient = ColorBlend1
        Me.Esc.ButtonImage = ""
        Me.Esc.ButtonImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.Esc.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
        Me.Esc.ButtonTextRectangle = New System.Drawing.Rectangle(6, 47, 130, 30)
        Me.Esc.FlatAppearance.BorderSize = 5
        Me.Esc.FocusColor = System.Drawing.Color.LightCyan
        Me.Esc.Font = New System.Drawing.Font("Arial", 16.0!, System.Drawing.FontStyle.Bold)
        Me.Esc.FunctionalKeyAutoSize = True
        Me.Esc.FunctionalKeyBackColor = System.Drawing.SystemColors.Control
        Me.Esc.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
        Me.Esc.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
        Me.Esc.FunctionalKeyForeColor = System.Drawing.Color.Black
        Me.Esc.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
        Me.Esc.FunctionalKeySize = New System.Drawing.Size(79, 41)
        Me.Esc.FunctionalKeyText = "Esc"
        Me.Esc.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Esc.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.Esc.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Esc.Location = New System.Drawing.Point(16, 670)
        Me.Esc.Name = "Esc"
        Me.Esc.Size = New System.Drawing.Size(143, 82)
        Me.Esc.TabIndex = 81
        Me.Esc.Tag = "0405"
        Me.Esc.Text = "Esci"
        Me.Esc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Esc.UseColorBrand = True
        Me.Esc.UseFixDimensions = True
        Me.Esc.UseVisualStyleBackColor = False
        '
        'LblMctcType
        '
        Me.LblMctcType.AutoSize = True
        Me.LblMctcType.BackColor = System.Drawing.Color.Transparent
        Me.LblMctcType.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMctcType.Location = New System.Drawing.Point(17, 81)
        Me.LblMctcType.Name = "LblMctcType"
        Me.LblMctcType.Size = New System.Drawing.Size(186, 22)
        Me.LblMctcType.TabIndex = 95
        Me.LblMctcType.Text = "File di tipo MCTCNet"
        '
        'TitleBar
        '
        Me.TitleBar.BackColor = System.Drawing.Color.Transparent
        Me.TitleBar.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold)
        Me.TitleBar.ForeColor = System.Drawing.Color.Black
        Me.TitleBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TitleBar.Location = New System.Drawing.Point(0, 0)
        Me.TitleBar.Name = "TitleBar"
        Me.TitleBar.Size = New System.Drawing.Size(1024, 51)
        Me.TitleBar.TabIndex = 96
        Me.TitleBar.Tag = ""
        Me.TitleBar.Text = "ERRORI FILE AC2"
        Me.TitleBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'VehicleWarnings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1020, 765)
        Me.Controls.Add(Me.TitleBar)
        Me.Controls.Add(Me.LblMctcType)
        Me.Controls.Add(Me.WarningList)
        Me.Controls.Add(Me.Esc)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.Name = "VehicleWarnings"
        Me.ShowInTaskbar = False
        Me.Text = "VehicleWarnings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WarningList As System.Windows.Forms.ListView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Esc As JalbeTra.ValsaTra.TTButtonH
    Friend WithEvents LblMctcType As System.Windows.Forms.Label
    Friend WithEvents TitleBar As System.Windows.Forms.Label
End Class
End Namespace
