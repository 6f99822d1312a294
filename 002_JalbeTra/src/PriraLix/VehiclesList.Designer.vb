Namespace PriraLix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VehiclesList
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
        Dim ColorBlendVar As New System.Drawing.Drawing2D.ColorBlend
        Me.Esc = New JalbeTra.ValsaTra.TTButtonH
        Me.F1 = New JalbeTra.ValsaTra.TTButtonH
        Me.PlateList = New System.Windows.Forms.ListView
        Me.TitleBar = New JalbeTra.ValsaTra.TTFormBar
        Me.ListOfDuplicatedPlates = New System.Windows.Forms.ListView
        Me.LblDoublePlates = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Esc
        '
        Me.Esc.BackColor = System.Drawing.SystemColors.Control
        ColorBlendVar.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(130, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(180, Byte), Integer))}
        ColorBlendVar.Positions = New Single() {0.0!, 0.6!, 1.0!}
        Me.Esc.BackColorGradient = ColorBlendVar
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
        Me.Esc.TabIndex = 1
        Me.Esc.Tag = "0405"
        Me.Esc.Text = "Esci"
        Me.Esc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Esc.UseColorBrand = True
        Me.Esc.UseFixDimensions = True
        Me.Esc.UseVisualStyleBackColor = False
        '
        'F1
        '
        Me.F1.BackColor = System.Drawing.SystemColors.Control
        Me.F1.BackColorGradient = ColorBlendVar
        Me.F1.ButtonImage = ""
        Me.F1.ButtonImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.F1.ButtonImageRectangle = New System.Drawing.Rectangle(37, 7, 130, 100)
        Me.F1.ButtonTextRectangle = New System.Drawing.Rectangle(6, 47, 130, 30)
        Me.F1.FlatAppearance.BorderSize = 5
        Me.F1.FocusColor = System.Drawing.Color.LightCyan
        Me.F1.Font = New System.Drawing.Font("Arial", 16.0!, System.Drawing.FontStyle.Bold)
        Me.F1.FunctionalKeyAutoSize = True
        Me.F1.FunctionalKeyBackColor = System.Drawing.SystemColors.Control
        Me.F1.FunctionalKeyFocusColor = System.Drawing.Color.LightCyan
        Me.F1.FunctionalKeyFont = New System.Drawing.Font("Arial", 26.0!, System.Drawing.FontStyle.Bold)
        Me.F1.FunctionalKeyForeColor = System.Drawing.Color.Black
        Me.F1.FunctionalKeyLocation = New System.Drawing.Point(5, 5)
        Me.F1.FunctionalKeySize = New System.Drawing.Size(58, 41)
        Me.F1.FunctionalKeyText = "F1"
        Me.F1.FunctionalKeyTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.F1.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.F1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.F1.Location = New System.Drawing.Point(184, 670)
        Me.F1.Name = "F1"
        Me.F1.Size = New System.Drawing.Size(143, 82)
        Me.F1.TabIndex = 0
        Me.F1.Tag = "0415"
        Me.F1.Text = "Conferma"
        Me.F1.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.F1.UseColorBrand = True
        Me.F1.UseFixDimensions = True
        Me.F1.UseVisualStyleBackColor = False
        '
        'PlateList
        '
        Me.PlateList.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PlateList.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlateList.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.PlateList.FullRowSelect = True
        Me.PlateList.GridLines = True
        Me.PlateList.Location = New System.Drawing.Point(63, 167)
        Me.PlateList.Name = "PlateList"
        Me.PlateList.Size = New System.Drawing.Size(883, 280)
        Me.PlateList.TabIndex = 2
        Me.PlateList.UseCompatibleStateImageBehavior = False
        Me.PlateList.View = System.Windows.Forms.View.Details
        '
        'TitleBar
        '
        Me.TitleBar.BackColor = System.Drawing.Color.Blue
        Me.TitleBar.DemoVisible = False
        Me.TitleBar.DirectoryImage = "Img"
        Me.TitleBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TitleBar.ForeColor = System.Drawing.Color.White
        Me.TitleBar.Location = New System.Drawing.Point(0, 0)
        Me.TitleBar.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TitleBar.Name = "TitleBar"
        Me.TitleBar.Plate = ""
        Me.TitleBar.PlateBackColor = System.Drawing.Color.Black
        Me.TitleBar.PlateFont = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleBar.PlateForeColor = System.Drawing.Color.Black
        Me.TitleBar.ProgramName = "Label1"
        Me.TitleBar.Size = New System.Drawing.Size(1024, 56)
        Me.TitleBar.TabIndex = 3
        Me.TitleBar.Title = "TITLE"
        Me.TitleBar.TitleFont = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleBar.TitleTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TitleBar.UseDemoImage = False
        Me.TitleBar.VersionNumber = "Label1"
        '
        'ListOfDuplicatedPlates
        '
        Me.ListOfDuplicatedPlates.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ListOfDuplicatedPlates.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListOfDuplicatedPlates.ForeColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.ListOfDuplicatedPlates.FullRowSelect = True
        Me.ListOfDuplicatedPlates.GridLines = True
        Me.ListOfDuplicatedPlates.Location = New System.Drawing.Point(63, 499)
        Me.ListOfDuplicatedPlates.Name = "ListOfDuplicatedPlates"
        Me.ListOfDuplicatedPlates.Size = New System.Drawing.Size(883, 136)
        Me.ListOfDuplicatedPlates.TabIndex = 4
        Me.ListOfDuplicatedPlates.UseCompatibleStateImageBehavior = False
        Me.ListOfDuplicatedPlates.View = System.Windows.Forms.View.Details
        Me.ListOfDuplicatedPlates.Visible = False
        '
        'LblDoublePlates
        '
        Me.LblDoublePlates.BackColor = System.Drawing.Color.Transparent
        Me.LblDoublePlates.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDoublePlates.Location = New System.Drawing.Point(60, 468)
        Me.LblDoublePlates.Name = "LblDoublePlates"
        Me.LblDoublePlates.Size = New System.Drawing.Size(578, 30)
        Me.LblDoublePlates.TabIndex = 5
        Me.LblDoublePlates.Tag = "1367"
        Me.LblDoublePlates.Text = "Veicoli con targa tra loro uguale (non selezionabili)"
        '
        'VehiclesList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1020, 765)
        Me.Controls.Add(Me.LblDoublePlates)
        Me.Controls.Add(Me.ListOfDuplicatedPlates)
        Me.Controls.Add(Me.TitleBar)
        Me.Controls.Add(Me.PlateList)
        Me.Controls.Add(Me.F1)
        Me.Controls.Add(Me.Esc)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.Name = "VehiclesList"
        Me.ShowInTaskbar = False
        Me.Text = "VehiclesList"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Esc As JalbeTra.ValsaTra.TTButtonH
    Friend WithEvents F1 As JalbeTra.ValsaTra.TTButtonH
    Friend WithEvents PlateList As System.Windows.Forms.ListView
    Friend WithEvents TitleBar As JalbeTra.ValsaTra.TTFormBar
    Friend WithEvents ListOfDuplicatedPlates As System.Windows.Forms.ListView
    Friend WithEvents LblDoublePlates As System.Windows.Forms.Label
End Class
End Namespace
