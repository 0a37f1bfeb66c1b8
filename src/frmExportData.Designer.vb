Partial Class frmExportData
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExportData))
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnMinimize = New System.Windows.Forms.Button()
        Me.NotifyIconAPI = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TimerAPI = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.lblGreen = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblRed = New System.Windows.Forms.Label()
        Me.lblUploadText = New System.Windows.Forms.Label()
        Me.Gb_AIOCD = New System.Windows.Forms.GroupBox()
        Me.txt_PassAI = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txt_UserIdAI = New System.Windows.Forms.TextBox()
        Me.lblUserId = New System.Windows.Forms.Label()
        Me.txt_devIDAI = New System.Windows.Forms.TextBox()
        Me.lblDevId = New System.Windows.Forms.Label()
        Me.txt_vendorId = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Gb_SettingCtrl = New System.Windows.Forms.GroupBox()
        Me.btn_exitSettings = New System.Windows.Forms.Button()
        Me.btn_SaveSettings = New System.Windows.Forms.Button()
        Me.Gb_Retailio = New System.Windows.Forms.GroupBox()
        Me.LessPerPanel_Retailio = New System.Windows.Forms.Panel()
        Me.txtLessPer_Retailio = New System.Windows.Forms.NumericUpDown()
        Me.txtDBname_Retailio = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txt_BaseUrlRetailio = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txt_TokenRetailio = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txt_VenRetailio = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Gb_ZOMEDS = New System.Windows.Forms.GroupBox()
        Me.txt_DueTokenZO = New System.Windows.Forms.TextBox()
        Me.txt_CustTokenZO = New System.Windows.Forms.TextBox()
        Me.txt_ItemTokenZO = New System.Windows.Forms.TextBox()
        Me.txt_DueUrlZO = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txt_CustUrlZO = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_ItemUrlZO = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txt_DistIDZO = New System.Windows.Forms.TextBox()
        Me.txt_VenZO = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btn_Settings = New System.Windows.Forms.Button()
        Me.Gb_OG = New System.Windows.Forms.GroupBox()
        Me.txtOGPass = New System.Windows.Forms.TextBox()
        Me.lblOGPass = New System.Windows.Forms.Label()
        Me.txtOGUserId = New System.Windows.Forms.TextBox()
        Me.lblogID = New System.Windows.Forms.Label()
        Me.txt_OgURL = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.btnUploadAll = New System.Windows.Forms.Button()
        Me.Gb_PHR = New System.Windows.Forms.GroupBox()
        Me.txtPHRAPiKey = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPHRToken = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txt_PHRURL = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Gb_MEDIB = New System.Windows.Forms.GroupBox()
        Me.txtMEDIBAuthToken = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtMEDIBToken = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txt_MEDIBURL = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Gb_WantedNote = New System.Windows.Forms.GroupBox()
        Me.lessPerPanel_WN = New System.Windows.Forms.Panel()
        Me.txtLessPer_Wn = New System.Windows.Forms.NumericUpDown()
        Me.txtDBName_Wn = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txt_WanNotePassword = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txt_WanNoteUsername = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txt_WanNoteSecret = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txt_WanNoteId = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Gb_MedsMart = New System.Windows.Forms.GroupBox()
        Me.txtTradeRate_MedsMart = New System.Windows.Forms.NumericUpDown()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtDistRate_Medsmart = New System.Windows.Forms.NumericUpDown()
        Me.txtInstitutionalRate_Medsmart = New System.Windows.Forms.NumericUpDown()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtUName_MedSmart = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtStoreId_MedsMart = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtPass_MedsMart = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtUrl_MedsMart = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtVendor_Medsmart = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.lblDistributorRate_MedsMart = New System.Windows.Forms.Label()
        Me.Gb_PROMPT = New System.Windows.Forms.GroupBox()
        Me.Txt_DeveloperKey = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Txt_DeveloperID = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Txt_Prompt_UserKey = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Txt_Prompt_Username = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Txt_PromptUrl = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.GB_Keimed = New System.Windows.Forms.GroupBox()
        Me.txtURL_KEI = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtTokenID_KEI = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtVendor_KEI = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Gb_Medley = New System.Windows.Forms.GroupBox()
        Me.txt_MedleyId = New System.Windows.Forms.TextBox()
        Me.lblMedleyId = New System.Windows.Forms.Label()
        Me.txt_MedleyUrl = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Gb_AIOCD.SuspendLayout
        Me.Gb_SettingCtrl.SuspendLayout
        Me.Gb_Retailio.SuspendLayout
        Me.LessPerPanel_Retailio.SuspendLayout
        CType(Me.txtLessPer_Retailio,System.ComponentModel.ISupportInitialize).BeginInit
        Me.Gb_ZOMEDS.SuspendLayout
        Me.Gb_OG.SuspendLayout
        Me.Gb_PHR.SuspendLayout
        Me.Gb_MEDIB.SuspendLayout
        Me.Gb_WantedNote.SuspendLayout
        Me.lessPerPanel_WN.SuspendLayout
        CType(Me.txtLessPer_Wn,System.ComponentModel.ISupportInitialize).BeginInit
        Me.Gb_MedsMart.SuspendLayout
        CType(Me.txtTradeRate_MedsMart,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtDistRate_Medsmart,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtInstitutionalRate_Medsmart,System.ComponentModel.ISupportInitialize).BeginInit
        Me.Gb_PROMPT.SuspendLayout
        Me.GB_Keimed.SuspendLayout
        Me.Gb_Medley.SuspendLayout
        Me.SuspendLayout
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.Color.Snow
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Teal
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 193)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(630, 15)
        Me.ProgressBar1.Step = 15
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 34
        Me.ProgressBar1.Visible = false
        '
        'btnSync
        '
        Me.btnSync.BackColor = System.Drawing.Color.FromArgb(CType(CType(128,Integer),Byte), CType(CType(64,Integer),Byte), CType(CType(64,Integer),Byte))
        Me.btnSync.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSync.Enabled = false
        Me.btnSync.Font = New System.Drawing.Font("Segoe Print", 18!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnSync.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnSync.Location = New System.Drawing.Point(319, 24)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(264, 52)
        Me.btnSync.TabIndex = 33
        Me.btnSync.Text = "Upload"
        Me.btnSync.UseVisualStyleBackColor = false
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(128,Integer),Byte), CType(CType(64,Integer),Byte), CType(CType(64,Integer),Byte))
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Segoe Print", 18!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnClose.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnClose.Location = New System.Drawing.Point(220, 81)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(181, 52)
        Me.btnClose.TabIndex = 31
        Me.btnClose.Text = "Exit"
        Me.btnClose.UseVisualStyleBackColor = false
        '
        'btnMinimize
        '
        Me.btnMinimize.BackColor = System.Drawing.Color.FromArgb(CType(CType(128,Integer),Byte), CType(CType(64,Integer),Byte), CType(CType(64,Integer),Byte))
        Me.btnMinimize.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnMinimize.Enabled = false
        Me.btnMinimize.Font = New System.Drawing.Font("Segoe Print", 18!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnMinimize.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnMinimize.Location = New System.Drawing.Point(44, 24)
        Me.btnMinimize.Name = "btnMinimize"
        Me.btnMinimize.Size = New System.Drawing.Size(266, 52)
        Me.btnMinimize.TabIndex = 32
        Me.btnMinimize.Text = "Click To Minimize"
        Me.btnMinimize.UseVisualStyleBackColor = false
        '
        'NotifyIconAPI
        '
        Me.NotifyIconAPI.Icon = CType(resources.GetObject("NotifyIconAPI.Icon"),System.Drawing.Icon)
        Me.NotifyIconAPI.Text = "MiriVik"
        Me.NotifyIconAPI.Visible = true
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = true
        Me.BackgroundWorker1.WorkerSupportsCancellation = true
        '
        'lblGreen
        '
        Me.lblGreen.BackColor = System.Drawing.Color.FromArgb(CType(CType(0,Integer),Byte), CType(CType(192,Integer),Byte), CType(CType(0,Integer),Byte))
        Me.lblGreen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Integer),Byte), CType(CType(192,Integer),Byte), CType(CType(0,Integer),Byte))
        Me.lblGreen.Location = New System.Drawing.Point(20, 168)
        Me.lblGreen.Name = "lblGreen"
        Me.lblGreen.Size = New System.Drawing.Size(24, 13)
        Me.lblGreen.TabIndex = 37
        Me.lblGreen.Text = "Label3"
        Me.lblGreen.Visible = false
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label2.Location = New System.Drawing.Point(46, 167)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 15)
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Label2"
        '
        'lblRed
        '
        Me.lblRed.BackColor = System.Drawing.Color.Red
        Me.lblRed.ForeColor = System.Drawing.Color.Red
        Me.lblRed.Location = New System.Drawing.Point(20, 168)
        Me.lblRed.Name = "lblRed"
        Me.lblRed.Size = New System.Drawing.Size(24, 13)
        Me.lblRed.TabIndex = 35
        Me.lblRed.Text = "Label1"
        Me.lblRed.Visible = false
        '
        'lblUploadText
        '
        Me.lblUploadText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblUploadText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblUploadText.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblUploadText.Location = New System.Drawing.Point(205, 167)
        Me.lblUploadText.Name = "lblUploadText"
        Me.lblUploadText.Size = New System.Drawing.Size(413, 16)
        Me.lblUploadText.TabIndex = 46
        Me.lblUploadText.Text = "Label1"
        Me.lblUploadText.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Gb_AIOCD
        '
        Me.Gb_AIOCD.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_AIOCD.Controls.Add(Me.txt_PassAI)
        Me.Gb_AIOCD.Controls.Add(Me.lblPassword)
        Me.Gb_AIOCD.Controls.Add(Me.txt_UserIdAI)
        Me.Gb_AIOCD.Controls.Add(Me.lblUserId)
        Me.Gb_AIOCD.Controls.Add(Me.txt_devIDAI)
        Me.Gb_AIOCD.Controls.Add(Me.lblDevId)
        Me.Gb_AIOCD.Controls.Add(Me.txt_vendorId)
        Me.Gb_AIOCD.Controls.Add(Me.Label1)
        Me.Gb_AIOCD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_AIOCD.Location = New System.Drawing.Point(3, 1)
        Me.Gb_AIOCD.Name = "Gb_AIOCD"
        Me.Gb_AIOCD.Size = New System.Drawing.Size(58, 17)
        Me.Gb_AIOCD.TabIndex = 47
        Me.Gb_AIOCD.TabStop = false
        Me.Gb_AIOCD.Text = "AIOCD Settings"
        Me.Gb_AIOCD.Visible = false
        '
        'txt_PassAI
        '
        Me.txt_PassAI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_PassAI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_PassAI.Location = New System.Drawing.Point(186, 115)
        Me.txt_PassAI.MaxLength = 20
        Me.txt_PassAI.Name = "txt_PassAI"
        Me.txt_PassAI.Size = New System.Drawing.Size(187, 26)
        Me.txt_PassAI.TabIndex = 4
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = true
        Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblPassword.Location = New System.Drawing.Point(83, 118)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(96, 20)
        Me.lblPassword.TabIndex = 0
        Me.lblPassword.Text = "Password :"
        '
        'txt_UserIdAI
        '
        Me.txt_UserIdAI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_UserIdAI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_UserIdAI.Location = New System.Drawing.Point(186, 84)
        Me.txt_UserIdAI.MaxLength = 20
        Me.txt_UserIdAI.Name = "txt_UserIdAI"
        Me.txt_UserIdAI.Size = New System.Drawing.Size(187, 26)
        Me.txt_UserIdAI.TabIndex = 3
        '
        'lblUserId
        '
        Me.lblUserId.AutoSize = true
        Me.lblUserId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblUserId.Location = New System.Drawing.Point(101, 87)
        Me.lblUserId.Name = "lblUserId"
        Me.lblUserId.Size = New System.Drawing.Size(78, 20)
        Me.lblUserId.TabIndex = 0
        Me.lblUserId.Text = "User Id :"
        '
        'txt_devIDAI
        '
        Me.txt_devIDAI.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_devIDAI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_devIDAI.Location = New System.Drawing.Point(186, 54)
        Me.txt_devIDAI.MaxLength = 20
        Me.txt_devIDAI.Name = "txt_devIDAI"
        Me.txt_devIDAI.Size = New System.Drawing.Size(187, 26)
        Me.txt_devIDAI.TabIndex = 2
        Me.txt_devIDAI.Text = "YOUR_DEVELOPER_ID"
        '
        'lblDevId
        '
        Me.lblDevId.AutoSize = true
        Me.lblDevId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblDevId.Location = New System.Drawing.Point(58, 57)
        Me.lblDevId.Name = "lblDevId"
        Me.lblDevId.Size = New System.Drawing.Size(121, 20)
        Me.lblDevId.TabIndex = 0
        Me.lblDevId.Text = "Developer Id :"
        '
        'txt_vendorId
        '
        Me.txt_vendorId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_vendorId.Location = New System.Drawing.Point(186, 24)
        Me.txt_vendorId.Name = "txt_vendorId"
        Me.txt_vendorId.ReadOnly = true
        Me.txt_vendorId.Size = New System.Drawing.Size(187, 26)
        Me.txt_vendorId.TabIndex = 1
        Me.txt_vendorId.Text = "AIOCD"
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(51, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Vendor Name :"
        '
        'Gb_SettingCtrl
        '
        Me.Gb_SettingCtrl.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_SettingCtrl.Controls.Add(Me.btn_exitSettings)
        Me.Gb_SettingCtrl.Controls.Add(Me.btn_SaveSettings)
        Me.Gb_SettingCtrl.Location = New System.Drawing.Point(12, 101)
        Me.Gb_SettingCtrl.Name = "Gb_SettingCtrl"
        Me.Gb_SettingCtrl.Size = New System.Drawing.Size(278, 70)
        Me.Gb_SettingCtrl.TabIndex = 48
        Me.Gb_SettingCtrl.TabStop = false
        Me.Gb_SettingCtrl.Visible = false
        '
        'btn_exitSettings
        '
        Me.btn_exitSettings.BackColor = System.Drawing.Color.SaddleBrown
        Me.btn_exitSettings.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_exitSettings.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btn_exitSettings.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btn_exitSettings.Location = New System.Drawing.Point(226, 11)
        Me.btn_exitSettings.Name = "btn_exitSettings"
        Me.btn_exitSettings.Size = New System.Drawing.Size(52, 32)
        Me.btn_exitSettings.TabIndex = 5
        Me.btn_exitSettings.Text = "Exit"
        Me.btn_exitSettings.UseVisualStyleBackColor = false
        '
        'btn_SaveSettings
        '
        Me.btn_SaveSettings.BackColor = System.Drawing.Color.SaddleBrown
        Me.btn_SaveSettings.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_SaveSettings.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btn_SaveSettings.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btn_SaveSettings.Location = New System.Drawing.Point(169, 11)
        Me.btn_SaveSettings.Name = "btn_SaveSettings"
        Me.btn_SaveSettings.Size = New System.Drawing.Size(52, 32)
        Me.btn_SaveSettings.TabIndex = 4
        Me.btn_SaveSettings.Text = "Save"
        Me.btn_SaveSettings.UseVisualStyleBackColor = false
        '
        'Gb_Retailio
        '
        Me.Gb_Retailio.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_Retailio.Controls.Add(Me.LessPerPanel_Retailio)
        Me.Gb_Retailio.Controls.Add(Me.txt_BaseUrlRetailio)
        Me.Gb_Retailio.Controls.Add(Me.Label4)
        Me.Gb_Retailio.Controls.Add(Me.txt_TokenRetailio)
        Me.Gb_Retailio.Controls.Add(Me.Label5)
        Me.Gb_Retailio.Controls.Add(Me.txt_VenRetailio)
        Me.Gb_Retailio.Controls.Add(Me.Label6)
        Me.Gb_Retailio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_Retailio.Location = New System.Drawing.Point(70, 0)
        Me.Gb_Retailio.Name = "Gb_Retailio"
        Me.Gb_Retailio.Size = New System.Drawing.Size(100, 15)
        Me.Gb_Retailio.TabIndex = 49
        Me.Gb_Retailio.TabStop = false
        Me.Gb_Retailio.Text = "RETAILIO Settings"
        Me.Gb_Retailio.Visible = false
        '
        'LessPerPanel_Retailio
        '
        Me.LessPerPanel_Retailio.Controls.Add(Me.txtLessPer_Retailio)
        Me.LessPerPanel_Retailio.Controls.Add(Me.txtDBname_Retailio)
        Me.LessPerPanel_Retailio.Controls.Add(Me.Label24)
        Me.LessPerPanel_Retailio.Controls.Add(Me.Label25)
        Me.LessPerPanel_Retailio.Location = New System.Drawing.Point(5, 107)
        Me.LessPerPanel_Retailio.Name = "LessPerPanel_Retailio"
        Me.LessPerPanel_Retailio.Size = New System.Drawing.Size(415, 40)
        Me.LessPerPanel_Retailio.TabIndex = 11
        Me.LessPerPanel_Retailio.Visible = false
        '
        'txtLessPer_Retailio
        '
        Me.txtLessPer_Retailio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtLessPer_Retailio.Location = New System.Drawing.Point(136, 6)
        Me.txtLessPer_Retailio.Name = "txtLessPer_Retailio"
        Me.txtLessPer_Retailio.Size = New System.Drawing.Size(52, 26)
        Me.txtLessPer_Retailio.TabIndex = 8
        Me.txtLessPer_Retailio.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'txtDBname_Retailio
        '
        Me.txtDBname_Retailio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtDBname_Retailio.Location = New System.Drawing.Point(276, 6)
        Me.txtDBname_Retailio.MaxLength = 50
        Me.txtDBname_Retailio.Name = "txtDBname_Retailio"
        Me.txtDBname_Retailio.Size = New System.Drawing.Size(129, 26)
        Me.txtDBname_Retailio.TabIndex = 7
        '
        'Label24
        '
        Me.Label24.AutoSize = true
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label24.Location = New System.Drawing.Point(39, 9)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(89, 20)
        Me.Label24.TabIndex = 6
        Me.Label24.Text = "Less Per :"
        '
        'Label25
        '
        Me.Label25.AutoSize = true
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label25.Location = New System.Drawing.Point(186, 9)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(93, 20)
        Me.Label25.TabIndex = 9
        Me.Label25.Text = "Db Name :"
        '
        'txt_BaseUrlRetailio
        '
        Me.txt_BaseUrlRetailio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_BaseUrlRetailio.Location = New System.Drawing.Point(140, 75)
        Me.txt_BaseUrlRetailio.MaxLength = 200
        Me.txt_BaseUrlRetailio.Name = "txt_BaseUrlRetailio"
        Me.txt_BaseUrlRetailio.Size = New System.Drawing.Size(270, 26)
        Me.txt_BaseUrlRetailio.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label4.Location = New System.Drawing.Point(32, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(101, 20)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Base URL :"
        '
        'txt_TokenRetailio
        '
        Me.txt_TokenRetailio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_TokenRetailio.Location = New System.Drawing.Point(140, 45)
        Me.txt_TokenRetailio.MaxLength = 200
        Me.txt_TokenRetailio.Name = "txt_TokenRetailio"
        Me.txt_TokenRetailio.Size = New System.Drawing.Size(270, 26)
        Me.txt_TokenRetailio.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label5.Location = New System.Drawing.Point(44, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 20)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Token Id :"
        '
        'txt_VenRetailio
        '
        Me.txt_VenRetailio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_VenRetailio.Location = New System.Drawing.Point(140, 15)
        Me.txt_VenRetailio.Name = "txt_VenRetailio"
        Me.txt_VenRetailio.ReadOnly = true
        Me.txt_VenRetailio.Size = New System.Drawing.Size(187, 26)
        Me.txt_VenRetailio.TabIndex = 1
        Me.txt_VenRetailio.Text = "RETAILIO"
        '
        'Label6
        '
        Me.Label6.AutoSize = true
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label6.Location = New System.Drawing.Point(5, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(128, 20)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Vendor Name :"
        '
        'Gb_ZOMEDS
        '
        Me.Gb_ZOMEDS.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_DueTokenZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_CustTokenZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_ItemTokenZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_DueUrlZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.Label10)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_CustUrlZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.Label3)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_ItemUrlZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.Label7)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_DistIDZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.txt_VenZO)
        Me.Gb_ZOMEDS.Controls.Add(Me.Label9)
        Me.Gb_ZOMEDS.Controls.Add(Me.Label8)
        Me.Gb_ZOMEDS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_ZOMEDS.Location = New System.Drawing.Point(151, 3)
        Me.Gb_ZOMEDS.Name = "Gb_ZOMEDS"
        Me.Gb_ZOMEDS.Size = New System.Drawing.Size(75, 12)
        Me.Gb_ZOMEDS.TabIndex = 50
        Me.Gb_ZOMEDS.TabStop = false
        Me.Gb_ZOMEDS.Text = "ZOMEDS Settings"
        Me.Gb_ZOMEDS.Visible = false
        '
        'txt_DueTokenZO
        '
        Me.txt_DueTokenZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_DueTokenZO.Location = New System.Drawing.Point(351, 113)
        Me.txt_DueTokenZO.MaxLength = 200
        Me.txt_DueTokenZO.Name = "txt_DueTokenZO"
        Me.txt_DueTokenZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_DueTokenZO.TabIndex = 7
        '
        'txt_CustTokenZO
        '
        Me.txt_CustTokenZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_CustTokenZO.Location = New System.Drawing.Point(351, 81)
        Me.txt_CustTokenZO.MaxLength = 200
        Me.txt_CustTokenZO.Name = "txt_CustTokenZO"
        Me.txt_CustTokenZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_CustTokenZO.TabIndex = 5
        '
        'txt_ItemTokenZO
        '
        Me.txt_ItemTokenZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_ItemTokenZO.Location = New System.Drawing.Point(351, 49)
        Me.txt_ItemTokenZO.MaxLength = 200
        Me.txt_ItemTokenZO.Name = "txt_ItemTokenZO"
        Me.txt_ItemTokenZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_ItemTokenZO.TabIndex = 3
        '
        'txt_DueUrlZO
        '
        Me.txt_DueUrlZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_DueUrlZO.Location = New System.Drawing.Point(128, 113)
        Me.txt_DueUrlZO.MaxLength = 200
        Me.txt_DueUrlZO.Name = "txt_DueUrlZO"
        Me.txt_DueUrlZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_DueUrlZO.TabIndex = 6
        '
        'Label10
        '
        Me.Label10.AutoSize = true
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 116)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(124, 15)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Due URL / Token :"
        '
        'txt_CustUrlZO
        '
        Me.txt_CustUrlZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_CustUrlZO.Location = New System.Drawing.Point(128, 81)
        Me.txt_CustUrlZO.MaxLength = 200
        Me.txt_CustUrlZO.Name = "txt_CustUrlZO"
        Me.txt_CustUrlZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_CustUrlZO.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(126, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Cust URL / Token :"
        '
        'txt_ItemUrlZO
        '
        Me.txt_ItemUrlZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_ItemUrlZO.Location = New System.Drawing.Point(128, 49)
        Me.txt_ItemUrlZO.MaxLength = 200
        Me.txt_ItemUrlZO.Name = "txt_ItemUrlZO"
        Me.txt_ItemUrlZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_ItemUrlZO.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.AutoSize = true
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 52)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(126, 15)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Item URL / Token :"
        '
        'txt_DistIDZO
        '
        Me.txt_DistIDZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_DistIDZO.Location = New System.Drawing.Point(351, 17)
        Me.txt_DistIDZO.MaxLength = 30
        Me.txt_DistIDZO.Name = "txt_DistIDZO"
        Me.txt_DistIDZO.Size = New System.Drawing.Size(222, 26)
        Me.txt_DistIDZO.TabIndex = 1
        '
        'txt_VenZO
        '
        Me.txt_VenZO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_VenZO.Location = New System.Drawing.Point(128, 17)
        Me.txt_VenZO.Name = "txt_VenZO"
        Me.txt_VenZO.ReadOnly = true
        Me.txt_VenZO.Size = New System.Drawing.Size(115, 26)
        Me.txt_VenZO.TabIndex = 0
        Me.txt_VenZO.Text = "ZOMEDS"
        '
        'Label9
        '
        Me.Label9.AutoSize = true
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label9.Location = New System.Drawing.Point(248, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 15)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Distributor ID :"
        '
        'Label8
        '
        Me.Label8.AutoSize = true
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label8.Location = New System.Drawing.Point(28, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(102, 15)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Vendor Name :"
        '
        'btn_Settings
        '
        Me.btn_Settings.BackgroundImage = CType(resources.GetObject("btn_Settings.BackgroundImage"),System.Drawing.Image)
        Me.btn_Settings.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btn_Settings.Location = New System.Drawing.Point(592, 3)
        Me.btn_Settings.Name = "btn_Settings"
        Me.btn_Settings.Size = New System.Drawing.Size(35, 31)
        Me.btn_Settings.TabIndex = 51
        Me.btn_Settings.UseVisualStyleBackColor = true
        '
        'Gb_OG
        '
        Me.Gb_OG.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_OG.Controls.Add(Me.txtOGPass)
        Me.Gb_OG.Controls.Add(Me.lblOGPass)
        Me.Gb_OG.Controls.Add(Me.txtOGUserId)
        Me.Gb_OG.Controls.Add(Me.lblogID)
        Me.Gb_OG.Controls.Add(Me.txt_OgURL)
        Me.Gb_OG.Controls.Add(Me.Label13)
        Me.Gb_OG.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_OG.Location = New System.Drawing.Point(220, 2)
        Me.Gb_OG.Name = "Gb_OG"
        Me.Gb_OG.Size = New System.Drawing.Size(90, 16)
        Me.Gb_OG.TabIndex = 52
        Me.Gb_OG.TabStop = false
        Me.Gb_OG.Text = "Order Genie"
        Me.Gb_OG.Visible = false
        '
        'txtOGPass
        '
        Me.txtOGPass.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtOGPass.Location = New System.Drawing.Point(101, 102)
        Me.txtOGPass.MaxLength = 50
        Me.txtOGPass.Name = "txtOGPass"
        Me.txtOGPass.Size = New System.Drawing.Size(270, 26)
        Me.txtOGPass.TabIndex = 3
        '
        'lblOGPass
        '
        Me.lblOGPass.AutoSize = true
        Me.lblOGPass.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblOGPass.Location = New System.Drawing.Point(4, 105)
        Me.lblOGPass.Name = "lblOGPass"
        Me.lblOGPass.Size = New System.Drawing.Size(96, 20)
        Me.lblOGPass.TabIndex = 0
        Me.lblOGPass.Text = "Password :"
        '
        'txtOGUserId
        '
        Me.txtOGUserId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtOGUserId.Location = New System.Drawing.Point(101, 64)
        Me.txtOGUserId.MaxLength = 50
        Me.txtOGUserId.Name = "txtOGUserId"
        Me.txtOGUserId.Size = New System.Drawing.Size(270, 26)
        Me.txtOGUserId.TabIndex = 2
        '
        'lblogID
        '
        Me.lblogID.AutoSize = true
        Me.lblogID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblogID.Location = New System.Drawing.Point(22, 67)
        Me.lblogID.Name = "lblogID"
        Me.lblogID.Size = New System.Drawing.Size(78, 20)
        Me.lblogID.TabIndex = 0
        Me.lblogID.Text = "User Id :"
        '
        'txt_OgURL
        '
        Me.txt_OgURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_OgURL.Location = New System.Drawing.Point(101, 27)
        Me.txt_OgURL.MaxLength = 200
        Me.txt_OgURL.Name = "txt_OgURL"
        Me.txt_OgURL.Size = New System.Drawing.Size(270, 26)
        Me.txt_OgURL.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = true
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label13.Location = New System.Drawing.Point(45, 30)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(55, 20)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "URL :"
        '
        'btnUploadAll
        '
        Me.btnUploadAll.BackColor = System.Drawing.Color.Firebrick
        Me.btnUploadAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnUploadAll.Font = New System.Drawing.Font("Segoe Print", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnUploadAll.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnUploadAll.Location = New System.Drawing.Point(527, 96)
        Me.btnUploadAll.Name = "btnUploadAll"
        Me.btnUploadAll.Size = New System.Drawing.Size(99, 37)
        Me.btnUploadAll.TabIndex = 53
        Me.btnUploadAll.Text = "Upload All"
        Me.btnUploadAll.UseVisualStyleBackColor = false
        '
        'Gb_PHR
        '
        Me.Gb_PHR.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_PHR.Controls.Add(Me.txtPHRAPiKey)
        Me.Gb_PHR.Controls.Add(Me.Label11)
        Me.Gb_PHR.Controls.Add(Me.txtPHRToken)
        Me.Gb_PHR.Controls.Add(Me.Label12)
        Me.Gb_PHR.Controls.Add(Me.txt_PHRURL)
        Me.Gb_PHR.Controls.Add(Me.Label14)
        Me.Gb_PHR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_PHR.Location = New System.Drawing.Point(312, 3)
        Me.Gb_PHR.Name = "Gb_PHR"
        Me.Gb_PHR.Size = New System.Drawing.Size(55, 15)
        Me.Gb_PHR.TabIndex = 55
        Me.Gb_PHR.TabStop = false
        Me.Gb_PHR.Text = "PHR"
        Me.Gb_PHR.Visible = false
        '
        'txtPHRAPiKey
        '
        Me.txtPHRAPiKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtPHRAPiKey.Location = New System.Drawing.Point(101, 102)
        Me.txtPHRAPiKey.MaxLength = 50
        Me.txtPHRAPiKey.Name = "txtPHRAPiKey"
        Me.txtPHRAPiKey.Size = New System.Drawing.Size(270, 26)
        Me.txtPHRAPiKey.TabIndex = 3
        '
        'Label11
        '
        Me.Label11.AutoSize = true
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label11.Location = New System.Drawing.Point(17, 105)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(83, 20)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "APIKEY :"
        '
        'txtPHRToken
        '
        Me.txtPHRToken.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtPHRToken.Location = New System.Drawing.Point(101, 64)
        Me.txtPHRToken.MaxLength = 50
        Me.txtPHRToken.Name = "txtPHRToken"
        Me.txtPHRToken.Size = New System.Drawing.Size(270, 26)
        Me.txtPHRToken.TabIndex = 2
        '
        'Label12
        '
        Me.Label12.AutoSize = true
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label12.Location = New System.Drawing.Point(27, 66)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(73, 20)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Token  :"
        '
        'txt_PHRURL
        '
        Me.txt_PHRURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_PHRURL.Location = New System.Drawing.Point(101, 27)
        Me.txt_PHRURL.MaxLength = 200
        Me.txt_PHRURL.Name = "txt_PHRURL"
        Me.txt_PHRURL.Size = New System.Drawing.Size(270, 26)
        Me.txt_PHRURL.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = true
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label14.Location = New System.Drawing.Point(45, 30)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(55, 20)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "URL :"
        '
        'Gb_MEDIB
        '
        Me.Gb_MEDIB.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_MEDIB.Controls.Add(Me.txtMEDIBAuthToken)
        Me.Gb_MEDIB.Controls.Add(Me.Label15)
        Me.Gb_MEDIB.Controls.Add(Me.txtMEDIBToken)
        Me.Gb_MEDIB.Controls.Add(Me.Label16)
        Me.Gb_MEDIB.Controls.Add(Me.txt_MEDIBURL)
        Me.Gb_MEDIB.Controls.Add(Me.Label17)
        Me.Gb_MEDIB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_MEDIB.Location = New System.Drawing.Point(373, 3)
        Me.Gb_MEDIB.Name = "Gb_MEDIB"
        Me.Gb_MEDIB.Size = New System.Drawing.Size(60, 17)
        Me.Gb_MEDIB.TabIndex = 56
        Me.Gb_MEDIB.TabStop = false
        Me.Gb_MEDIB.Text = "MEDIB"
        Me.Gb_MEDIB.Visible = false
        '
        'txtMEDIBAuthToken
        '
        Me.txtMEDIBAuthToken.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtMEDIBAuthToken.Location = New System.Drawing.Point(126, 102)
        Me.txtMEDIBAuthToken.MaxLength = 500
        Me.txtMEDIBAuthToken.Name = "txtMEDIBAuthToken"
        Me.txtMEDIBAuthToken.Size = New System.Drawing.Size(267, 26)
        Me.txtMEDIBAuthToken.TabIndex = 3
        '
        'Label15
        '
        Me.Label15.AutoSize = true
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label15.Location = New System.Drawing.Point(17, 105)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(106, 20)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "AuthToken :"
        '
        'txtMEDIBToken
        '
        Me.txtMEDIBToken.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtMEDIBToken.Location = New System.Drawing.Point(124, 64)
        Me.txtMEDIBToken.MaxLength = 50
        Me.txtMEDIBToken.Name = "txtMEDIBToken"
        Me.txtMEDIBToken.Size = New System.Drawing.Size(270, 26)
        Me.txtMEDIBToken.TabIndex = 2
        '
        'Label16
        '
        Me.Label16.AutoSize = true
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label16.Location = New System.Drawing.Point(27, 66)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(73, 20)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Token  :"
        '
        'txt_MEDIBURL
        '
        Me.txt_MEDIBURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_MEDIBURL.Location = New System.Drawing.Point(124, 27)
        Me.txt_MEDIBURL.MaxLength = 200
        Me.txt_MEDIBURL.Name = "txt_MEDIBURL"
        Me.txt_MEDIBURL.Size = New System.Drawing.Size(270, 26)
        Me.txt_MEDIBURL.TabIndex = 1
        '
        'Label17
        '
        Me.Label17.AutoSize = true
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label17.Location = New System.Drawing.Point(45, 30)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(55, 20)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "URL :"
        '
        'Gb_WantedNote
        '
        Me.Gb_WantedNote.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_WantedNote.Controls.Add(Me.lessPerPanel_WN)
        Me.Gb_WantedNote.Controls.Add(Me.txt_WanNotePassword)
        Me.Gb_WantedNote.Controls.Add(Me.Label21)
        Me.Gb_WantedNote.Controls.Add(Me.txt_WanNoteUsername)
        Me.Gb_WantedNote.Controls.Add(Me.Label18)
        Me.Gb_WantedNote.Controls.Add(Me.txt_WanNoteSecret)
        Me.Gb_WantedNote.Controls.Add(Me.Label19)
        Me.Gb_WantedNote.Controls.Add(Me.txt_WanNoteId)
        Me.Gb_WantedNote.Controls.Add(Me.Label20)
        Me.Gb_WantedNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_WantedNote.Location = New System.Drawing.Point(437, 1)
        Me.Gb_WantedNote.Name = "Gb_WantedNote"
        Me.Gb_WantedNote.Size = New System.Drawing.Size(92, 15)
        Me.Gb_WantedNote.TabIndex = 58
        Me.Gb_WantedNote.TabStop = false
        Me.Gb_WantedNote.Text = "WantedNote"
        Me.Gb_WantedNote.Visible = false
        '
        'lessPerPanel_WN
        '
        Me.lessPerPanel_WN.Controls.Add(Me.txtLessPer_Wn)
        Me.lessPerPanel_WN.Controls.Add(Me.txtDBName_Wn)
        Me.lessPerPanel_WN.Controls.Add(Me.Label22)
        Me.lessPerPanel_WN.Controls.Add(Me.Label23)
        Me.lessPerPanel_WN.Location = New System.Drawing.Point(1, 138)
        Me.lessPerPanel_WN.Name = "lessPerPanel_WN"
        Me.lessPerPanel_WN.Size = New System.Drawing.Size(415, 40)
        Me.lessPerPanel_WN.TabIndex = 10
        Me.lessPerPanel_WN.Visible = false
        '
        'txtLessPer_Wn
        '
        Me.txtLessPer_Wn.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtLessPer_Wn.Location = New System.Drawing.Point(140, 6)
        Me.txtLessPer_Wn.Name = "txtLessPer_Wn"
        Me.txtLessPer_Wn.Size = New System.Drawing.Size(52, 26)
        Me.txtLessPer_Wn.TabIndex = 8
        Me.txtLessPer_Wn.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'txtDBName_Wn
        '
        Me.txtDBName_Wn.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtDBName_Wn.Location = New System.Drawing.Point(279, 6)
        Me.txtDBName_Wn.MaxLength = 50
        Me.txtDBName_Wn.Name = "txtDBName_Wn"
        Me.txtDBName_Wn.Size = New System.Drawing.Size(127, 26)
        Me.txtDBName_Wn.TabIndex = 7
        Me.txtDBName_Wn.Text = "AlnodorHO"
        '
        'Label22
        '
        Me.Label22.AutoSize = true
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label22.Location = New System.Drawing.Point(47, 9)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(89, 20)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Less Per :"
        '
        'Label23
        '
        Me.Label23.AutoSize = true
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label23.Location = New System.Drawing.Point(190, 9)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(93, 20)
        Me.Label23.TabIndex = 9
        Me.Label23.Text = "Db Name :"
        '
        'txt_WanNotePassword
        '
        Me.txt_WanNotePassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_WanNotePassword.Location = New System.Drawing.Point(141, 110)
        Me.txt_WanNotePassword.MaxLength = 500
        Me.txt_WanNotePassword.Name = "txt_WanNotePassword"
        Me.txt_WanNotePassword.Size = New System.Drawing.Size(267, 26)
        Me.txt_WanNotePassword.TabIndex = 5
        '
        'Label21
        '
        Me.Label21.AutoSize = true
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label21.Location = New System.Drawing.Point(41, 113)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(96, 20)
        Me.Label21.TabIndex = 4
        Me.Label21.Text = "Password :"
        '
        'txt_WanNoteUsername
        '
        Me.txt_WanNoteUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_WanNoteUsername.Location = New System.Drawing.Point(141, 79)
        Me.txt_WanNoteUsername.MaxLength = 500
        Me.txt_WanNoteUsername.Name = "txt_WanNoteUsername"
        Me.txt_WanNoteUsername.Size = New System.Drawing.Size(267, 26)
        Me.txt_WanNoteUsername.TabIndex = 3
        '
        'Label18
        '
        Me.Label18.AutoSize = true
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label18.Location = New System.Drawing.Point(36, 82)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(101, 20)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Username :"
        '
        'txt_WanNoteSecret
        '
        Me.txt_WanNoteSecret.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_WanNoteSecret.Location = New System.Drawing.Point(141, 49)
        Me.txt_WanNoteSecret.MaxLength = 50
        Me.txt_WanNoteSecret.Name = "txt_WanNoteSecret"
        Me.txt_WanNoteSecret.Size = New System.Drawing.Size(267, 26)
        Me.txt_WanNoteSecret.TabIndex = 2
        '
        'Label19
        '
        Me.Label19.AutoSize = true
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label19.Location = New System.Drawing.Point(9, 51)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(128, 20)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Client_Secret :"
        '
        'txt_WanNoteId
        '
        Me.txt_WanNoteId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_WanNoteId.Location = New System.Drawing.Point(141, 19)
        Me.txt_WanNoteId.MaxLength = 200
        Me.txt_WanNoteId.Name = "txt_WanNoteId"
        Me.txt_WanNoteId.Size = New System.Drawing.Size(267, 26)
        Me.txt_WanNoteId.TabIndex = 1
        '
        'Label20
        '
        Me.Label20.AutoSize = true
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label20.Location = New System.Drawing.Point(46, 22)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(91, 20)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Client_Id :"
        '
        'Gb_MedsMart
        '
        Me.Gb_MedsMart.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_MedsMart.Controls.Add(Me.txtTradeRate_MedsMart)
        Me.Gb_MedsMart.Controls.Add(Me.Label33)
        Me.Gb_MedsMart.Controls.Add(Me.txtDistRate_Medsmart)
        Me.Gb_MedsMart.Controls.Add(Me.txtInstitutionalRate_Medsmart)
        Me.Gb_MedsMart.Controls.Add(Me.Label31)
        Me.Gb_MedsMart.Controls.Add(Me.txtUName_MedSmart)
        Me.Gb_MedsMart.Controls.Add(Me.Label27)
        Me.Gb_MedsMart.Controls.Add(Me.txtStoreId_MedsMart)
        Me.Gb_MedsMart.Controls.Add(Me.Label26)
        Me.Gb_MedsMart.Controls.Add(Me.txtPass_MedsMart)
        Me.Gb_MedsMart.Controls.Add(Me.Label28)
        Me.Gb_MedsMart.Controls.Add(Me.txtUrl_MedsMart)
        Me.Gb_MedsMart.Controls.Add(Me.Label29)
        Me.Gb_MedsMart.Controls.Add(Me.txtVendor_Medsmart)
        Me.Gb_MedsMart.Controls.Add(Me.Label30)
        Me.Gb_MedsMart.Controls.Add(Me.lblDistributorRate_MedsMart)
        Me.Gb_MedsMart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_MedsMart.Location = New System.Drawing.Point(72, 2)
        Me.Gb_MedsMart.Name = "Gb_MedsMart"
        Me.Gb_MedsMart.Size = New System.Drawing.Size(98, 13)
        Me.Gb_MedsMart.TabIndex = 59
        Me.Gb_MedsMart.TabStop = false
        Me.Gb_MedsMart.Text = "MEDSMART Settings"
        Me.Gb_MedsMart.Visible = false
        '
        'txtTradeRate_MedsMart
        '
        Me.txtTradeRate_MedsMart.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtTradeRate_MedsMart.Location = New System.Drawing.Point(364, 129)
        Me.txtTradeRate_MedsMart.Margin = New System.Windows.Forms.Padding(2)
        Me.txtTradeRate_MedsMart.Name = "txtTradeRate_MedsMart"
        Me.txtTradeRate_MedsMart.Size = New System.Drawing.Size(44, 24)
        Me.txtTradeRate_MedsMart.TabIndex = 7
        '
        'Label33
        '
        Me.Label33.AutoSize = true
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label33.Location = New System.Drawing.Point(304, 129)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(65, 20)
        Me.Label33.TabIndex = 11
        Me.Label33.Text = "Trade :"
        '
        'txtDistRate_Medsmart
        '
        Me.txtDistRate_Medsmart.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtDistRate_Medsmart.Location = New System.Drawing.Point(124, 129)
        Me.txtDistRate_Medsmart.Margin = New System.Windows.Forms.Padding(2)
        Me.txtDistRate_Medsmart.Name = "txtDistRate_Medsmart"
        Me.txtDistRate_Medsmart.Size = New System.Drawing.Size(44, 24)
        Me.txtDistRate_Medsmart.TabIndex = 6
        '
        'txtInstitutionalRate_Medsmart
        '
        Me.txtInstitutionalRate_Medsmart.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtInstitutionalRate_Medsmart.Location = New System.Drawing.Point(261, 129)
        Me.txtInstitutionalRate_Medsmart.Margin = New System.Windows.Forms.Padding(2)
        Me.txtInstitutionalRate_Medsmart.Name = "txtInstitutionalRate_Medsmart"
        Me.txtInstitutionalRate_Medsmart.Size = New System.Drawing.Size(44, 24)
        Me.txtInstitutionalRate_Medsmart.TabIndex = 5
        '
        'Label31
        '
        Me.Label31.AutoSize = true
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label31.Location = New System.Drawing.Point(171, 129)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(100, 20)
        Me.Label31.TabIndex = 7
        Me.Label31.Text = "Institution :"
        '
        'txtUName_MedSmart
        '
        Me.txtUName_MedSmart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtUName_MedSmart.Location = New System.Drawing.Point(124, 72)
        Me.txtUName_MedSmart.MaxLength = 200
        Me.txtUName_MedSmart.Name = "txtUName_MedSmart"
        Me.txtUName_MedSmart.Size = New System.Drawing.Size(286, 26)
        Me.txtUName_MedSmart.TabIndex = 3
        '
        'Label27
        '
        Me.Label27.AutoSize = true
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label27.Location = New System.Drawing.Point(28, 75)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(103, 20)
        Me.Label27.TabIndex = 5
        Me.Label27.Text = "UserName :"
        '
        'txtStoreId_MedsMart
        '
        Me.txtStoreId_MedsMart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtStoreId_MedsMart.Location = New System.Drawing.Point(290, 15)
        Me.txtStoreId_MedsMart.Name = "txtStoreId_MedsMart"
        Me.txtStoreId_MedsMart.Size = New System.Drawing.Size(119, 26)
        Me.txtStoreId_MedsMart.TabIndex = 1
        '
        'Label26
        '
        Me.Label26.AutoSize = true
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label26.Location = New System.Drawing.Point(220, 18)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(79, 20)
        Me.Label26.TabIndex = 4
        Me.Label26.Text = "StoreId :"
        '
        'txtPass_MedsMart
        '
        Me.txtPass_MedsMart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtPass_MedsMart.Location = New System.Drawing.Point(124, 100)
        Me.txtPass_MedsMart.MaxLength = 200
        Me.txtPass_MedsMart.Name = "txtPass_MedsMart"
        Me.txtPass_MedsMart.Size = New System.Drawing.Size(286, 26)
        Me.txtPass_MedsMart.TabIndex = 4
        '
        'Label28
        '
        Me.Label28.AutoSize = true
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label28.Location = New System.Drawing.Point(34, 103)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(96, 20)
        Me.Label28.TabIndex = 0
        Me.Label28.Text = "Password :"
        '
        'txtUrl_MedsMart
        '
        Me.txtUrl_MedsMart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtUrl_MedsMart.Location = New System.Drawing.Point(124, 43)
        Me.txtUrl_MedsMart.MaxLength = 200
        Me.txtUrl_MedsMart.Name = "txtUrl_MedsMart"
        Me.txtUrl_MedsMart.Size = New System.Drawing.Size(286, 26)
        Me.txtUrl_MedsMart.TabIndex = 2
        '
        'Label29
        '
        Me.Label29.AutoSize = true
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label29.Location = New System.Drawing.Point(74, 46)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(55, 20)
        Me.Label29.TabIndex = 0
        Me.Label29.Text = "URL :"
        '
        'txtVendor_Medsmart
        '
        Me.txtVendor_Medsmart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtVendor_Medsmart.Location = New System.Drawing.Point(124, 15)
        Me.txtVendor_Medsmart.Name = "txtVendor_Medsmart"
        Me.txtVendor_Medsmart.ReadOnly = true
        Me.txtVendor_Medsmart.Size = New System.Drawing.Size(94, 26)
        Me.txtVendor_Medsmart.TabIndex = 8
        Me.txtVendor_Medsmart.Text = "MEDSMART"
        '
        'Label30
        '
        Me.Label30.AutoSize = true
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label30.Location = New System.Drawing.Point(5, 18)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(128, 20)
        Me.Label30.TabIndex = 0
        Me.Label30.Text = "Vendor Name :"
        '
        'lblDistributorRate_MedsMart
        '
        Me.lblDistributorRate_MedsMart.AutoSize = true
        Me.lblDistributorRate_MedsMart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblDistributorRate_MedsMart.Location = New System.Drawing.Point(31, 129)
        Me.lblDistributorRate_MedsMart.Name = "lblDistributorRate_MedsMart"
        Me.lblDistributorRate_MedsMart.Size = New System.Drawing.Size(103, 20)
        Me.lblDistributorRate_MedsMart.TabIndex = 9
        Me.lblDistributorRate_MedsMart.Text = "Distributor :"
        '
        'Gb_PROMPT
        '
        Me.Gb_PROMPT.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_PROMPT.Controls.Add(Me.Txt_DeveloperKey)
        Me.Gb_PROMPT.Controls.Add(Me.Label32)
        Me.Gb_PROMPT.Controls.Add(Me.Txt_DeveloperID)
        Me.Gb_PROMPT.Controls.Add(Me.Label34)
        Me.Gb_PROMPT.Controls.Add(Me.Txt_Prompt_UserKey)
        Me.Gb_PROMPT.Controls.Add(Me.Label35)
        Me.Gb_PROMPT.Controls.Add(Me.Txt_Prompt_Username)
        Me.Gb_PROMPT.Controls.Add(Me.Label36)
        Me.Gb_PROMPT.Controls.Add(Me.Txt_PromptUrl)
        Me.Gb_PROMPT.Controls.Add(Me.Label37)
        Me.Gb_PROMPT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_PROMPT.Location = New System.Drawing.Point(532, 3)
        Me.Gb_PROMPT.Name = "Gb_PROMPT"
        Me.Gb_PROMPT.Size = New System.Drawing.Size(72, 17)
        Me.Gb_PROMPT.TabIndex = 60
        Me.Gb_PROMPT.TabStop = false
        Me.Gb_PROMPT.Text = "PROMPT"
        Me.Gb_PROMPT.Visible = false
        '
        'Txt_DeveloperKey
        '
        Me.Txt_DeveloperKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Txt_DeveloperKey.Location = New System.Drawing.Point(158, 155)
        Me.Txt_DeveloperKey.MaxLength = 500
        Me.Txt_DeveloperKey.Name = "Txt_DeveloperKey"
        Me.Txt_DeveloperKey.Size = New System.Drawing.Size(270, 26)
        Me.Txt_DeveloperKey.TabIndex = 7
        '
        'Label32
        '
        Me.Label32.AutoSize = true
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label32.Location = New System.Drawing.Point(6, 158)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(153, 20)
        Me.Label32.TabIndex = 6
        Me.Label32.Text = "X-Developer-Key :"
        '
        'Txt_DeveloperID
        '
        Me.Txt_DeveloperID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Txt_DeveloperID.Location = New System.Drawing.Point(158, 121)
        Me.Txt_DeveloperID.MaxLength = 500
        Me.Txt_DeveloperID.Name = "Txt_DeveloperID"
        Me.Txt_DeveloperID.Size = New System.Drawing.Size(270, 26)
        Me.Txt_DeveloperID.TabIndex = 5
        '
        'Label34
        '
        Me.Label34.AutoSize = true
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label34.Location = New System.Drawing.Point(12, 123)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(140, 20)
        Me.Label34.TabIndex = 4
        Me.Label34.Text = "X-Developer-Id :"
        '
        'Txt_Prompt_UserKey
        '
        Me.Txt_Prompt_UserKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Txt_Prompt_UserKey.Location = New System.Drawing.Point(158, 88)
        Me.Txt_Prompt_UserKey.MaxLength = 500
        Me.Txt_Prompt_UserKey.Name = "Txt_Prompt_UserKey"
        Me.Txt_Prompt_UserKey.Size = New System.Drawing.Size(270, 26)
        Me.Txt_Prompt_UserKey.TabIndex = 3
        '
        'Label35
        '
        Me.Label35.AutoSize = true
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label35.Location = New System.Drawing.Point(12, 91)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(86, 20)
        Me.Label35.TabIndex = 0
        Me.Label35.Text = "UserKey :"
        '
        'Txt_Prompt_Username
        '
        Me.Txt_Prompt_Username.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Txt_Prompt_Username.Location = New System.Drawing.Point(158, 54)
        Me.Txt_Prompt_Username.MaxLength = 50
        Me.Txt_Prompt_Username.Name = "Txt_Prompt_Username"
        Me.Txt_Prompt_Username.Size = New System.Drawing.Size(270, 26)
        Me.Txt_Prompt_Username.TabIndex = 2
        '
        'Label36
        '
        Me.Label36.AutoSize = true
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label36.Location = New System.Drawing.Point(12, 56)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(103, 20)
        Me.Label36.TabIndex = 0
        Me.Label36.Text = "UserName :"
        '
        'Txt_PromptUrl
        '
        Me.Txt_PromptUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Txt_PromptUrl.Location = New System.Drawing.Point(158, 21)
        Me.Txt_PromptUrl.MaxLength = 200
        Me.Txt_PromptUrl.Name = "Txt_PromptUrl"
        Me.Txt_PromptUrl.Size = New System.Drawing.Size(270, 26)
        Me.Txt_PromptUrl.TabIndex = 1
        '
        'Label37
        '
        Me.Label37.AutoSize = true
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label37.Location = New System.Drawing.Point(12, 24)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(55, 20)
        Me.Label37.TabIndex = 0
        Me.Label37.Text = "URL :"
        '
        'GB_Keimed
        '
        Me.GB_Keimed.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.GB_Keimed.Controls.Add(Me.txtURL_KEI)
        Me.GB_Keimed.Controls.Add(Me.Label40)
        Me.GB_Keimed.Controls.Add(Me.txtTokenID_KEI)
        Me.GB_Keimed.Controls.Add(Me.Label41)
        Me.GB_Keimed.Controls.Add(Me.txtVendor_KEI)
        Me.GB_Keimed.Controls.Add(Me.Label42)
        Me.GB_Keimed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.GB_Keimed.Location = New System.Drawing.Point(109, 0)
        Me.GB_Keimed.Name = "GB_Keimed"
        Me.GB_Keimed.Size = New System.Drawing.Size(77, 16)
        Me.GB_Keimed.TabIndex = 61
        Me.GB_Keimed.TabStop = false
        Me.GB_Keimed.Text = "KEIMED Settings"
        Me.GB_Keimed.Visible = false
        '
        'txtURL_KEI
        '
        Me.txtURL_KEI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtURL_KEI.Location = New System.Drawing.Point(140, 44)
        Me.txtURL_KEI.MaxLength = 2000
        Me.txtURL_KEI.Name = "txtURL_KEI"
        Me.txtURL_KEI.Size = New System.Drawing.Size(299, 26)
        Me.txtURL_KEI.TabIndex = 3
        '
        'Label40
        '
        Me.Label40.AutoSize = true
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label40.Location = New System.Drawing.Point(32, 47)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(101, 20)
        Me.Label40.TabIndex = 0
        Me.Label40.Text = "Base URL :"
        '
        'txtTokenID_KEI
        '
        Me.txtTokenID_KEI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtTokenID_KEI.Location = New System.Drawing.Point(140, 73)
        Me.txtTokenID_KEI.MaxLength = 2000
        Me.txtTokenID_KEI.Multiline = true
        Me.txtTokenID_KEI.Name = "txtTokenID_KEI"
        Me.txtTokenID_KEI.Size = New System.Drawing.Size(299, 74)
        Me.txtTokenID_KEI.TabIndex = 2
        '
        'Label41
        '
        Me.Label41.AutoSize = true
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label41.Location = New System.Drawing.Point(44, 76)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(89, 20)
        Me.Label41.TabIndex = 0
        Me.Label41.Text = "Token Id :"
        '
        'txtVendor_KEI
        '
        Me.txtVendor_KEI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtVendor_KEI.Location = New System.Drawing.Point(140, 15)
        Me.txtVendor_KEI.Name = "txtVendor_KEI"
        Me.txtVendor_KEI.ReadOnly = true
        Me.txtVendor_KEI.Size = New System.Drawing.Size(105, 26)
        Me.txtVendor_KEI.TabIndex = 1
        Me.txtVendor_KEI.Text = "KEIMD"
        '
        'Label42
        '
        Me.Label42.AutoSize = true
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label42.Location = New System.Drawing.Point(5, 18)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(128, 20)
        Me.Label42.TabIndex = 0
        Me.Label42.Text = "Vendor Name :"
        '
        'Gb_Medley
        '
        Me.Gb_Medley.BackColor = System.Drawing.Color.BlanchedAlmond
        Me.Gb_Medley.Controls.Add(Me.txt_MedleyId)
        Me.Gb_Medley.Controls.Add(Me.lblMedleyId)
        Me.Gb_Medley.Controls.Add(Me.txt_MedleyUrl)
        Me.Gb_Medley.Controls.Add(Me.Label45)
        Me.Gb_Medley.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Gb_Medley.Location = New System.Drawing.Point(12, 25)
        Me.Gb_Medley.Name = "Gb_Medley"
        Me.Gb_Medley.Size = New System.Drawing.Size(96, 23)
        Me.Gb_Medley.TabIndex = 62
        Me.Gb_Medley.TabStop = false
        Me.Gb_Medley.Text = "MEDLEY"
        Me.Gb_Medley.Visible = false
        '
        'txt_MedleyId
        '
        Me.txt_MedleyId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_MedleyId.Location = New System.Drawing.Point(98, 54)
        Me.txt_MedleyId.MaxLength = 50
        Me.txt_MedleyId.Name = "txt_MedleyId"
        Me.txt_MedleyId.Size = New System.Drawing.Size(326, 26)
        Me.txt_MedleyId.TabIndex = 2
        '
        'lblMedleyId
        '
        Me.lblMedleyId.AutoSize = true
        Me.lblMedleyId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblMedleyId.Location = New System.Drawing.Point(7, 56)
        Me.lblMedleyId.Name = "lblMedleyId"
        Me.lblMedleyId.Size = New System.Drawing.Size(91, 20)
        Me.lblMedleyId.TabIndex = 0
        Me.lblMedleyId.Text = "MedleyId :"
        '
        'txt_MedleyUrl
        '
        Me.txt_MedleyUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txt_MedleyUrl.Location = New System.Drawing.Point(98, 21)
        Me.txt_MedleyUrl.MaxLength = 200
        Me.txt_MedleyUrl.Name = "txt_MedleyUrl"
        Me.txt_MedleyUrl.Size = New System.Drawing.Size(326, 26)
        Me.txt_MedleyUrl.TabIndex = 1
        '
        'Label45
        '
        Me.Label45.AutoSize = true
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label45.Location = New System.Drawing.Point(7, 24)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(55, 20)
        Me.Label45.TabIndex = 0
        Me.Label45.Text = "URL :"
        '
        'frmExportData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234,Integer),Byte), CType(CType(218,Integer),Byte), CType(CType(213,Integer),Byte))
        Me.ClientSize = New System.Drawing.Size(628, 206)
        Me.ControlBox = false
        Me.Controls.Add(Me.Gb_Medley)
        Me.Controls.Add(Me.Gb_MedsMart)
        Me.Controls.Add(Me.GB_Keimed)
        Me.Controls.Add(Me.Gb_PROMPT)
        Me.Controls.Add(Me.Gb_Retailio)
        Me.Controls.Add(Me.Gb_WantedNote)
        Me.Controls.Add(Me.Gb_MEDIB)
        Me.Controls.Add(Me.Gb_PHR)
        Me.Controls.Add(Me.Gb_OG)
        Me.Controls.Add(Me.btn_Settings)
        Me.Controls.Add(Me.Gb_ZOMEDS)
        Me.Controls.Add(Me.Gb_SettingCtrl)
        Me.Controls.Add(Me.Gb_AIOCD)
        Me.Controls.Add(Me.lblUploadText)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnSync)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnMinimize)
        Me.Controls.Add(Me.lblGreen)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblRed)
        Me.Controls.Add(Me.btnUploadAll)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "frmExportData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OnlineSync"
        Me.Gb_AIOCD.ResumeLayout(false)
        Me.Gb_AIOCD.PerformLayout
        Me.Gb_SettingCtrl.ResumeLayout(false)
        Me.Gb_Retailio.ResumeLayout(false)
        Me.Gb_Retailio.PerformLayout
        Me.LessPerPanel_Retailio.ResumeLayout(false)
        Me.LessPerPanel_Retailio.PerformLayout
        CType(Me.txtLessPer_Retailio,System.ComponentModel.ISupportInitialize).EndInit
        Me.Gb_ZOMEDS.ResumeLayout(false)
        Me.Gb_ZOMEDS.PerformLayout
        Me.Gb_OG.ResumeLayout(false)
        Me.Gb_OG.PerformLayout
        Me.Gb_PHR.ResumeLayout(false)
        Me.Gb_PHR.PerformLayout
        Me.Gb_MEDIB.ResumeLayout(false)
        Me.Gb_MEDIB.PerformLayout
        Me.Gb_WantedNote.ResumeLayout(false)
        Me.Gb_WantedNote.PerformLayout
        Me.lessPerPanel_WN.ResumeLayout(false)
        Me.lessPerPanel_WN.PerformLayout
        CType(Me.txtLessPer_Wn,System.ComponentModel.ISupportInitialize).EndInit
        Me.Gb_MedsMart.ResumeLayout(false)
        Me.Gb_MedsMart.PerformLayout
        CType(Me.txtTradeRate_MedsMart,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtDistRate_Medsmart,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtInstitutionalRate_Medsmart,System.ComponentModel.ISupportInitialize).EndInit
        Me.Gb_PROMPT.ResumeLayout(false)
        Me.Gb_PROMPT.PerformLayout
        Me.GB_Keimed.ResumeLayout(false)
        Me.GB_Keimed.PerformLayout
        Me.Gb_Medley.ResumeLayout(false)
        Me.Gb_Medley.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnSync As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnMinimize As System.Windows.Forms.Button
    Friend WithEvents NotifyIconAPI As System.Windows.Forms.NotifyIcon
    Friend WithEvents TimerAPI As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblGreen As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblRed As System.Windows.Forms.Label
    Friend WithEvents lblUploadText As System.Windows.Forms.Label
    Friend WithEvents Gb_AIOCD As System.Windows.Forms.GroupBox
    Friend WithEvents txt_devIDAI As System.Windows.Forms.TextBox
    Friend WithEvents lblDevId As System.Windows.Forms.Label
    Friend WithEvents txt_vendorId As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_PassAI As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txt_UserIdAI As System.Windows.Forms.TextBox
    Friend WithEvents lblUserId As System.Windows.Forms.Label
    Friend WithEvents Gb_SettingCtrl As System.Windows.Forms.GroupBox
    Friend WithEvents btn_exitSettings As System.Windows.Forms.Button
    Friend WithEvents btn_SaveSettings As System.Windows.Forms.Button
    Friend WithEvents Gb_Retailio As System.Windows.Forms.GroupBox
    Friend WithEvents txt_BaseUrlRetailio As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txt_TokenRetailio As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txt_VenRetailio As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Gb_ZOMEDS As System.Windows.Forms.GroupBox
    Friend WithEvents txt_ItemUrlZO As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txt_DistIDZO As System.Windows.Forms.TextBox
    Friend WithEvents txt_VenZO As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txt_ItemTokenZO As System.Windows.Forms.TextBox
    Friend WithEvents txt_DueTokenZO As System.Windows.Forms.TextBox
    Friend WithEvents txt_CustTokenZO As System.Windows.Forms.TextBox
    Friend WithEvents txt_DueUrlZO As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txt_CustUrlZO As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btn_Settings As System.Windows.Forms.Button
    Friend WithEvents Gb_OG As GroupBox
    Friend WithEvents txtOGPass As TextBox
    Friend WithEvents lblOGPass As Label
    Friend WithEvents txtOGUserId As TextBox
    Friend WithEvents lblogID As Label

    Friend WithEvents txt_OgURL As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents btnUploadAll As System.Windows.Forms.Button
    Friend WithEvents Gb_PHR As System.Windows.Forms.GroupBox
    Friend WithEvents txtPHRAPiKey As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPHRToken As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txt_PHRURL As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Gb_MEDIB As System.Windows.Forms.GroupBox
    Friend WithEvents txtMEDIBAuthToken As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtMEDIBToken As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txt_MEDIBURL As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Gb_WantedNote As System.Windows.Forms.GroupBox
    Friend WithEvents txt_WanNotePassword As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txt_WanNoteUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txt_WanNoteSecret As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txt_WanNoteId As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lessPerPanel_WN As System.Windows.Forms.Panel
    Friend WithEvents txtLessPer_Wn As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtDBName_Wn As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents LessPerPanel_Retailio As System.Windows.Forms.Panel
    Friend WithEvents txtLessPer_Retailio As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtDBname_Retailio As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Gb_MedsMart As System.Windows.Forms.GroupBox
    Friend WithEvents txtPass_MedsMart As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtUrl_MedsMart As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtVendor_Medsmart As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtStoreId_MedsMart As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtUName_MedSmart As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtTradeRate_MedsMart As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents txtDistRate_Medsmart As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtInstitutionalRate_Medsmart As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents lblDistributorRate_MedsMart As Label
    Friend WithEvents Gb_PROMPT As GroupBox
    Friend WithEvents Txt_DeveloperKey As TextBox
    Friend WithEvents Label32 As Label
    Friend WithEvents Txt_DeveloperID As TextBox
    Friend WithEvents Label34 As Label
    Friend WithEvents Txt_Prompt_UserKey As TextBox
    Friend WithEvents Label35 As Label
    Friend WithEvents Txt_Prompt_Username As TextBox
    Friend WithEvents Label36 As Label
    Friend WithEvents Txt_PromptUrl As TextBox
    Friend WithEvents Label37 As Label
    Friend WithEvents GB_Keimed As GroupBox
    Friend WithEvents txtURL_KEI As TextBox
    Friend WithEvents Label40 As Label
    Friend WithEvents txtTokenID_KEI As TextBox
    Friend WithEvents Label41 As Label
    Friend WithEvents txtVendor_KEI As TextBox
    Friend WithEvents Label42 As Label
    Friend WithEvents Gb_Medley As GroupBox
    Friend WithEvents txt_MedleyId As TextBox
    Friend WithEvents lblMedleyId As Label
    Friend WithEvents txt_MedleyUrl As TextBox
    Friend WithEvents Label45 As Label
End Class
