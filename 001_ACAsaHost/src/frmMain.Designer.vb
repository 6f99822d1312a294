<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.tmrRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.listUDP = New System.Windows.Forms.ListView()
        Me.col_SN = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.col_MODEL = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.col_IP = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.col_NOTE = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.frmMainBar = New JalbeTra.ValsaTra.TTFormBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnESC = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.AwnOrderClient1 = New AxoNet.AwnClient.AwnOrderClient(Me.components)
        Me.AwnOrderDisplayAdapter1 = New AxoNet.AwnClient.AwnOrderDisplayAdapter()
        Me.DataGrid1 = New System.Windows.Forms.DataGrid()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button2 = New System.Windows.Forms.Button()
        CType(Me.AwnOrderClient1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AwnOrderDisplayAdapter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrRefresh
        '
        '
        'NotifyIcon
        '
        Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
        Me.NotifyIcon.Text = "ACAsaHost v0.8"
        Me.NotifyIcon.Visible = True
        '
        'listUDP
        '
        Me.listUDP.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col_SN, Me.col_MODEL, Me.col_IP, Me.col_NOTE})
        Me.listUDP.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.listUDP.FullRowSelect = True
        Me.listUDP.GridLines = True
        Me.listUDP.Location = New System.Drawing.Point(12, 490)
        Me.listUDP.Name = "listUDP"
        Me.listUDP.Size = New System.Drawing.Size(1000, 266)
        Me.listUDP.TabIndex = 7
        Me.listUDP.UseCompatibleStateImageBehavior = False
        Me.listUDP.View = System.Windows.Forms.View.Details
        '
        'col_SN
        '
        Me.col_SN.Text = "Serial Number"
        Me.col_SN.Width = 160
        '
        'col_MODEL
        '
        Me.col_MODEL.Text = "Model"
        Me.col_MODEL.Width = 160
        '
        'col_IP
        '
        Me.col_IP.Text = "Ip Address"
        Me.col_IP.Width = 160
        '
        'col_NOTE
        '
        Me.col_NOTE.Text = "State"
        Me.col_NOTE.Width = 500
        '
        'frmMainBar
        '
        Me.frmMainBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.frmMainBar.BackgroundImage = CType(resources.GetObject("frmMainBar.BackgroundImage"), System.Drawing.Image)
        Me.frmMainBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.frmMainBar.DemoVisible = False
        Me.frmMainBar.DirectoryImage = "Img"
        Me.frmMainBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.frmMainBar.ForeColor = System.Drawing.Color.White
        Me.frmMainBar.Location = New System.Drawing.Point(0, 0)
        Me.frmMainBar.Name = "frmMainBar"
        Me.frmMainBar.Plate = ""
        Me.frmMainBar.PlateBackColor = System.Drawing.Color.Transparent
        Me.frmMainBar.PlateFont = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.frmMainBar.PlateForeColor = System.Drawing.Color.Transparent
        Me.frmMainBar.ProgramName = "..."
        Me.frmMainBar.Size = New System.Drawing.Size(1024, 56)
        Me.frmMainBar.TabIndex = 8
        Me.frmMainBar.Title = "A/C Asanetwork"
        Me.frmMainBar.TitleFont = New System.Drawing.Font("Arial", 27.7!, System.Drawing.FontStyle.Bold)
        Me.frmMainBar.TitleTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.frmMainBar.UseDemoImage = False
        Me.frmMainBar.VersionNumber = "..."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 26)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Orders List"
        Me.Label1.UseCompatibleTextRendering = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(13, 459)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(211, 26)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Connected Stations"
        Me.Label2.UseCompatibleTextRendering = True
        '
        'btnESC
        '
        Me.btnESC.BackColor = System.Drawing.Color.Transparent
        Me.btnESC.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnESC.ForeColor = System.Drawing.Color.Black
        Me.btnESC.Location = New System.Drawing.Point(982, 12)
        Me.btnESC.Name = "btnESC"
        Me.btnESC.Size = New System.Drawing.Size(30, 30)
        Me.btnESC.TabIndex = 12
        Me.btnESC.Text = "X"
        Me.btnESC.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Button1.Location = New System.Drawing.Point(837, 400)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(175, 52)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Abort"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'AwnOrderClient1
        '
        Me.AwnOrderClient1.ConfigFile = "C:\RENTADEX\Projects\AC\Asanet\SW\RENTADEXAsaHost\WC\Resources\OK_Services.xml"
        Me.AwnOrderClient1.DeleteOnQuery = True
        Me.AwnOrderClient1.DisplayAdapter = Me.AwnOrderDisplayAdapter1
        Me.AwnOrderClient1.Filter = Nothing
        Me.AwnOrderClient1.License = ">enter license here<"
        Me.AwnOrderClient1.ListSaveDir = Nothing
        Me.AwnOrderClient1.QueryOnStart = True
        Me.AwnOrderClient1.SynchronizingObject = Me
        Me.AwnOrderClient1.UseMultipleOrders = True
        '
        'AwnOrderDisplayAdapter1
        '
        Me.AwnOrderDisplayAdapter1.ColumnHeaderDescription = "Description"
        Me.AwnOrderDisplayAdapter1.ColumnHeaderOrder = "Order"
        Me.AwnOrderDisplayAdapter1.ColumnHeaderPlate = "Plate"
        Me.AwnOrderDisplayAdapter1.ColumnHeaderPos = "Pos"
        Me.AwnOrderDisplayAdapter1.ColumnHeaderState = "State"
        Me.AwnOrderDisplayAdapter1.ColumnWidths = New Integer() {75, 25, 50, 75, 771}
        Me.AwnOrderDisplayAdapter1.Display = Me.DataGrid1
        Me.AwnOrderDisplayAdapter1.Index = -1
        Me.AwnOrderDisplayAdapter1.OwnDLoc = Nothing
        Me.AwnOrderDisplayAdapter1.ShowAllOrders = False
        '
        'DataGrid1
        '
        Me.DataGrid1.AllowNavigation = False
        Me.DataGrid1.AllowSorting = False
        Me.DataGrid1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGrid1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGrid1.CaptionVisible = False
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.DataSource = CType(resources.GetObject("DataGrid1.DataSource"), Object)
        Me.DataGrid1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.LinkColor = System.Drawing.SystemColors.Highlight
        Me.DataGrid1.Location = New System.Drawing.Point(12, 94)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.Size = New System.Drawing.Size(1000, 300)
        Me.DataGrid1.TabIndex = 13
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.Image = My.Resources.Resources.X_ASA_AC1234_bis
        Me.PictureBox1.Location = New System.Drawing.Point(158, 451)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(193, 41)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.Transparent
        Me.Button2.Font = New System.Drawing.Font("Arial Black", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(946, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(30, 30)
        Me.Button2.TabIndex = 15
        Me.Button2.Text = " -"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.DataGrid1)
        Me.Controls.Add(Me.btnESC)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.listUDP)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.frmMainBar)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Form1"
        CType(Me.AwnOrderClient1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AwnOrderDisplayAdapter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrRefresh As System.Windows.Forms.Timer
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents listUDP As System.Windows.Forms.ListView
    Friend WithEvents col_SN As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_MODEL As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_IP As System.Windows.Forms.ColumnHeader
    Friend WithEvents frmMainBar As JalbeTra.ValsaTra.TTFormBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnESC As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents AwnOrderClient1 As AxoNet.AwnClient.AwnOrderClient
    Friend WithEvents AwnOrderDisplayAdapter1 As AxoNet.AwnClient.AwnOrderDisplayAdapter
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents col_NOTE As System.Windows.Forms.ColumnHeader
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
