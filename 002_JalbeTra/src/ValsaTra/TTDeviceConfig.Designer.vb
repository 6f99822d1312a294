Imports JalbeTra.ValsaTra

Namespace ValsaTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class TTDeviceConfig
    Inherits JalbeTra.ValsaTra.TTGroupBox

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                Me.DisposeControl()
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents BtnSaveDeviceCfg As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    Private Sub InitializeComponent()
        Me.PanelType2 = New System.Windows.Forms.Panel
        Me.RdBtnColumn3Type3 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn3Type1 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn3Type2 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn3Type4 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn3Type5 = New System.Windows.Forms.RadioButton
        Me.PanelType1 = New System.Windows.Forms.Panel
        Me.RdBtnColumn2Type3 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn2Type1 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn2Type2 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn2Type4 = New System.Windows.Forms.RadioButton
        Me.RdBtnColumn2Type5 = New System.Windows.Forms.RadioButton
        Me.RdBtnDemo = New System.Windows.Forms.RadioButton
        Me.RdBtnWork = New System.Windows.Forms.RadioButton
        Me.PanelDevices = New System.Windows.Forms.Panel
        Me.RdBtn3 = New System.Windows.Forms.RadioButton
        Me.RdBtn1 = New System.Windows.Forms.RadioButton
        Me.RdBtn2 = New System.Windows.Forms.RadioButton
        Me.RdBtn4 = New System.Windows.Forms.RadioButton
        Me.RdBtn5 = New System.Windows.Forms.RadioButton
        Me.CmbSerialPortDevice2 = New System.Windows.Forms.ComboBox
        Me.LblSerialPortDevice2 = New System.Windows.Forms.Label
        Me.BtnSaveDeviceCfg = New System.Windows.Forms.Button
        Me.CmbLanguage = New System.Windows.Forms.ComboBox
        Me.CmbSerialPortDevice1 = New System.Windows.Forms.ComboBox
        Me.CmbProcedure = New System.Windows.Forms.ComboBox
        Me.LblSerialPortDevice1 = New System.Windows.Forms.Label
        Me.LblLanguage = New System.Windows.Forms.Label
        Me.LblProcedure = New System.Windows.Forms.Label
        Me.PanelDemoWork = New System.Windows.Forms.Panel
        Me.PanelType2.SuspendLayout()
        Me.PanelType1.SuspendLayout()
        Me.PanelDevices.SuspendLayout()
        Me.PanelDemoWork.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelType2
        '
        Me.PanelType2.Controls.Add(Me.RdBtnColumn3Type3)
        Me.PanelType2.Controls.Add(Me.RdBtnColumn3Type1)
        Me.PanelType2.Controls.Add(Me.RdBtnColumn3Type2)
        Me.PanelType2.Controls.Add(Me.RdBtnColumn3Type4)
        Me.PanelType2.Controls.Add(Me.RdBtnColumn3Type5)
        Me.PanelType2.Location = New System.Drawing.Point(846, 14)
        Me.PanelType2.Name = "PanelType2"
        Me.PanelType2.Size = New System.Drawing.Size(120, 132)
        Me.PanelType2.TabIndex = 11
        Me.PanelType2.Visible = False
        '
        'RdBtnColumn3Type3
        '
        Me.RdBtnColumn3Type3.AutoSize = True
        Me.RdBtnColumn3Type3.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn3Type3.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn3Type3.Location = New System.Drawing.Point(17, 54)
        Me.RdBtnColumn3Type3.Name = "RdBtnColumn3Type3"
        Me.RdBtnColumn3Type3.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn3Type3.TabIndex = 2
        Me.RdBtnColumn3Type3.TabStop = True
        Me.RdBtnColumn3Type3.Text = "Type N"
        Me.RdBtnColumn3Type3.UseVisualStyleBackColor = False
        Me.RdBtnColumn3Type3.Visible = False
        '
        'RdBtnColumn3Type1
        '
        Me.RdBtnColumn3Type1.AutoSize = True
        Me.RdBtnColumn3Type1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn3Type1.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn3Type1.Location = New System.Drawing.Point(17, 1)
        Me.RdBtnColumn3Type1.Name = "RdBtnColumn3Type1"
        Me.RdBtnColumn3Type1.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn3Type1.TabIndex = 0
        Me.RdBtnColumn3Type1.TabStop = True
        Me.RdBtnColumn3Type1.Text = "Type N"
        Me.RdBtnColumn3Type1.UseVisualStyleBackColor = False
        Me.RdBtnColumn3Type1.Visible = False
        '
        'RdBtnColumn3Type2
        '
        Me.RdBtnColumn3Type2.AutoSize = True
        Me.RdBtnColumn3Type2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn3Type2.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn3Type2.Location = New System.Drawing.Point(17, 28)
        Me.RdBtnColumn3Type2.Name = "RdBtnColumn3Type2"
        Me.RdBtnColumn3Type2.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn3Type2.TabIndex = 1
        Me.RdBtnColumn3Type2.TabStop = True
        Me.RdBtnColumn3Type2.Text = "Type N"
        Me.RdBtnColumn3Type2.UseVisualStyleBackColor = False
        Me.RdBtnColumn3Type2.Visible = False
        '
        'RdBtnColumn3Type4
        '
        Me.RdBtnColumn3Type4.AutoSize = True
        Me.RdBtnColumn3Type4.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn3Type4.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn3Type4.Location = New System.Drawing.Point(17, 81)
        Me.RdBtnColumn3Type4.Name = "RdBtnColumn3Type4"
        Me.RdBtnColumn3Type4.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn3Type4.TabIndex = 3
        Me.RdBtnColumn3Type4.TabStop = True
        Me.RdBtnColumn3Type4.Text = "Type N"
        Me.RdBtnColumn3Type4.UseVisualStyleBackColor = False
        Me.RdBtnColumn3Type4.Visible = False
        '
        'RdBtnColumn3Type5
        '
        Me.RdBtnColumn3Type5.AutoSize = True
        Me.RdBtnColumn3Type5.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn3Type5.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn3Type5.Location = New System.Drawing.Point(17, 109)
        Me.RdBtnColumn3Type5.Name = "RdBtnColumn3Type5"
        Me.RdBtnColumn3Type5.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn3Type5.TabIndex = 4
        Me.RdBtnColumn3Type5.TabStop = True
        Me.RdBtnColumn3Type5.Text = "Type N"
        Me.RdBtnColumn3Type5.UseVisualStyleBackColor = False
        Me.RdBtnColumn3Type5.Visible = False
        '
        'PanelType1
        '
        Me.PanelType1.Controls.Add(Me.RdBtnColumn2Type3)
        Me.PanelType1.Controls.Add(Me.RdBtnColumn2Type1)
        Me.PanelType1.Controls.Add(Me.RdBtnColumn2Type2)
        Me.PanelType1.Controls.Add(Me.RdBtnColumn2Type4)
        Me.PanelType1.Controls.Add(Me.RdBtnColumn2Type5)
        Me.PanelType1.Location = New System.Drawing.Point(725, 14)
        Me.PanelType1.Name = "PanelType1"
        Me.PanelType1.Size = New System.Drawing.Size(132, 132)
        Me.PanelType1.TabIndex = 10
        Me.PanelType1.Visible = False
        '
        'RdBtnColumn2Type3
        '
        Me.RdBtnColumn2Type3.AutoSize = True
        Me.RdBtnColumn2Type3.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn2Type3.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn2Type3.Location = New System.Drawing.Point(17, 54)
        Me.RdBtnColumn2Type3.Name = "RdBtnColumn2Type3"
        Me.RdBtnColumn2Type3.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn2Type3.TabIndex = 2
        Me.RdBtnColumn2Type3.TabStop = True
        Me.RdBtnColumn2Type3.Text = "Type N"
        Me.RdBtnColumn2Type3.UseVisualStyleBackColor = False
        Me.RdBtnColumn2Type3.Visible = False
        '
        'RdBtnColumn2Type1
        '
        Me.RdBtnColumn2Type1.AutoSize = True
        Me.RdBtnColumn2Type1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn2Type1.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn2Type1.Location = New System.Drawing.Point(17, 1)
        Me.RdBtnColumn2Type1.Name = "RdBtnColumn2Type1"
        Me.RdBtnColumn2Type1.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn2Type1.TabIndex = 0
        Me.RdBtnColumn2Type1.TabStop = True
        Me.RdBtnColumn2Type1.Text = "Type N"
        Me.RdBtnColumn2Type1.UseVisualStyleBackColor = False
        Me.RdBtnColumn2Type1.Visible = False
        '
        'RdBtnColumn2Type2
        '
        Me.RdBtnColumn2Type2.AutoSize = True
        Me.RdBtnColumn2Type2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn2Type2.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn2Type2.Location = New System.Drawing.Point(17, 28)
        Me.RdBtnColumn2Type2.Name = "RdBtnColumn2Type2"
        Me.RdBtnColumn2Type2.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn2Type2.TabIndex = 1
        Me.RdBtnColumn2Type2.TabStop = True
        Me.RdBtnColumn2Type2.Text = "Type N"
        Me.RdBtnColumn2Type2.UseVisualStyleBackColor = False
        Me.RdBtnColumn2Type2.Visible = False
        '
        'RdBtnColumn2Type4
        '
        Me.RdBtnColumn2Type4.AutoSize = True
        Me.RdBtnColumn2Type4.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn2Type4.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn2Type4.Location = New System.Drawing.Point(17, 81)
        Me.RdBtnColumn2Type4.Name = "RdBtnColumn2Type4"
        Me.RdBtnColumn2Type4.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn2Type4.TabIndex = 3
        Me.RdBtnColumn2Type4.TabStop = True
        Me.RdBtnColumn2Type4.Text = "Type N"
        Me.RdBtnColumn2Type4.UseVisualStyleBackColor = False
        Me.RdBtnColumn2Type4.Visible = False
        '
        'RdBtnColumn2Type5
        '
        Me.RdBtnColumn2Type5.AutoSize = True
        Me.RdBtnColumn2Type5.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtnColumn2Type5.ForeColor = System.Drawing.Color.Black
        Me.RdBtnColumn2Type5.Location = New System.Drawing.Point(17, 109)
        Me.RdBtnColumn2Type5.Name = "RdBtnColumn2Type5"
        Me.RdBtnColumn2Type5.Size = New System.Drawing.Size(76, 22)
        Me.RdBtnColumn2Type5.TabIndex = 4
        Me.RdBtnColumn2Type5.TabStop = True
        Me.RdBtnColumn2Type5.Text = "Type N"
        Me.RdBtnColumn2Type5.UseVisualStyleBackColor = False
        Me.RdBtnColumn2Type5.Visible = False
        '
        'RdBtnDemo
        '
        Me.RdBtnDemo.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold)
        Me.RdBtnDemo.ForeColor = System.Drawing.Color.Black
        Me.RdBtnDemo.Location = New System.Drawing.Point(3, 12)
        Me.RdBtnDemo.Name = "RdBtnDemo"
        Me.RdBtnDemo.Size = New System.Drawing.Size(73, 24)
        Me.RdBtnDemo.TabIndex = 0
        Me.RdBtnDemo.Text = "Demo"
        '
        'RdBtnWork
        '
        Me.RdBtnWork.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold)
        Me.RdBtnWork.ForeColor = System.Drawing.Color.Black
        Me.RdBtnWork.Location = New System.Drawing.Point(94, 12)
        Me.RdBtnWork.Name = "RdBtnWork"
        Me.RdBtnWork.Size = New System.Drawing.Size(74, 24)
        Me.RdBtnWork.TabIndex = 1
        Me.RdBtnWork.Text = "Work"
        '
        'PanelDevices
        '
        Me.PanelDevices.Controls.Add(Me.RdBtn3)
        Me.PanelDevices.Controls.Add(Me.RdBtn1)
        Me.PanelDevices.Controls.Add(Me.RdBtn2)
        Me.PanelDevices.Controls.Add(Me.RdBtn4)
        Me.PanelDevices.Controls.Add(Me.RdBtn5)
        Me.PanelDevices.Location = New System.Drawing.Point(543, 14)
        Me.PanelDevices.Name = "PanelDevices"
        Me.PanelDevices.Size = New System.Drawing.Size(193, 132)
        Me.PanelDevices.TabIndex = 9
        Me.PanelDevices.Visible = False
        '
        'RdBtn3
        '
        Me.RdBtn3.AutoSize = True
        Me.RdBtn3.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtn3.ForeColor = System.Drawing.Color.Black
        Me.RdBtn3.Location = New System.Drawing.Point(17, 54)
        Me.RdBtn3.Name = "RdBtn3"
        Me.RdBtn3.Size = New System.Drawing.Size(91, 22)
        Me.RdBtn3.TabIndex = 2
        Me.RdBtn3.TabStop = True
        Me.RdBtn3.Text = "Device N"
        Me.RdBtn3.UseVisualStyleBackColor = False
        Me.RdBtn3.Visible = False
        '
        'RdBtn1
        '
        Me.RdBtn1.AutoSize = True
        Me.RdBtn1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtn1.ForeColor = System.Drawing.Color.Black
        Me.RdBtn1.Location = New System.Drawing.Point(17, 1)
        Me.RdBtn1.Name = "RdBtn1"
        Me.RdBtn1.Size = New System.Drawing.Size(91, 22)
        Me.RdBtn1.TabIndex = 0
        Me.RdBtn1.TabStop = True
        Me.RdBtn1.Text = "Device N"
        Me.RdBtn1.UseVisualStyleBackColor = False
        Me.RdBtn1.Visible = False
        '
        'RdBtn2
        '
        Me.RdBtn2.AutoSize = True
        Me.RdBtn2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtn2.ForeColor = System.Drawing.Color.Black
        Me.RdBtn2.Location = New System.Drawing.Point(17, 28)
        Me.RdBtn2.Name = "RdBtn2"
        Me.RdBtn2.Size = New System.Drawing.Size(91, 22)
        Me.RdBtn2.TabIndex = 1
        Me.RdBtn2.TabStop = True
        Me.RdBtn2.Text = "Device N"
        Me.RdBtn2.UseVisualStyleBackColor = False
        Me.RdBtn2.Visible = False
        '
        'RdBtn4
        '
        Me.RdBtn4.AutoSize = True
        Me.RdBtn4.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtn4.ForeColor = System.Drawing.Color.Black
        Me.RdBtn4.Location = New System.Drawing.Point(17, 81)
        Me.RdBtn4.Name = "RdBtn4"
        Me.RdBtn4.Size = New System.Drawing.Size(91, 22)
        Me.RdBtn4.TabIndex = 3
        Me.RdBtn4.TabStop = True
        Me.RdBtn4.Text = "Device N"
        Me.RdBtn4.UseVisualStyleBackColor = False
        Me.RdBtn4.Visible = False
        '
        'RdBtn5
        '
        Me.RdBtn5.AutoSize = True
        Me.RdBtn5.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RdBtn5.ForeColor = System.Drawing.Color.Black
        Me.RdBtn5.Location = New System.Drawing.Point(17, 109)
        Me.RdBtn5.Name = "RdBtn5"
        Me.RdBtn5.Size = New System.Drawing.Size(91, 22)
        Me.RdBtn5.TabIndex = 4
        Me.RdBtn5.TabStop = True
        Me.RdBtn5.Text = "Device N"
        Me.RdBtn5.UseVisualStyleBackColor = False
        Me.RdBtn5.Visible = False
        '
        'CmbSerialPortDevice2
        '
        Me.CmbSerialPortDevice2.BackColor = System.Drawing.Color.White
        Me.CmbSerialPortDevice2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmbSerialPortDevice2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSerialPortDevice2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbSerialPortDevice2.ForeColor = System.Drawing.Color.Black
        Me.CmbSerialPortDevice2.ItemHeight = 18
        Me.CmbSerialPortDevice2.Location = New System.Drawing.Point(450, 67)
        Me.CmbSerialPortDevice2.Name = "CmbSerialPortDevice2"
        Me.CmbSerialPortDevice2.Size = New System.Drawing.Size(76, 26)
        Me.CmbSerialPortDevice2.TabIndex = 7
        Me.CmbSerialPortDevice2.Visible = False
        '
        'LblSerialPortDevice2
        '
        Me.LblSerialPortDevice2.AutoSize = True
        Me.LblSerialPortDevice2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSerialPortDevice2.ForeColor = System.Drawing.Color.Black
        Me.LblSerialPortDevice2.Location = New System.Drawing.Point(344, 70)
        Me.LblSerialPortDevice2.Name = "LblSerialPortDevice2"
        Me.LblSerialPortDevice2.Size = New System.Drawing.Size(100, 18)
        Me.LblSerialPortDevice2.TabIndex = 6
        Me.LblSerialPortDevice2.Text = "Seriale RPM:"
        Me.LblSerialPortDevice2.Visible = False
        '
        'BtnSaveDeviceCfg
        '
        Me.BtnSaveDeviceCfg.Font = New System.Drawing.Font("Arial", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSaveDeviceCfg.ForeColor = System.Drawing.Color.Black
        Me.BtnSaveDeviceCfg.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnSaveDeviceCfg.Location = New System.Drawing.Point(9, 106)
        Me.BtnSaveDeviceCfg.Name = "BtnSaveDeviceCfg"
        Me.BtnSaveDeviceCfg.Size = New System.Drawing.Size(319, 40)
        Me.BtnSaveDeviceCfg.TabIndex = 12
        Me.BtnSaveDeviceCfg.Text = "Configura"
        Me.BtnSaveDeviceCfg.UseVisualStyleBackColor = True
        '
        'CmbLanguage
        '
        Me.CmbLanguage.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.CmbLanguage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLanguage.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbLanguage.ForeColor = System.Drawing.Color.Black
        Me.CmbLanguage.ItemHeight = 19
        Me.CmbLanguage.Location = New System.Drawing.Point(185, 52)
        Me.CmbLanguage.Name = "CmbLanguage"
        Me.CmbLanguage.Size = New System.Drawing.Size(143, 27)
        Me.CmbLanguage.TabIndex = 3
        '
        'CmbSerialPortDevice1
        '
        Me.CmbSerialPortDevice1.BackColor = System.Drawing.Color.White
        Me.CmbSerialPortDevice1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmbSerialPortDevice1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSerialPortDevice1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbSerialPortDevice1.ForeColor = System.Drawing.Color.Black
        Me.CmbSerialPortDevice1.ItemHeight = 18
        Me.CmbSerialPortDevice1.Location = New System.Drawing.Point(450, 28)
        Me.CmbSerialPortDevice1.Name = "CmbSerialPortDevice1"
        Me.CmbSerialPortDevice1.Size = New System.Drawing.Size(76, 26)
        Me.CmbSerialPortDevice1.TabIndex = 5
        '
        'CmbProcedure
        '
        Me.CmbProcedure.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.CmbProcedure.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CmbProcedure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbProcedure.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbProcedure.ForeColor = System.Drawing.Color.Black
        Me.CmbProcedure.ItemHeight = 19
        Me.CmbProcedure.Location = New System.Drawing.Point(9, 51)
        Me.CmbProcedure.Name = "CmbProcedure"
        Me.CmbProcedure.Size = New System.Drawing.Size(154, 27)
        Me.CmbProcedure.TabIndex = 1
        '
        'LblSerialPortDevice1
        '
        Me.LblSerialPortDevice1.AutoSize = True
        Me.LblSerialPortDevice1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSerialPortDevice1.ForeColor = System.Drawing.Color.Black
        Me.LblSerialPortDevice1.Location = New System.Drawing.Point(344, 31)
        Me.LblSerialPortDevice1.Name = "LblSerialPortDevice1"
        Me.LblSerialPortDevice1.Size = New System.Drawing.Size(62, 18)
        Me.LblSerialPortDevice1.TabIndex = 4
        Me.LblSerialPortDevice1.Text = "Seriale:"
        '
        'LblLanguage
        '
        Me.LblLanguage.AutoSize = True
        Me.LblLanguage.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLanguage.ForeColor = System.Drawing.Color.Black
        Me.LblLanguage.Location = New System.Drawing.Point(183, 31)
        Me.LblLanguage.Name = "LblLanguage"
        Me.LblLanguage.Size = New System.Drawing.Size(56, 18)
        Me.LblLanguage.TabIndex = 2
        Me.LblLanguage.Text = "Lingua"
        '
        'LblProcedure
        '
        Me.LblProcedure.AutoSize = True
        Me.LblProcedure.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblProcedure.ForeColor = System.Drawing.Color.Black
        Me.LblProcedure.Location = New System.Drawing.Point(8, 31)
        Me.LblProcedure.Name = "LblProcedure"
        Me.LblProcedure.Size = New System.Drawing.Size(82, 18)
        Me.LblProcedure.TabIndex = 0
        Me.LblProcedure.Text = "Procedura"
        '
        'PanelDemoWork
        '
        Me.PanelDemoWork.Controls.Add(Me.RdBtnDemo)
        Me.PanelDemoWork.Controls.Add(Me.RdBtnWork)
        Me.PanelDemoWork.Location = New System.Drawing.Point(347, 101)
        Me.PanelDemoWork.Name = "PanelDemoWork"
        Me.PanelDemoWork.Size = New System.Drawing.Size(173, 49)
        Me.PanelDemoWork.TabIndex = 8
        '
        'TTDeviceConfig
        '
        Me.Controls.Add(Me.PanelDemoWork)
        Me.Controls.Add(Me.BtnSaveDeviceCfg)
        Me.Controls.Add(Me.CmbLanguage)
        Me.Controls.Add(Me.CmbProcedure)
        Me.Controls.Add(Me.LblProcedure)
        Me.Controls.Add(Me.LblLanguage)
        Me.Controls.Add(Me.CmbSerialPortDevice1)
        Me.Controls.Add(Me.CmbSerialPortDevice2)
        Me.Controls.Add(Me.LblSerialPortDevice1)
        Me.Controls.Add(Me.LblSerialPortDevice2)
        Me.Controls.Add(Me.PanelDevices)
        Me.Controls.Add(Me.PanelType1)
        Me.Controls.Add(Me.PanelType2)
        Me.Size = New System.Drawing.Size(930, 174)
        Me.PanelType2.ResumeLayout(False)
        Me.PanelType2.PerformLayout()
        Me.PanelType1.ResumeLayout(False)
        Me.PanelType1.PerformLayout()
        Me.PanelDevices.ResumeLayout(False)
        Me.PanelDevices.PerformLayout()
        Me.PanelDemoWork.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmbSerialPortDevice1 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSerialPortDevice2 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbProcedure As System.Windows.Forms.ComboBox
    Friend WithEvents CmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents LblLanguage As System.Windows.Forms.Label
    Friend WithEvents LblProcedure As System.Windows.Forms.Label
    Friend WithEvents RdBtn5 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtn3 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtn4 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtn2 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtn1 As System.Windows.Forms.RadioButton
    Friend WithEvents LblSerialPortDevice1 As System.Windows.Forms.Label
    Friend WithEvents LblSerialPortDevice2 As System.Windows.Forms.Label
    Friend WithEvents PanelDevices As System.Windows.Forms.Panel
    Friend WithEvents PanelType1 As System.Windows.Forms.Panel
    Friend WithEvents RdBtnColumn2Type3 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn2Type1 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn2Type2 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn2Type4 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn2Type5 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnDemo As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnWork As System.Windows.Forms.RadioButton
    Friend WithEvents PanelType2 As System.Windows.Forms.Panel
    Friend WithEvents RdBtnColumn3Type3 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn3Type1 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn3Type2 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn3Type4 As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnColumn3Type5 As System.Windows.Forms.RadioButton
    Friend WithEvents PanelDemoWork As System.Windows.Forms.Panel

End Class
End Namespace
