<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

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
        Me.pnlConfig = New System.Windows.Forms.Panel()
        Me.btnTestXML = New System.Windows.Forms.Button()
        Me.btnTestjSon = New System.Windows.Forms.Button()
        Me.btnGetKeyInfo = New System.Windows.Forms.Button()
        Me.cmbKeyMode = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtFtpUserID = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtFTPPort = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtFTPHost = New System.Windows.Forms.TextBox()
        Me.txtFTPPassword = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtPOPServer = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtSendingPort = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSMTPServer = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtEmailID = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtReceivingPort = New System.Windows.Forms.TextBox()
        Me.isSMTPSSL = New System.Windows.Forms.CheckBox()
        Me.isAuthentication = New System.Windows.Forms.CheckBox()
        Me.isPopSSL = New System.Windows.Forms.CheckBox()
        Me.lblUpdate = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtContainerName = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtMonitorEmail = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txtKeyPin = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtKeyHash = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtProviderName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbSecName = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConfigureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.lblLabel = New System.Windows.Forms.LinkLabel()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.DGResult = New System.Windows.Forms.DataGridView()
        Me.PanelReadEmails = New System.Windows.Forms.Panel()
        Me.lblProcess = New System.Windows.Forms.Label()
        Me.pnlConfig.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.DGResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelReadEmails.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlConfig
        '
        Me.pnlConfig.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlConfig.Controls.Add(Me.btnTestXML)
        Me.pnlConfig.Controls.Add(Me.btnTestjSon)
        Me.pnlConfig.Controls.Add(Me.btnGetKeyInfo)
        Me.pnlConfig.Controls.Add(Me.cmbKeyMode)
        Me.pnlConfig.Controls.Add(Me.GroupBox3)
        Me.pnlConfig.Controls.Add(Me.GroupBox2)
        Me.pnlConfig.Controls.Add(Me.GroupBox1)
        Me.pnlConfig.Controls.Add(Me.lblUpdate)
        Me.pnlConfig.Controls.Add(Me.ProgressBar1)
        Me.pnlConfig.Controls.Add(Me.btnTest)
        Me.pnlConfig.Controls.Add(Me.Label11)
        Me.pnlConfig.Controls.Add(Me.txtContainerName)
        Me.pnlConfig.Controls.Add(Me.Label12)
        Me.pnlConfig.Controls.Add(Me.txtMonitorEmail)
        Me.pnlConfig.Controls.Add(Me.Label10)
        Me.pnlConfig.Controls.Add(Me.btnSave)
        Me.pnlConfig.Controls.Add(Me.txtKeyPin)
        Me.pnlConfig.Controls.Add(Me.Label4)
        Me.pnlConfig.Controls.Add(Me.txtKeyHash)
        Me.pnlConfig.Controls.Add(Me.Label3)
        Me.pnlConfig.Controls.Add(Me.txtProviderName)
        Me.pnlConfig.Controls.Add(Me.Label2)
        Me.pnlConfig.Controls.Add(Me.cmbSecName)
        Me.pnlConfig.Controls.Add(Me.Label1)
        Me.pnlConfig.Location = New System.Drawing.Point(12, 10)
        Me.pnlConfig.Name = "pnlConfig"
        Me.pnlConfig.Size = New System.Drawing.Size(741, 506)
        Me.pnlConfig.TabIndex = 0
        Me.pnlConfig.Visible = False
        '
        'btnTestXML
        '
        Me.btnTestXML.Location = New System.Drawing.Point(376, 471)
        Me.btnTestXML.Name = "btnTestXML"
        Me.btnTestXML.Size = New System.Drawing.Size(79, 25)
        Me.btnTestXML.TabIndex = 77
        Me.btnTestXML.Text = "Test XML"
        Me.btnTestXML.UseVisualStyleBackColor = True
        '
        'btnTestjSon
        '
        Me.btnTestjSon.Location = New System.Drawing.Point(275, 471)
        Me.btnTestjSon.Name = "btnTestjSon"
        Me.btnTestjSon.Size = New System.Drawing.Size(86, 25)
        Me.btnTestjSon.TabIndex = 76
        Me.btnTestjSon.Text = "Test jSon"
        Me.btnTestjSon.UseVisualStyleBackColor = True
        '
        'btnGetKeyInfo
        '
        Me.btnGetKeyInfo.Location = New System.Drawing.Point(523, 404)
        Me.btnGetKeyInfo.Name = "btnGetKeyInfo"
        Me.btnGetKeyInfo.Size = New System.Drawing.Size(190, 40)
        Me.btnGetKeyInfo.TabIndex = 75
        Me.btnGetKeyInfo.Text = "Get Key Info"
        Me.btnGetKeyInfo.UseVisualStyleBackColor = True
        '
        'cmbKeyMode
        '
        Me.cmbKeyMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbKeyMode.FormattingEnabled = True
        Me.cmbKeyMode.Items.AddRange(New Object() {"Thumpprint", "Serial No", "Issuer"})
        Me.cmbKeyMode.Location = New System.Drawing.Point(192, 91)
        Me.cmbKeyMode.Name = "cmbKeyMode"
        Me.cmbKeyMode.Size = New System.Drawing.Size(169, 24)
        Me.cmbKeyMode.TabIndex = 3
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtFolder)
        Me.GroupBox3.Controls.Add(Me.Label31)
        Me.GroupBox3.Location = New System.Drawing.Point(367, 304)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(346, 78)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Folder Details"
        '
        'txtFolder
        '
        Me.txtFolder.Location = New System.Drawing.Point(112, 33)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(228, 22)
        Me.txtFolder.TabIndex = 0
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(49, 36)
        Me.Label31.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(56, 17)
        Me.Label31.TabIndex = 65
        Me.Label31.Text = "Folder :"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtFtpUserID)
        Me.GroupBox2.Controls.Add(Me.Label28)
        Me.GroupBox2.Controls.Add(Me.Label29)
        Me.GroupBox2.Controls.Add(Me.txtFTPPort)
        Me.GroupBox2.Controls.Add(Me.Label30)
        Me.GroupBox2.Controls.Add(Me.txtFTPHost)
        Me.GroupBox2.Controls.Add(Me.txtFTPPassword)
        Me.GroupBox2.Controls.Add(Me.Label33)
        Me.GroupBox2.Location = New System.Drawing.Point(367, 160)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(346, 136)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "FTP Details"
        '
        'txtFtpUserID
        '
        Me.txtFtpUserID.Location = New System.Drawing.Point(114, 46)
        Me.txtFtpUserID.Name = "txtFtpUserID"
        Me.txtFtpUserID.Size = New System.Drawing.Size(156, 22)
        Me.txtFtpUserID.TabIndex = 1
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(35, 112)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(72, 17)
        Me.Label28.TabIndex = 64
        Me.Label28.Text = "FTP Port :"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(45, 50)
        Me.Label29.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(63, 17)
        Me.Label29.TabIndex = 59
        Me.Label29.Text = "User ID :"
        '
        'txtFTPPort
        '
        Me.txtFTPPort.Location = New System.Drawing.Point(114, 109)
        Me.txtFTPPort.Name = "txtFTPPort"
        Me.txtFTPPort.Size = New System.Drawing.Size(68, 22)
        Me.txtFTPPort.TabIndex = 3
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(63, 20)
        Me.Label30.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(45, 17)
        Me.Label30.TabIndex = 57
        Me.Label30.Text = "Host :"
        '
        'txtFTPHost
        '
        Me.txtFTPHost.Location = New System.Drawing.Point(114, 19)
        Me.txtFTPHost.Name = "txtFTPHost"
        Me.txtFTPHost.Size = New System.Drawing.Size(156, 22)
        Me.txtFTPHost.TabIndex = 0
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.txtFTPPassword.Location = New System.Drawing.Point(114, 77)
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(108)
        Me.txtFTPPassword.Size = New System.Drawing.Size(111, 22)
        Me.txtFTPPassword.TabIndex = 2
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(31, 81)
        Me.Label33.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(77, 17)
        Me.Label33.TabIndex = 44
        Me.Label33.Text = "Password :"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtPOPServer)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.txtSendingPort)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtSMTPServer)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtPassword)
        Me.GroupBox1.Controls.Add(Me.txtEmailID)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txtReceivingPort)
        Me.GroupBox1.Controls.Add(Me.isSMTPSSL)
        Me.GroupBox1.Controls.Add(Me.isAuthentication)
        Me.GroupBox1.Controls.Add(Me.isPopSSL)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 157)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(346, 228)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Email Details"
        '
        'txtPOPServer
        '
        Me.txtPOPServer.Location = New System.Drawing.Point(128, 46)
        Me.txtPOPServer.Name = "txtPOPServer"
        Me.txtPOPServer.Size = New System.Drawing.Size(156, 22)
        Me.txtPOPServer.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 133)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(98, 17)
        Me.Label7.TabIndex = 64
        Me.Label7.Text = "Sending Port :"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(23, 49)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(91, 17)
        Me.Label16.TabIndex = 59
        Me.Label16.Text = "POP Server :"
        '
        'txtSendingPort
        '
        Me.txtSendingPort.Location = New System.Drawing.Point(128, 131)
        Me.txtSendingPort.Name = "txtSendingPort"
        Me.txtSendingPort.Size = New System.Drawing.Size(68, 22)
        Me.txtSendingPort.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 21)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 17)
        Me.Label8.TabIndex = 57
        Me.Label8.Text = "SMTP Server :"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.Location = New System.Drawing.Point(128, 19)
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.Size = New System.Drawing.Size(156, 22)
        Me.txtSMTPServer.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 163)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(108, 17)
        Me.Label9.TabIndex = 66
        Me.Label9.Text = "Receiving Port :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(48, 76)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 17)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "eMail ID :"
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.txtPassword.Location = New System.Drawing.Point(128, 101)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(108)
        Me.txtPassword.Size = New System.Drawing.Size(111, 22)
        Me.txtPassword.TabIndex = 3
        '
        'txtEmailID
        '
        Me.txtEmailID.Location = New System.Drawing.Point(128, 73)
        Me.txtEmailID.Name = "txtEmailID"
        Me.txtEmailID.Size = New System.Drawing.Size(177, 22)
        Me.txtEmailID.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(37, 104)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 17)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = "Password :"
        '
        'txtReceivingPort
        '
        Me.txtReceivingPort.Location = New System.Drawing.Point(128, 161)
        Me.txtReceivingPort.Name = "txtReceivingPort"
        Me.txtReceivingPort.Size = New System.Drawing.Size(68, 22)
        Me.txtReceivingPort.TabIndex = 5
        '
        'isSMTPSSL
        '
        Me.isSMTPSSL.AutoSize = True
        Me.isSMTPSSL.Location = New System.Drawing.Point(230, 197)
        Me.isSMTPSSL.Name = "isSMTPSSL"
        Me.isSMTPSSL.Size = New System.Drawing.Size(98, 21)
        Me.isSMTPSSL.TabIndex = 8
        Me.isSMTPSSL.Text = "SMTP SSL"
        Me.isSMTPSSL.UseVisualStyleBackColor = True
        '
        'isAuthentication
        '
        Me.isAuthentication.AutoSize = True
        Me.isAuthentication.Location = New System.Drawing.Point(9, 195)
        Me.isAuthentication.Name = "isAuthentication"
        Me.isAuthentication.Size = New System.Drawing.Size(120, 21)
        Me.isAuthentication.TabIndex = 6
        Me.isAuthentication.Text = "Authentication"
        Me.isAuthentication.UseVisualStyleBackColor = True
        '
        'isPopSSL
        '
        Me.isPopSSL.AutoSize = True
        Me.isPopSSL.Location = New System.Drawing.Point(135, 197)
        Me.isPopSSL.Name = "isPopSSL"
        Me.isPopSSL.Size = New System.Drawing.Size(89, 21)
        Me.isPopSSL.TabIndex = 7
        Me.isPopSSL.Text = "POP SSL"
        Me.isPopSSL.UseVisualStyleBackColor = True
        '
        'lblUpdate
        '
        Me.lblUpdate.AutoSize = True
        Me.lblUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdate.Location = New System.Drawing.Point(252, 430)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(49, 13)
        Me.lblUpdate.TabIndex = 74
        Me.lblUpdate.Text = "Updating"
        Me.lblUpdate.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(252, 450)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(263, 10)
        Me.ProgressBar1.TabIndex = 73
        Me.ProgressBar1.Visible = False
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(182, 471)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(75, 25)
        Me.btnTest.TabIndex = 10
        Me.btnTest.Text = "Test PDF"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.OrangeRed
        Me.Label11.Location = New System.Drawing.Point(13, 439)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(185, 17)
        Me.Label11.TabIndex = 71
        Me.Label11.Text = "All the fiends are mandatory"
        '
        'txtContainerName
        '
        Me.txtContainerName.Location = New System.Drawing.Point(192, 64)
        Me.txtContainerName.Name = "txtContainerName"
        Me.txtContainerName.Size = New System.Drawing.Size(348, 22)
        Me.txtContainerName.TabIndex = 2
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(60, 67)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(118, 17)
        Me.Label12.TabIndex = 70
        Me.Label12.Text = "Container Name :"
        '
        'txtMonitorEmail
        '
        Me.txtMonitorEmail.Location = New System.Drawing.Point(192, 405)
        Me.txtMonitorEmail.Name = "txtMonitorEmail"
        Me.txtMonitorEmail.Size = New System.Drawing.Size(296, 22)
        Me.txtMonitorEmail.TabIndex = 9
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(51, 408)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(127, 17)
        Me.Label10.TabIndex = 68
        Me.Label10.Text = "Monitor's eMail ID :"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(469, 471)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 24)
        Me.btnSave.TabIndex = 11
        Me.btnSave.Text = "&Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'txtKeyPin
        '
        Me.txtKeyPin.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.txtKeyPin.Location = New System.Drawing.Point(192, 122)
        Me.txtKeyPin.Name = "txtKeyPin"
        Me.txtKeyPin.PasswordChar = Global.Microsoft.VisualBasic.ChrW(108)
        Me.txtKeyPin.Size = New System.Drawing.Size(169, 22)
        Me.txtKeyPin.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(140, 122)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 17)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "PIN :"
        '
        'txtKeyHash
        '
        Me.txtKeyHash.Location = New System.Drawing.Point(367, 92)
        Me.txtKeyHash.Name = "txtKeyHash"
        Me.txtKeyHash.Size = New System.Drawing.Size(346, 22)
        Me.txtKeyHash.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(101, 97)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 17)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "Key Hash :"
        '
        'txtProviderName
        '
        Me.txtProviderName.Location = New System.Drawing.Point(192, 36)
        Me.txtProviderName.Name = "txtProviderName"
        Me.txtProviderName.Size = New System.Drawing.Size(348, 22)
        Me.txtProviderName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(68, 39)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 17)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Provider Name :"
        '
        'cmbSecName
        '
        Me.cmbSecName.FormattingEnabled = True
        Me.cmbSecName.Location = New System.Drawing.Point(192, 6)
        Me.cmbSecName.Name = "cmbSecName"
        Me.cmbSecName.Size = New System.Drawing.Size(287, 24)
        Me.cmbSecName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(78, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 17)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Section Code :"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Focus Autobot - Signer"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfigureToolStripMenuItem, Me.ShowToolStripMenuItem, Me.StartToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(144, 100)
        '
        'ConfigureToolStripMenuItem
        '
        Me.ConfigureToolStripMenuItem.Name = "ConfigureToolStripMenuItem"
        Me.ConfigureToolStripMenuItem.Size = New System.Drawing.Size(143, 24)
        Me.ConfigureToolStripMenuItem.Text = "Configure"
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(143, 24)
        Me.ShowToolStripMenuItem.Text = "Show"
        '
        'StartToolStripMenuItem
        '
        Me.StartToolStripMenuItem.Name = "StartToolStripMenuItem"
        Me.StartToolStripMenuItem.Size = New System.Drawing.Size(143, 24)
        Me.StartToolStripMenuItem.Text = "Stop"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(143, 24)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(593, 470)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 23)
        Me.btnExport.TabIndex = 4
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblKey)
        Me.Panel1.Controls.Add(Me.lblMode)
        Me.Panel1.Controls.Add(Me.Label32)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Controls.Add(Me.Label26)
        Me.Panel1.Controls.Add(Me.Label25)
        Me.Panel1.Controls.Add(Me.Label27)
        Me.Panel1.Controls.Add(Me.lblLabel)
        Me.Panel1.Controls.Add(Me.Label23)
        Me.Panel1.Controls.Add(Me.Label24)
        Me.Panel1.Controls.Add(Me.Label22)
        Me.Panel1.Controls.Add(Me.Label21)
        Me.Panel1.Controls.Add(Me.Label20)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.Label18)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.lblVersion)
        Me.Panel1.Location = New System.Drawing.Point(768, 11)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(356, 506)
        Me.Panel1.TabIndex = 5
        '
        'lblKey
        '
        Me.lblKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKey.Location = New System.Drawing.Point(8, 116)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(320, 18)
        Me.lblKey.TabIndex = 64
        Me.lblKey.Text = "..."
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblMode
        '
        Me.lblMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(8, 92)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(320, 18)
        Me.lblMode.TabIndex = 63
        Me.lblMode.Text = "Email Mode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label32
        '
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(11, 26)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(332, 32)
        Me.Label32.TabIndex = 61
        Me.Label32.Text = "ObvoRa - Signer"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(108, 471)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(208, 20)
        Me.LinkLabel1.TabIndex = 60
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "support.vendor.example/chat.html"
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(21, 472)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(82, 20)
        Me.Label26.TabIndex = 59
        Me.Label26.Text = "Support : "
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(7, 424)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(60, 20)
        Me.Label25.TabIndex = 57
        Me.Label25.Text = "Chat :"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(21, 449)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(81, 20)
        Me.Label27.TabIndex = 58
        Me.Label27.Text = "Sales    : "
        '
        'lblLabel
        '
        Me.lblLabel.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lblLabel.AutoSize = True
        Me.lblLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLabel.Location = New System.Drawing.Point(108, 452)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.Size = New System.Drawing.Size(148, 20)
        Me.lblLabel.TabIndex = 56
        Me.lblLabel.TabStop = True
        Me.lblLabel.Text = "www.vendor.example"
        Me.lblLabel.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(22, 390)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(254, 20)
        Me.Label23.TabIndex = 10
        Me.Label23.Text = "Support : support@vendor.example"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(22, 370)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(237, 20)
        Me.Label24.TabIndex = 9
        Me.Label24.Text = "Sales    : sales@vendor.example"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(7, 345)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(68, 20)
        Me.Label22.TabIndex = 8
        Me.Label22.Text = "Email :"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(22, 314)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(197, 20)
        Me.Label21.TabIndex = 7
        Me.Label21.Text = "Support : 000 - 00000001"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(22, 294)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(196, 20)
        Me.Label20.TabIndex = 6
        Me.Label20.Text = "Sales    : 000 - 00000002"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(7, 266)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(73, 20)
        Me.Label19.TabIndex = 5
        Me.Label19.Text = "Phone :"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(7, 233)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(278, 20)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Example City - 000000, India"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(7, 212)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(278, 20)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "Example Business Park, Main Road"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(7, 192)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(233, 20)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "1 Example Street, Suite 100"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(7, 168)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(336, 20)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "SyteRio Technologies Private Limited"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(7, 138)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(67, 20)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Contact"
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(8, 64)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(320, 18)
        Me.lblVersion.TabIndex = 62
        Me.lblVersion.Text = "Version 1.0.0.0"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerSupportsCancellation = True
        '
        'DGResult
        '
        Me.DGResult.AllowUserToAddRows = False
        Me.DGResult.AllowUserToDeleteRows = False
        Me.DGResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGResult.Location = New System.Drawing.Point(12, 12)
        Me.DGResult.Name = "DGResult"
        Me.DGResult.RowHeadersVisible = False
        Me.DGResult.RowTemplate.Height = 24
        Me.DGResult.Size = New System.Drawing.Size(656, 317)
        Me.DGResult.TabIndex = 75
        Me.DGResult.Visible = False
        '
        'PanelReadEmails
        '
        Me.PanelReadEmails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelReadEmails.Controls.Add(Me.lblProcess)
        Me.PanelReadEmails.Controls.Add(Me.btnExport)
        Me.PanelReadEmails.Location = New System.Drawing.Point(17, 10)
        Me.PanelReadEmails.Name = "PanelReadEmails"
        Me.PanelReadEmails.Size = New System.Drawing.Size(741, 506)
        Me.PanelReadEmails.TabIndex = 76
        Me.PanelReadEmails.Visible = False
        '
        'lblProcess
        '
        Me.lblProcess.Location = New System.Drawing.Point(3, 234)
        Me.lblProcess.Name = "lblProcess"
        Me.lblProcess.Size = New System.Drawing.Size(671, 23)
        Me.lblProcess.TabIndex = 0
        Me.lblProcess.Text = "..."
        Me.lblProcess.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1152, 567)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlConfig)
        Me.Controls.Add(Me.DGResult)
        Me.Controls.Add(Me.PanelReadEmails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SyteRio Autobot - Signer"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.pnlConfig.ResumeLayout(False)
        Me.pnlConfig.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DGResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelReadEmails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlConfig As System.Windows.Forms.Panel
    Friend WithEvents txtMonitorEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtReceivingPort As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtSendingPort As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents isSMTPSSL As System.Windows.Forms.CheckBox
    Friend WithEvents isPopSSL As System.Windows.Forms.CheckBox
    Friend WithEvents isAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents txtPOPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtSMTPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtEmailID As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtKeyPin As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtKeyHash As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtProviderName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbSecName As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtContainerName As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConfigureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents lblLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblUpdate As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents DGResult As System.Windows.Forms.DataGridView
    Friend WithEvents PanelReadEmails As System.Windows.Forms.Panel
    Friend WithEvents lblProcess As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtFtpUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtFTPPort As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtFTPHost As System.Windows.Forms.TextBox
    Friend WithEvents txtFTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cmbKeyMode As System.Windows.Forms.ComboBox
    Friend WithEvents btnGetKeyInfo As System.Windows.Forms.Button
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents btnTestXML As System.Windows.Forms.Button
    Friend WithEvents btnTestjSon As System.Windows.Forms.Button

End Class
