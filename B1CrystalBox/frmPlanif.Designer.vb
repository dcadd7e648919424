Partial Class frmPlanif
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlanif))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim wait As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Chargement en cours")
        Me.bDemarrer = New System.Windows.Forms.Button
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.cbService_ExeInThread = New System.Windows.Forms.CheckBox
        Me.bParamsService = New System.Windows.Forms.Button
        Me.StatutService = New System.Windows.Forms.PictureBox
        Me.bArreter = New System.Windows.Forms.Button
        Me.bExeAll = New System.Windows.Forms.Button
        Me.OutilsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ParamétrageDesConnexionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.QuitterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FichierToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.LicenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.gbPlanif = New System.Windows.Forms.GroupBox
        Me.dtpOneShot = New System.Windows.Forms.DateTimePicker
        Me.dgvSeq = New System.Windows.Forms.DataGridView
        Me.Fichier = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.Export = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.Delais = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cbValue2 = New System.Windows.Forms.ComboBox
        Me.cbSeq = New System.Windows.Forms.CheckBox
        Me.rbInterval = New System.Windows.Forms.RadioButton
        Me.mtbValue1 = New System.Windows.Forms.MaskedTextBox
        Me.rbPlanif = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.cbUnitValue1 = New System.Windows.Forms.ComboBox
        Me.mtbHour2 = New System.Windows.Forms.MaskedTextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cbEachMode = New System.Windows.Forms.ComboBox
        Me.gbJours = New System.Windows.Forms.GroupBox
        Me.cbDimanche = New System.Windows.Forms.CheckBox
        Me.cbSamedi = New System.Windows.Forms.CheckBox
        Me.cbVendredi = New System.Windows.Forms.CheckBox
        Me.cbJeudi = New System.Windows.Forms.CheckBox
        Me.cbMercredi = New System.Windows.Forms.CheckBox
        Me.cbMardi = New System.Windows.Forms.CheckBox
        Me.cbLundi = New System.Windows.Forms.CheckBox
        Me.tbTasksName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.gbExport = New System.Windows.Forms.GroupBox
        Me.cbCnxType = New System.Windows.Forms.ComboBox
        Me.lCnxType = New System.Windows.Forms.Label
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Label17 = New System.Windows.Forms.Label
        Me.cbIfRow = New System.Windows.Forms.CheckBox
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.cbParamSQL = New System.Windows.Forms.CheckBox
        Me.dgvParams = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.tbParamsSQL = New System.Windows.Forms.TextBox
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.dgvUsersSAP = New System.Windows.Forms.DataGridView
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column5 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.Column6 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.email_cc = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.email_cci = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.cbBodyEncodingHTML = New System.Windows.Forms.CheckBox
        Me.cbForceBodyHTML = New System.Windows.Forms.CheckBox
        Me.tbMailExp = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.tbMailBody = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.tbMailSubject = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.dgvemail = New System.Windows.Forms.DataGridView
        Me.emaillabel = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.destinataireEmail = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.destinatairecopie = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.destinatairecache = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.cbEmailSQL = New System.Windows.Forms.CheckBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.tbEmailsSQL = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.tbEmail = New System.Windows.Forms.TextBox
        Me.bAddEmail = New System.Windows.Forms.Button
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.gbSupHTML = New System.Windows.Forms.GroupBox
        Me.tbHTML_URL = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.lRefresh1 = New System.Windows.Forms.Label
        Me.lRefresh2 = New System.Windows.Forms.Label
        Me.mtbRefreshHTML = New System.Windows.Forms.MaskedTextBox
        Me.tbFicName = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.bParFic = New System.Windows.Forms.Button
        Me.tbFicPath = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.rbHTML = New System.Windows.Forms.RadioButton
        Me.rbRTF = New System.Windows.Forms.RadioButton
        Me.rbExcel = New System.Windows.Forms.RadioButton
        Me.rbWord = New System.Windows.Forms.RadioButton
        Me.rbPDF = New System.Windows.Forms.RadioButton
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.cbPrint = New System.Windows.Forms.CheckBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.mtbNbPrint = New System.Windows.Forms.MaskedTextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.cbPrinter = New System.Windows.Forms.ComboBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.gbAttachmentsSQL = New System.Windows.Forms.GroupBox
        Me.tbAttachmentsSQL = New System.Windows.Forms.TextBox
        Me.cbAttachmentsSQL = New System.Windows.Forms.CheckBox
        Me.gbAttachmentsManual = New System.Windows.Forms.GroupBox
        Me.lvExpAttachment = New System.Windows.Forms.ListView
        Me.File = New System.Windows.Forms.ColumnHeader
        Me.Path = New System.Windows.Forms.ColumnHeader
        Me.AttachmentDate = New System.Windows.Forms.ColumnHeader
        Me.bAttachmentsConsult = New System.Windows.Forms.Button
        Me.bAttachmentDel = New System.Windows.Forms.Button
        Me.bAttachmentAdd = New System.Windows.Forms.Button
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.tbScriptOnError = New System.Windows.Forms.TextBox
        Me.cbScriptOnError = New System.Windows.Forms.CheckBox
        Me.tbScriptOnSuccess = New System.Windows.Forms.TextBox
        Me.cbScriptOnSuccess = New System.Windows.Forms.CheckBox
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.cbDatabase = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.tbExportName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.bParRPT = New System.Windows.Forms.Button
        Me.tbCRFile = New System.Windows.Forms.TextBox
        Me.ilCnxBase = New System.Windows.Forms.ImageList(Me.components)
        Me.OFD_RPT = New System.Windows.Forms.OpenFileDialog
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.bEnr = New System.Windows.Forms.Button
        Me.bSup = New System.Windows.Forms.Button
        Me.bDup = New System.Windows.Forms.Button
        Me.bExe = New System.Windows.Forms.Button
        Me.tvTache = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.gbTache = New System.Windows.Forms.GroupBox
        Me.mtbTimeOut = New System.Windows.Forms.MaskedTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.bNewFichier = New System.Windows.Forms.Button
        Me.bNewPlanif = New System.Windows.Forms.Button
        Me.bNewTache = New System.Windows.Forms.Button
        Me.gbFile = New System.Windows.Forms.GroupBox
        Me.bNewExport = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.tvTacheWait = New System.Windows.Forms.TreeView
        Me.OFD_Attachments = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox9.SuspendLayout()
        CType(Me.StatutService, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.gbPlanif.SuspendLayout()
        CType(Me.dgvSeq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbJours.SuspendLayout()
        Me.gbExport.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.dgvParams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        CType(Me.dgvUsersSAP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgvemail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.gbSupHTML.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.gbAttachmentsSQL.SuspendLayout()
        Me.gbAttachmentsManual.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.gbTache.SuspendLayout()
        Me.gbFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'bDemarrer
        '
        Me.bDemarrer.Location = New System.Drawing.Point(77, 13)
        Me.bDemarrer.Name = "bDemarrer"
        Me.bDemarrer.Size = New System.Drawing.Size(76, 22)
        Me.bDemarrer.TabIndex = 1
        Me.bDemarrer.Text = "&Démarrer"
        Me.bDemarrer.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox9.Controls.Add(Me.cbService_ExeInThread)
        Me.GroupBox9.Controls.Add(Me.bParamsService)
        Me.GroupBox9.Controls.Add(Me.StatutService)
        Me.GroupBox9.Controls.Add(Me.bDemarrer)
        Me.GroupBox9.Controls.Add(Me.bArreter)
        Me.GroupBox9.Location = New System.Drawing.Point(7, 556)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(241, 98)
        Me.GroupBox9.TabIndex = 15
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Service"
        '
        'cbService_ExeInThread
        '
        Me.cbService_ExeInThread.AutoSize = True
        Me.cbService_ExeInThread.Location = New System.Drawing.Point(6, 68)
        Me.cbService_ExeInThread.Name = "cbService_ExeInThread"
        Me.cbService_ExeInThread.Size = New System.Drawing.Size(214, 17)
        Me.cbService_ExeInThread.TabIndex = 14
        Me.cbService_ExeInThread.Text = "Lancement des tâches par des Threads"
        Me.cbService_ExeInThread.UseVisualStyleBackColor = True
        '
        'bParamsService
        '
        Me.bParamsService.Location = New System.Drawing.Point(77, 41)
        Me.bParamsService.Name = "bParamsService"
        Me.bParamsService.Size = New System.Drawing.Size(158, 22)
        Me.bParamsService.TabIndex = 7
        Me.bParamsService.Text = "Paramètres"
        Me.bParamsService.UseVisualStyleBackColor = True
        '
        'StatutService
        '
        Me.StatutService.Image = CType(resources.GetObject("StatutService.Image"), System.Drawing.Image)
        Me.StatutService.Location = New System.Drawing.Point(23, 25)
        Me.StatutService.Name = "StatutService"
        Me.StatutService.Size = New System.Drawing.Size(32, 32)
        Me.StatutService.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.StatutService.TabIndex = 4
        Me.StatutService.TabStop = False
        '
        'bArreter
        '
        Me.bArreter.Location = New System.Drawing.Point(159, 13)
        Me.bArreter.Name = "bArreter"
        Me.bArreter.Size = New System.Drawing.Size(76, 22)
        Me.bArreter.TabIndex = 2
        Me.bArreter.Text = "&Arrêter"
        Me.bArreter.UseVisualStyleBackColor = True
        '
        'bExeAll
        '
        Me.bExeAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bExeAll.Location = New System.Drawing.Point(255, 620)
        Me.bExeAll.Name = "bExeAll"
        Me.bExeAll.Size = New System.Drawing.Size(86, 23)
        Me.bExeAll.TabIndex = 115
        Me.bExeAll.Text = "Exécuter tous"
        Me.bExeAll.UseVisualStyleBackColor = True
        Me.bExeAll.Visible = False
        '
        'OutilsToolStripMenuItem
        '
        Me.OutilsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ParamétrageDesConnexionsToolStripMenuItem})
        Me.OutilsToolStripMenuItem.Name = "OutilsToolStripMenuItem"
        Me.OutilsToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.OutilsToolStripMenuItem.Text = "Outils"
        '
        'ParamétrageDesConnexionsToolStripMenuItem
        '
        Me.ParamétrageDesConnexionsToolStripMenuItem.Name = "ParamétrageDesConnexionsToolStripMenuItem"
        Me.ParamétrageDesConnexionsToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.ParamétrageDesConnexionsToolStripMenuItem.Text = "Paramétrage des connexions"
        '
        'QuitterToolStripMenuItem
        '
        Me.QuitterToolStripMenuItem.Name = "QuitterToolStripMenuItem"
        Me.QuitterToolStripMenuItem.Size = New System.Drawing.Size(108, 22)
        Me.QuitterToolStripMenuItem.Text = "&Quitter"
        '
        'FichierToolStripMenuItem
        '
        Me.FichierToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuitterToolStripMenuItem})
        Me.FichierToolStripMenuItem.Name = "FichierToolStripMenuItem"
        Me.FichierToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.FichierToolStripMenuItem.Text = "Fichier"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.Transparent
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FichierToolStripMenuItem, Me.OutilsToolStripMenuItem, Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1014, 24)
        Me.MenuStrip1.TabIndex = 13
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LicenceToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(24, 20)
        Me.ToolStripMenuItem1.Text = "?"
        '
        'LicenceToolStripMenuItem
        '
        Me.LicenceToolStripMenuItem.Name = "LicenceToolStripMenuItem"
        Me.LicenceToolStripMenuItem.Size = New System.Drawing.Size(109, 22)
        Me.LicenceToolStripMenuItem.Text = "Licence"
        '
        'gbPlanif
        '
        Me.gbPlanif.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbPlanif.Controls.Add(Me.dtpOneShot)
        Me.gbPlanif.Controls.Add(Me.dgvSeq)
        Me.gbPlanif.Controls.Add(Me.cbValue2)
        Me.gbPlanif.Controls.Add(Me.cbSeq)
        Me.gbPlanif.Controls.Add(Me.rbInterval)
        Me.gbPlanif.Controls.Add(Me.mtbValue1)
        Me.gbPlanif.Controls.Add(Me.rbPlanif)
        Me.gbPlanif.Controls.Add(Me.Label4)
        Me.gbPlanif.Controls.Add(Me.cbUnitValue1)
        Me.gbPlanif.Controls.Add(Me.mtbHour2)
        Me.gbPlanif.Controls.Add(Me.Label5)
        Me.gbPlanif.Controls.Add(Me.Label6)
        Me.gbPlanif.Controls.Add(Me.Label7)
        Me.gbPlanif.Controls.Add(Me.cbEachMode)
        Me.gbPlanif.Controls.Add(Me.gbJours)
        Me.gbPlanif.Location = New System.Drawing.Point(347, 81)
        Me.gbPlanif.Name = "gbPlanif"
        Me.gbPlanif.Size = New System.Drawing.Size(657, 573)
        Me.gbPlanif.TabIndex = 98
        Me.gbPlanif.TabStop = False
        Me.gbPlanif.Text = "Planification"
        Me.gbPlanif.Visible = False
        '
        'dtpOneShot
        '
        Me.dtpOneShot.Location = New System.Drawing.Point(140, 74)
        Me.dtpOneShot.Name = "dtpOneShot"
        Me.dtpOneShot.Size = New System.Drawing.Size(202, 20)
        Me.dtpOneShot.TabIndex = 4
        Me.dtpOneShot.Visible = False
        '
        'dgvSeq
        '
        Me.dgvSeq.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSeq.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvSeq.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSeq.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Fichier, Me.Export, Me.Delais})
        ' Set after the columns: Mono's grid sizes cells of rows not yet widened when a column is added in this mode.
        Me.dgvSeq.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvSeq.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvSeq.Location = New System.Drawing.Point(20, 297)
        Me.dgvSeq.Name = "dgvSeq"
        Me.dgvSeq.Size = New System.Drawing.Size(631, 271)
        Me.dgvSeq.TabIndex = 94
        Me.dgvSeq.Visible = False
        '
        'Fichier
        '
        Me.Fichier.HeaderText = "Fichier"
        Me.Fichier.Name = "Fichier"
        Me.Fichier.Width = 44
        '
        'Export
        '
        Me.Export.HeaderText = "Export"
        Me.Export.Name = "Export"
        Me.Export.Width = 43
        '
        'Delais
        '
        Me.Delais.HeaderText = "Délai d'attente après exécution"
        Me.Delais.Name = "Delais"
        Me.Delais.Width = 121
        '
        'cbValue2
        '
        Me.cbValue2.Enabled = False
        Me.cbValue2.FormattingEnabled = True
        Me.cbValue2.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "..."})
        Me.cbValue2.Location = New System.Drawing.Point(140, 90)
        Me.cbValue2.Name = "cbValue2"
        Me.cbValue2.Size = New System.Drawing.Size(202, 21)
        Me.cbValue2.TabIndex = 91
        Me.cbValue2.Visible = False
        '
        'cbSeq
        '
        Me.cbSeq.AutoSize = True
        Me.cbSeq.Location = New System.Drawing.Point(7, 280)
        Me.cbSeq.Name = "cbSeq"
        Me.cbSeq.Size = New System.Drawing.Size(167, 17)
        Me.cbSeq.TabIndex = 93
        Me.cbSeq.Text = "Définir une séquence d'export"
        Me.cbSeq.UseVisualStyleBackColor = True
        '
        'rbInterval
        '
        Me.rbInterval.AutoSize = True
        Me.rbInterval.Checked = True
        Me.rbInterval.Location = New System.Drawing.Point(6, 30)
        Me.rbInterval.Name = "rbInterval"
        Me.rbInterval.Size = New System.Drawing.Size(194, 17)
        Me.rbInterval.TabIndex = 80
        Me.rbInterval.TabStop = True
        Me.rbInterval.Text = "Exécuter l'export à intervalle régulier"
        Me.rbInterval.UseVisualStyleBackColor = True
        '
        'mtbValue1
        '
        Me.mtbValue1.Location = New System.Drawing.Point(193, 48)
        Me.mtbValue1.Mask = "99"
        Me.mtbValue1.Name = "mtbValue1"
        Me.mtbValue1.Size = New System.Drawing.Size(31, 20)
        Me.mtbValue1.TabIndex = 1
        Me.mtbValue1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rbPlanif
        '
        Me.rbPlanif.AutoSize = True
        Me.rbPlanif.Location = New System.Drawing.Point(6, 117)
        Me.rbPlanif.Name = "rbPlanif"
        Me.rbPlanif.Size = New System.Drawing.Size(180, 17)
        Me.rbPlanif.TabIndex = 81
        Me.rbPlanif.Text = "Exécuter l'export par planification"
        Me.rbPlanif.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(51, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(136, 13)
        Me.Label4.TabIndex = 82
        Me.Label4.Text = "Exécuter l'export toutes les "
        '
        'cbUnitValue1
        '
        Me.cbUnitValue1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnitValue1.FormattingEnabled = True
        Me.cbUnitValue1.Items.AddRange(New Object() {"secondes", "minutes", "heures"})
        Me.cbUnitValue1.Location = New System.Drawing.Point(230, 47)
        Me.cbUnitValue1.Name = "cbUnitValue1"
        Me.cbUnitValue1.Size = New System.Drawing.Size(74, 21)
        Me.cbUnitValue1.TabIndex = 2
        '
        'mtbHour2
        '
        Me.mtbHour2.Enabled = False
        Me.mtbHour2.Location = New System.Drawing.Point(369, 167)
        Me.mtbHour2.Mask = "00:00"
        Me.mtbHour2.Name = "mtbHour2"
        Me.mtbHour2.Size = New System.Drawing.Size(62, 20)
        Me.mtbHour2.TabIndex = 5
        Me.mtbHour2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.mtbHour2.ValidatingType = GetType(Date)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(50, 143)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 13)
        Me.Label5.TabIndex = 84
        Me.Label5.Text = "Exécuter l'export"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(347, 170)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 13)
        Me.Label6.TabIndex = 88
        Me.Label6.Text = "à "
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(120, 173)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(15, 13)
        Me.Label7.TabIndex = 86
        Me.Label7.Text = "le"
        '
        'cbEachMode
        '
        Me.cbEachMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEachMode.Enabled = False
        Me.cbEachMode.FormattingEnabled = True
        Me.cbEachMode.Items.AddRange(New Object() {"une fois", "chaque jour", "chaque semaine", "chaque mois "})
        Me.cbEachMode.Location = New System.Drawing.Point(140, 140)
        Me.cbEachMode.Name = "cbEachMode"
        Me.cbEachMode.Size = New System.Drawing.Size(141, 21)
        Me.cbEachMode.TabIndex = 3
        '
        'gbJours
        '
        Me.gbJours.Controls.Add(Me.cbDimanche)
        Me.gbJours.Controls.Add(Me.cbSamedi)
        Me.gbJours.Controls.Add(Me.cbVendredi)
        Me.gbJours.Controls.Add(Me.cbJeudi)
        Me.gbJours.Controls.Add(Me.cbMercredi)
        Me.gbJours.Controls.Add(Me.cbMardi)
        Me.gbJours.Controls.Add(Me.cbLundi)
        Me.gbJours.Location = New System.Drawing.Point(140, 167)
        Me.gbJours.Name = "gbJours"
        Me.gbJours.Size = New System.Drawing.Size(202, 95)
        Me.gbJours.TabIndex = 92
        Me.gbJours.TabStop = False
        Me.gbJours.Text = "Jours de la semaine"
        Me.gbJours.Visible = False
        '
        'cbDimanche
        '
        Me.cbDimanche.AutoSize = True
        Me.cbDimanche.Location = New System.Drawing.Point(6, 66)
        Me.cbDimanche.Name = "cbDimanche"
        Me.cbDimanche.Size = New System.Drawing.Size(74, 17)
        Me.cbDimanche.TabIndex = 6
        Me.cbDimanche.Text = "Dimanche"
        Me.cbDimanche.UseVisualStyleBackColor = True
        '
        'cbSamedi
        '
        Me.cbSamedi.AutoSize = True
        Me.cbSamedi.Location = New System.Drawing.Point(137, 42)
        Me.cbSamedi.Name = "cbSamedi"
        Me.cbSamedi.Size = New System.Drawing.Size(61, 17)
        Me.cbSamedi.TabIndex = 5
        Me.cbSamedi.Text = "Samedi"
        Me.cbSamedi.UseVisualStyleBackColor = True
        '
        'cbVendredi
        '
        Me.cbVendredi.AutoSize = True
        Me.cbVendredi.Location = New System.Drawing.Point(63, 43)
        Me.cbVendredi.Name = "cbVendredi"
        Me.cbVendredi.Size = New System.Drawing.Size(68, 17)
        Me.cbVendredi.TabIndex = 4
        Me.cbVendredi.Text = "Vendredi"
        Me.cbVendredi.UseVisualStyleBackColor = True
        '
        'cbJeudi
        '
        Me.cbJeudi.AutoSize = True
        Me.cbJeudi.Location = New System.Drawing.Point(6, 43)
        Me.cbJeudi.Name = "cbJeudi"
        Me.cbJeudi.Size = New System.Drawing.Size(51, 17)
        Me.cbJeudi.TabIndex = 3
        Me.cbJeudi.Text = "Jeudi"
        Me.cbJeudi.UseVisualStyleBackColor = True
        '
        'cbMercredi
        '
        Me.cbMercredi.AutoSize = True
        Me.cbMercredi.Location = New System.Drawing.Point(122, 19)
        Me.cbMercredi.Name = "cbMercredi"
        Me.cbMercredi.Size = New System.Drawing.Size(67, 17)
        Me.cbMercredi.TabIndex = 2
        Me.cbMercredi.Text = "Mercredi"
        Me.cbMercredi.UseVisualStyleBackColor = True
        '
        'cbMardi
        '
        Me.cbMardi.AutoSize = True
        Me.cbMardi.Location = New System.Drawing.Point(64, 20)
        Me.cbMardi.Name = "cbMardi"
        Me.cbMardi.Size = New System.Drawing.Size(52, 17)
        Me.cbMardi.TabIndex = 1
        Me.cbMardi.Text = "Mardi"
        Me.cbMardi.UseVisualStyleBackColor = True
        '
        'cbLundi
        '
        Me.cbLundi.AutoSize = True
        Me.cbLundi.Location = New System.Drawing.Point(6, 20)
        Me.cbLundi.Name = "cbLundi"
        Me.cbLundi.Size = New System.Drawing.Size(52, 17)
        Me.cbLundi.TabIndex = 0
        Me.cbLundi.Text = "Lundi"
        Me.cbLundi.UseVisualStyleBackColor = True
        '
        'tbTasksName
        '
        Me.tbTasksName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTasksName.Location = New System.Drawing.Point(100, 13)
        Me.tbTasksName.Name = "tbTasksName"
        Me.tbTasksName.Size = New System.Drawing.Size(551, 20)
        Me.tbTasksName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 13)
        Me.Label2.TabIndex = 99
        Me.Label2.Text = "Nom de la tâche :"
        '
        'gbExport
        '
        Me.gbExport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbExport.Controls.Add(Me.cbCnxType)
        Me.gbExport.Controls.Add(Me.lCnxType)
        Me.gbExport.Controls.Add(Me.TabControl2)
        Me.gbExport.Controls.Add(Me.cbDatabase)
        Me.gbExport.Controls.Add(Me.Label16)
        Me.gbExport.Controls.Add(Me.tbExportName)
        Me.gbExport.Controls.Add(Me.Label1)
        Me.gbExport.Location = New System.Drawing.Point(347, 24)
        Me.gbExport.Name = "gbExport"
        Me.gbExport.Size = New System.Drawing.Size(658, 630)
        Me.gbExport.TabIndex = 109
        Me.gbExport.TabStop = False
        Me.gbExport.Text = "Export"
        Me.gbExport.Visible = False
        '
        'cbCnxType
        '
        Me.cbCnxType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCnxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCnxType.Enabled = False
        Me.cbCnxType.FormattingEnabled = True
        Me.cbCnxType.Items.AddRange(New Object() {"Principale", "De lecture déportée"})
        Me.cbCnxType.Location = New System.Drawing.Point(421, 37)
        Me.cbCnxType.Name = "cbCnxType"
        Me.cbCnxType.Size = New System.Drawing.Size(230, 21)
        Me.cbCnxType.TabIndex = 110
        '
        'lCnxType
        '
        Me.lCnxType.AutoSize = True
        Me.lCnxType.Enabled = False
        Me.lCnxType.Location = New System.Drawing.Point(269, 41)
        Me.lCnxType.Name = "lCnxType"
        Me.lCnxType.Size = New System.Drawing.Size(154, 13)
        Me.lCnxType.TabIndex = 111
        Me.lCnxType.Text = "Le fichier utilisera la connexion "
        '
        'TabControl2
        '
        Me.TabControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Controls.Add(Me.TabPage8)
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage2)
        Me.TabControl2.Controls.Add(Me.TabPage1)
        Me.TabControl2.ImageList = Me.ImageList2
        Me.TabControl2.Location = New System.Drawing.Point(6, 64)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(646, 560)
        Me.TabControl2.TabIndex = 102
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label17)
        Me.TabPage4.Controls.Add(Me.cbIfRow)
        Me.TabPage4.Controls.Add(Me.GroupBox6)
        Me.TabPage4.ImageIndex = 0
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(638, 533)
        Me.TabPage4.TabIndex = 0
        Me.TabPage4.Text = "Paramètres RPT"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(7, 220)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(0, 13)
        Me.Label17.TabIndex = 11
        '
        'cbIfRow
        '
        Me.cbIfRow.AutoSize = True
        Me.cbIfRow.Location = New System.Drawing.Point(3, 7)
        Me.cbIfRow.Name = "cbIfRow"
        Me.cbIfRow.Size = New System.Drawing.Size(282, 17)
        Me.cbIfRow.TabIndex = 10
        Me.cbIfRow.Text = "Ne pas exporter le fichier s'il n'y a pas d'enregistrement"
        Me.cbIfRow.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.Controls.Add(Me.cbParamSQL)
        Me.GroupBox6.Controls.Add(Me.dgvParams)
        Me.GroupBox6.Controls.Add(Me.GroupBox4)
        Me.GroupBox6.Location = New System.Drawing.Point(3, 30)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(629, 486)
        Me.GroupBox6.TabIndex = 9
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Paramètres du RPT"
        '
        'cbParamSQL
        '
        Me.cbParamSQL.AutoSize = True
        Me.cbParamSQL.Location = New System.Drawing.Point(7, 196)
        Me.cbParamSQL.Name = "cbParamSQL"
        Me.cbParamSQL.Size = New System.Drawing.Size(253, 17)
        Me.cbParamSQL.TabIndex = 13
        Me.cbParamSQL.Text = "Renseigner les paramètres par une requête SQL"
        Me.cbParamSQL.UseVisualStyleBackColor = True
        '
        'dgvParams
        '
        Me.dgvParams.AllowUserToAddRows = False
        Me.dgvParams.AllowUserToDeleteRows = False
        Me.dgvParams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvParams.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvParams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvParams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvParams.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgvParams.Location = New System.Drawing.Point(7, 20)
        Me.dgvParams.Name = "dgvParams"
        Me.dgvParams.Size = New System.Drawing.Size(616, 165)
        Me.dgvParams.TabIndex = 0
        '
        'Column1
        '
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Silver
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle3
        Me.Column1.Frozen = True
        Me.Column1.HeaderText = "Paramètre"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column2
        '
        Me.Column2.HeaderText = "Valeur(s) du paramètre"
        Me.Column2.Name = "Column2"
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.tbParamsSQL)
        Me.GroupBox4.Location = New System.Drawing.Point(7, 214)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(616, 266)
        Me.GroupBox4.TabIndex = 12
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Paramètres via une requête SQL"
        '
        'tbParamsSQL
        '
        Me.tbParamsSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbParamsSQL.Enabled = False
        Me.tbParamsSQL.Location = New System.Drawing.Point(6, 19)
        Me.tbParamsSQL.Multiline = True
        Me.tbParamsSQL.Name = "tbParamsSQL"
        Me.tbParamsSQL.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbParamsSQL.Size = New System.Drawing.Size(604, 241)
        Me.tbParamsSQL.TabIndex = 3
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.dgvUsersSAP)
        Me.TabPage8.ImageIndex = 1
        Me.TabPage8.Location = New System.Drawing.Point(4, 23)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(638, 533)
        Me.TabPage8.TabIndex = 4
        Me.TabPage8.Text = "Utilisateurs SAP"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'dgvUsersSAP
        '
        Me.dgvUsersSAP.AllowUserToAddRows = False
        Me.dgvUsersSAP.AllowUserToDeleteRows = False
        Me.dgvUsersSAP.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvUsersSAP.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.dgvUsersSAP.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsersSAP.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.email_cc, Me.email_cci})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvUsersSAP.DefaultCellStyle = DataGridViewCellStyle14
        Me.dgvUsersSAP.Location = New System.Drawing.Point(4, 4)
        Me.dgvUsersSAP.Name = "dgvUsersSAP"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvUsersSAP.RowHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.dgvUsersSAP.Size = New System.Drawing.Size(631, 526)
        Me.dgvUsersSAP.TabIndex = 0
        '
        'Column3
        '
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.Silver
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle7
        Me.Column3.Frozen = True
        Me.Column3.HeaderText = "Utilisateur"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column4
        '
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.Silver
        Me.Column4.DefaultCellStyle = DataGridViewCellStyle8
        Me.Column4.Frozen = True
        Me.Column4.HeaderText = "E-mail"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column5
        '
        Me.Column5.HeaderText = "Interne"
        Me.Column5.Name = "Column5"
        '
        'Column6
        '
        Me.Column6.HeaderText = "To"
        Me.Column6.Name = "Column6"
        '
        'email_cc
        '
        Me.email_cc.HeaderText = "CC"
        Me.email_cc.Name = "email_cc"
        Me.email_cc.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.email_cc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'email_cci
        '
        Me.email_cci.HeaderText = "CCi"
        Me.email_cci.Name = "email_cci"
        Me.email_cci.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.email_cci.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.cbBodyEncodingHTML)
        Me.TabPage5.Controls.Add(Me.cbForceBodyHTML)
        Me.TabPage5.Controls.Add(Me.tbMailExp)
        Me.TabPage5.Controls.Add(Me.Label18)
        Me.TabPage5.Controls.Add(Me.tbMailBody)
        Me.TabPage5.Controls.Add(Me.Label10)
        Me.TabPage5.Controls.Add(Me.tbMailSubject)
        Me.TabPage5.Controls.Add(Me.Label9)
        Me.TabPage5.Controls.Add(Me.GroupBox2)
        Me.TabPage5.ImageIndex = 2
        Me.TabPage5.Location = New System.Drawing.Point(4, 23)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(638, 533)
        Me.TabPage5.TabIndex = 1
        Me.TabPage5.Text = "Emails"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'cbBodyEncodingHTML
        '
        Me.cbBodyEncodingHTML.AutoSize = True
        Me.cbBodyEncodingHTML.Location = New System.Drawing.Point(383, 313)
        Me.cbBodyEncodingHTML.Name = "cbBodyEncodingHTML"
        Me.cbBodyEncodingHTML.Size = New System.Drawing.Size(151, 17)
        Me.cbBodyEncodingHTML.TabIndex = 16
        Me.cbBodyEncodingHTML.Text = "Encoder le texte en HTML"
        Me.cbBodyEncodingHTML.UseVisualStyleBackColor = True
        '
        'cbForceBodyHTML
        '
        Me.cbForceBodyHTML.AutoSize = True
        Me.cbForceBodyHTML.Location = New System.Drawing.Point(291, 313)
        Me.cbForceBodyHTML.Name = "cbForceBodyHTML"
        Me.cbForceBodyHTML.Size = New System.Drawing.Size(86, 17)
        Me.cbForceBodyHTML.TabIndex = 15
        Me.cbForceBodyHTML.Text = "Mode HTML"
        Me.cbForceBodyHTML.UseVisualStyleBackColor = True
        '
        'tbMailExp
        '
        Me.tbMailExp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbMailExp.Location = New System.Drawing.Point(96, 267)
        Me.tbMailExp.Name = "tbMailExp"
        Me.tbMailExp.Size = New System.Drawing.Size(536, 20)
        Me.tbMailExp.TabIndex = 4
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(7, 267)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(84, 13)
        Me.Label18.TabIndex = 14
        Me.Label18.Text = "Email expéditeur"
        '
        'tbMailBody
        '
        Me.tbMailBody.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbMailBody.Location = New System.Drawing.Point(6, 336)
        Me.tbMailBody.Multiline = True
        Me.tbMailBody.Name = "tbMailBody"
        Me.tbMailBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbMailBody.Size = New System.Drawing.Size(629, 191)
        Me.tbMailBody.TabIndex = 6
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 320)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(103, 13)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "Corps du message : "
        '
        'tbMailSubject
        '
        Me.tbMailSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbMailSubject.Location = New System.Drawing.Point(52, 294)
        Me.tbMailSubject.Name = "tbMailSubject"
        Me.tbMailSubject.Size = New System.Drawing.Size(580, 20)
        Me.tbMailSubject.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(3, 301)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Sujet : "
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.dgvemail)
        Me.GroupBox2.Controls.Add(Me.cbEmailSQL)
        Me.GroupBox2.Controls.Add(Me.GroupBox5)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.tbEmail)
        Me.GroupBox2.Controls.Add(Me.bAddEmail)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(629, 255)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Emails externes"
        '
        'dgvemail
        '
        Me.dgvemail.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvemail.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.emaillabel, Me.destinataireEmail, Me.destinatairecopie, Me.destinatairecache})
        Me.dgvemail.Location = New System.Drawing.Point(6, 79)
        Me.dgvemail.Name = "dgvemail"
        Me.dgvemail.Size = New System.Drawing.Size(320, 169)
        Me.dgvemail.TabIndex = 15
        '
        'emaillabel
        '
        Me.emaillabel.HeaderText = "E-mail"
        Me.emaillabel.Name = "emaillabel"
        Me.emaillabel.Width = 120
        '
        'destinataireEmail
        '
        Me.destinataireEmail.HeaderText = "To"
        Me.destinataireEmail.Name = "destinataireEmail"
        Me.destinataireEmail.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.destinataireEmail.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.destinataireEmail.Width = 50
        '
        'destinatairecopie
        '
        Me.destinatairecopie.HeaderText = "CC"
        Me.destinatairecopie.Name = "destinatairecopie"
        Me.destinatairecopie.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.destinatairecopie.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.destinatairecopie.Width = 50
        '
        'destinatairecache
        '
        Me.destinatairecache.HeaderText = "CCI"
        Me.destinatairecache.Name = "destinatairecache"
        Me.destinatairecache.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.destinatairecache.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.destinatairecache.Width = 50
        '
        'cbEmailSQL
        '
        Me.cbEmailSQL.AutoSize = True
        Me.cbEmailSQL.Location = New System.Drawing.Point(377, 15)
        Me.cbEmailSQL.Name = "cbEmailSQL"
        Me.cbEmailSQL.Size = New System.Drawing.Size(206, 17)
        Me.cbEmailSQL.TabIndex = 14
        Me.cbEmailSQL.Text = "Définir les emails par une requête SQL"
        Me.cbEmailSQL.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.tbEmailsSQL)
        Me.GroupBox5.Location = New System.Drawing.Point(353, 38)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(270, 210)
        Me.GroupBox5.TabIndex = 13
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Paramètres via une requête SQL"
        '
        'tbEmailsSQL
        '
        Me.tbEmailsSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbEmailsSQL.Enabled = False
        Me.tbEmailsSQL.Location = New System.Drawing.Point(7, 19)
        Me.tbEmailsSQL.Multiline = True
        Me.tbEmailsSQL.Name = "tbEmailsSQL"
        Me.tbEmailsSQL.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbEmailsSQL.Size = New System.Drawing.Size(257, 185)
        Me.tbEmailsSQL.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 30)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Email"
        '
        'tbEmail
        '
        Me.tbEmail.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.tbEmail.Location = New System.Drawing.Point(50, 27)
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(276, 20)
        Me.tbEmail.TabIndex = 2
        '
        'bAddEmail
        '
        Me.bAddEmail.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.bAddEmail.Location = New System.Drawing.Point(107, 50)
        Me.bAddEmail.Name = "bAddEmail"
        Me.bAddEmail.Size = New System.Drawing.Size(64, 23)
        Me.bAddEmail.TabIndex = 1
        Me.bAddEmail.Text = "Ajouter"
        Me.bAddEmail.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.gbSupHTML)
        Me.TabPage6.Controls.Add(Me.tbFicName)
        Me.TabPage6.Controls.Add(Me.Label13)
        Me.TabPage6.Controls.Add(Me.bParFic)
        Me.TabPage6.Controls.Add(Me.tbFicPath)
        Me.TabPage6.Controls.Add(Me.Label15)
        Me.TabPage6.Controls.Add(Me.rbHTML)
        Me.TabPage6.Controls.Add(Me.rbRTF)
        Me.TabPage6.Controls.Add(Me.rbExcel)
        Me.TabPage6.Controls.Add(Me.rbWord)
        Me.TabPage6.Controls.Add(Me.rbPDF)
        Me.TabPage6.ImageIndex = 3
        Me.TabPage6.Location = New System.Drawing.Point(4, 23)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(638, 533)
        Me.TabPage6.TabIndex = 2
        Me.TabPage6.Text = "Exports"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'gbSupHTML
        '
        Me.gbSupHTML.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSupHTML.Controls.Add(Me.tbHTML_URL)
        Me.gbSupHTML.Controls.Add(Me.Label11)
        Me.gbSupHTML.Controls.Add(Me.lRefresh1)
        Me.gbSupHTML.Controls.Add(Me.lRefresh2)
        Me.gbSupHTML.Controls.Add(Me.mtbRefreshHTML)
        Me.gbSupHTML.Location = New System.Drawing.Point(6, 196)
        Me.gbSupHTML.Name = "gbSupHTML"
        Me.gbSupHTML.Size = New System.Drawing.Size(629, 73)
        Me.gbSupHTML.TabIndex = 21
        Me.gbSupHTML.TabStop = False
        Me.gbSupHTML.Text = "Suppléments HTML"
        Me.gbSupHTML.Visible = False
        '
        'tbHTML_URL
        '
        Me.tbHTML_URL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbHTML_URL.Location = New System.Drawing.Point(126, 39)
        Me.tbHTML_URL.Name = "tbHTML_URL"
        Me.tbHTML_URL.Size = New System.Drawing.Size(497, 20)
        Me.tbHTML_URL.TabIndex = 22
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 42)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(119, 13)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "URL suivante (option) : "
        '
        'lRefresh1
        '
        Me.lRefresh1.AutoSize = True
        Me.lRefresh1.Location = New System.Drawing.Point(6, 16)
        Me.lRefresh1.Name = "lRefresh1"
        Me.lRefresh1.Size = New System.Drawing.Size(167, 13)
        Me.lRefresh1.TabIndex = 17
        Me.lRefresh1.Text = "Rafraichissement HTML toute les "
        '
        'lRefresh2
        '
        Me.lRefresh2.AutoSize = True
        Me.lRefresh2.Location = New System.Drawing.Point(218, 16)
        Me.lRefresh2.Name = "lRefresh2"
        Me.lRefresh2.Size = New System.Drawing.Size(53, 13)
        Me.lRefresh2.TabIndex = 20
        Me.lRefresh2.Text = "secondes"
        '
        'mtbRefreshHTML
        '
        Me.mtbRefreshHTML.Location = New System.Drawing.Point(173, 13)
        Me.mtbRefreshHTML.Mask = "99999"
        Me.mtbRefreshHTML.Name = "mtbRefreshHTML"
        Me.mtbRefreshHTML.Size = New System.Drawing.Size(42, 20)
        Me.mtbRefreshHTML.TabIndex = 19
        '
        'tbFicName
        '
        Me.tbFicName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbFicName.Location = New System.Drawing.Point(126, 170)
        Me.tbFicName.Name = "tbFicName"
        Me.tbFicName.Size = New System.Drawing.Size(509, 20)
        Me.tbFicName.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(3, 173)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(117, 13)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "Nom du fichier généré :"
        '
        'bParFic
        '
        Me.bParFic.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bParFic.Location = New System.Drawing.Point(608, 144)
        Me.bParFic.Name = "bParFic"
        Me.bParFic.Size = New System.Drawing.Size(27, 20)
        Me.bParFic.TabIndex = 2
        Me.bParFic.Text = "..."
        Me.bParFic.UseVisualStyleBackColor = True
        '
        'tbFicPath
        '
        Me.tbFicPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbFicPath.Location = New System.Drawing.Point(185, 144)
        Me.tbFicPath.Name = "tbFicPath"
        Me.tbFicPath.Size = New System.Drawing.Size(417, 20)
        Me.tbFicPath.TabIndex = 1
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(3, 147)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(176, 13)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = "Emplacement des fichiers exportés :"
        '
        'rbHTML
        '
        Me.rbHTML.AutoSize = True
        Me.rbHTML.Location = New System.Drawing.Point(3, 95)
        Me.rbHTML.Name = "rbHTML"
        Me.rbHTML.Size = New System.Drawing.Size(55, 17)
        Me.rbHTML.TabIndex = 4
        Me.rbHTML.Text = "HTML"
        Me.rbHTML.UseVisualStyleBackColor = True
        '
        'rbRTF
        '
        Me.rbRTF.AutoSize = True
        Me.rbRTF.Location = New System.Drawing.Point(3, 72)
        Me.rbRTF.Name = "rbRTF"
        Me.rbRTF.Size = New System.Drawing.Size(46, 17)
        Me.rbRTF.TabIndex = 3
        Me.rbRTF.Text = "RTF"
        Me.rbRTF.UseVisualStyleBackColor = True
        '
        'rbExcel
        '
        Me.rbExcel.AutoSize = True
        Me.rbExcel.Location = New System.Drawing.Point(3, 49)
        Me.rbExcel.Name = "rbExcel"
        Me.rbExcel.Size = New System.Drawing.Size(97, 17)
        Me.rbExcel.TabIndex = 2
        Me.rbExcel.Text = "Microsoft Excel"
        Me.rbExcel.UseVisualStyleBackColor = True
        '
        'rbWord
        '
        Me.rbWord.AutoSize = True
        Me.rbWord.Location = New System.Drawing.Point(3, 26)
        Me.rbWord.Name = "rbWord"
        Me.rbWord.Size = New System.Drawing.Size(97, 17)
        Me.rbWord.TabIndex = 1
        Me.rbWord.Text = "Microsoft Word"
        Me.rbWord.UseVisualStyleBackColor = True
        '
        'rbPDF
        '
        Me.rbPDF.AutoSize = True
        Me.rbPDF.Checked = True
        Me.rbPDF.Location = New System.Drawing.Point(3, 3)
        Me.rbPDF.Name = "rbPDF"
        Me.rbPDF.Size = New System.Drawing.Size(46, 17)
        Me.rbPDF.TabIndex = 0
        Me.rbPDF.TabStop = True
        Me.rbPDF.Text = "PDF"
        Me.rbPDF.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.cbPrint)
        Me.TabPage7.Controls.Add(Me.Label14)
        Me.TabPage7.Controls.Add(Me.Label31)
        Me.TabPage7.Controls.Add(Me.mtbNbPrint)
        Me.TabPage7.Controls.Add(Me.Label30)
        Me.TabPage7.Controls.Add(Me.cbPrinter)
        Me.TabPage7.ImageIndex = 4
        Me.TabPage7.Location = New System.Drawing.Point(4, 23)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(638, 533)
        Me.TabPage7.TabIndex = 3
        Me.TabPage7.Text = "Impressions"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'cbPrint
        '
        Me.cbPrint.AutoSize = True
        Me.cbPrint.Location = New System.Drawing.Point(5, 17)
        Me.cbPrint.Name = "cbPrint"
        Me.cbPrint.Size = New System.Drawing.Size(101, 17)
        Me.cbPrint.TabIndex = 2018
        Me.cbPrint.Text = "Imprimer l'export"
        Me.cbPrint.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(23, 42)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(187, 13)
        Me.Label14.TabIndex = 2017
        Me.Label14.Text = "Imprimer le document sur l'imprimante :"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(239, 69)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(62, 13)
        Me.Label31.TabIndex = 2016
        Me.Label31.Text = "exemplaires"
        '
        'mtbNbPrint
        '
        Me.mtbNbPrint.Enabled = False
        Me.mtbNbPrint.Location = New System.Drawing.Point(216, 66)
        Me.mtbNbPrint.Mask = "9"
        Me.mtbNbPrint.Name = "mtbNbPrint"
        Me.mtbNbPrint.Size = New System.Drawing.Size(17, 20)
        Me.mtbNbPrint.TabIndex = 5
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(191, 69)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(19, 13)
        Me.Label30.TabIndex = 2014
        Me.Label30.Text = "en"
        '
        'cbPrinter
        '
        Me.cbPrinter.Enabled = False
        Me.cbPrinter.FormattingEnabled = True
        Me.cbPrinter.Location = New System.Drawing.Point(216, 39)
        Me.cbPrinter.Name = "cbPrinter"
        Me.cbPrinter.Size = New System.Drawing.Size(310, 21)
        Me.cbPrinter.TabIndex = 4
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.gbAttachmentsSQL)
        Me.TabPage2.Controls.Add(Me.cbAttachmentsSQL)
        Me.TabPage2.Controls.Add(Me.gbAttachmentsManual)
        Me.TabPage2.ImageIndex = 6
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(638, 533)
        Me.TabPage2.TabIndex = 6
        Me.TabPage2.Text = "Pièces jointes"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'gbAttachmentsSQL
        '
        Me.gbAttachmentsSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbAttachmentsSQL.Controls.Add(Me.tbAttachmentsSQL)
        Me.gbAttachmentsSQL.Enabled = False
        Me.gbAttachmentsSQL.Location = New System.Drawing.Point(6, 261)
        Me.gbAttachmentsSQL.Name = "gbAttachmentsSQL"
        Me.gbAttachmentsSQL.Size = New System.Drawing.Size(626, 266)
        Me.gbAttachmentsSQL.TabIndex = 124
        Me.gbAttachmentsSQL.TabStop = False
        Me.gbAttachmentsSQL.Text = "Pièces jointes via une requête SQL"
        '
        'tbAttachmentsSQL
        '
        Me.tbAttachmentsSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbAttachmentsSQL.Location = New System.Drawing.Point(6, 19)
        Me.tbAttachmentsSQL.Multiline = True
        Me.tbAttachmentsSQL.Name = "tbAttachmentsSQL"
        Me.tbAttachmentsSQL.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbAttachmentsSQL.Size = New System.Drawing.Size(614, 241)
        Me.tbAttachmentsSQL.TabIndex = 3
        '
        'cbAttachmentsSQL
        '
        Me.cbAttachmentsSQL.AutoSize = True
        Me.cbAttachmentsSQL.Location = New System.Drawing.Point(6, 238)
        Me.cbAttachmentsSQL.Name = "cbAttachmentsSQL"
        Me.cbAttachmentsSQL.Size = New System.Drawing.Size(585, 17)
        Me.cbAttachmentsSQL.TabIndex = 123
        Me.cbAttachmentsSQL.Text = "Renseigner les pièces jointes par une requête SQL. Le résultat doit contenir seule" & _
            "ment les chemins absolus des fichiers"
        Me.cbAttachmentsSQL.UseVisualStyleBackColor = True
        '
        'gbAttachmentsManual
        '
        Me.gbAttachmentsManual.Controls.Add(Me.lvExpAttachment)
        Me.gbAttachmentsManual.Controls.Add(Me.bAttachmentsConsult)
        Me.gbAttachmentsManual.Controls.Add(Me.bAttachmentDel)
        Me.gbAttachmentsManual.Controls.Add(Me.bAttachmentAdd)
        Me.gbAttachmentsManual.Location = New System.Drawing.Point(6, 6)
        Me.gbAttachmentsManual.Name = "gbAttachmentsManual"
        Me.gbAttachmentsManual.Size = New System.Drawing.Size(626, 224)
        Me.gbAttachmentsManual.TabIndex = 122
        Me.gbAttachmentsManual.TabStop = False
        Me.gbAttachmentsManual.Text = "Pièces jointes manuelles"
        '
        'lvExpAttachment
        '
        Me.lvExpAttachment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvExpAttachment.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.File, Me.Path, Me.AttachmentDate})
        Me.lvExpAttachment.FullRowSelect = True
        Me.lvExpAttachment.HideSelection = False
        Me.lvExpAttachment.Location = New System.Drawing.Point(6, 17)
        Me.lvExpAttachment.MultiSelect = False
        Me.lvExpAttachment.Name = "lvExpAttachment"
        Me.lvExpAttachment.Size = New System.Drawing.Size(614, 172)
        Me.lvExpAttachment.TabIndex = 121
        Me.lvExpAttachment.UseCompatibleStateImageBehavior = False
        Me.lvExpAttachment.View = System.Windows.Forms.View.Details
        '
        'File
        '
        Me.File.Text = "Fichier"
        Me.File.Width = 107
        '
        'Path
        '
        Me.Path.Text = "Chemin"
        Me.Path.Width = 250
        '
        'AttachmentDate
        '
        Me.AttachmentDate.Text = "Date de la pièce jointe"
        Me.AttachmentDate.Width = 124
        '
        'bAttachmentsConsult
        '
        Me.bAttachmentsConsult.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bAttachmentsConsult.Location = New System.Drawing.Point(518, 195)
        Me.bAttachmentsConsult.Name = "bAttachmentsConsult"
        Me.bAttachmentsConsult.Size = New System.Drawing.Size(102, 23)
        Me.bAttachmentsConsult.TabIndex = 119
        Me.bAttachmentsConsult.Text = "Consulter"
        Me.bAttachmentsConsult.UseVisualStyleBackColor = True
        '
        'bAttachmentDel
        '
        Me.bAttachmentDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bAttachmentDel.Location = New System.Drawing.Point(114, 195)
        Me.bAttachmentDel.Name = "bAttachmentDel"
        Me.bAttachmentDel.Size = New System.Drawing.Size(102, 23)
        Me.bAttachmentDel.TabIndex = 120
        Me.bAttachmentDel.Text = "Supprimer"
        Me.bAttachmentDel.UseVisualStyleBackColor = True
        '
        'bAttachmentAdd
        '
        Me.bAttachmentAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bAttachmentAdd.Location = New System.Drawing.Point(6, 195)
        Me.bAttachmentAdd.Name = "bAttachmentAdd"
        Me.bAttachmentAdd.Size = New System.Drawing.Size(102, 23)
        Me.bAttachmentAdd.TabIndex = 118
        Me.bAttachmentAdd.Text = "Ajouter"
        Me.bAttachmentAdd.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.tbScriptOnError)
        Me.TabPage1.Controls.Add(Me.cbScriptOnError)
        Me.TabPage1.Controls.Add(Me.tbScriptOnSuccess)
        Me.TabPage1.Controls.Add(Me.cbScriptOnSuccess)
        Me.TabPage1.ImageIndex = 5
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(638, 533)
        Me.TabPage1.TabIndex = 5
        Me.TabPage1.Text = "Post-Exports"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'tbScriptOnError
        '
        Me.tbScriptOnError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbScriptOnError.Enabled = False
        Me.tbScriptOnError.Location = New System.Drawing.Point(25, 211)
        Me.tbScriptOnError.Multiline = True
        Me.tbScriptOnError.Name = "tbScriptOnError"
        Me.tbScriptOnError.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbScriptOnError.Size = New System.Drawing.Size(610, 150)
        Me.tbScriptOnError.TabIndex = 3
        '
        'cbScriptOnError
        '
        Me.cbScriptOnError.AutoSize = True
        Me.cbScriptOnError.Location = New System.Drawing.Point(7, 188)
        Me.cbScriptOnError.Name = "cbScriptOnError"
        Me.cbScriptOnError.Size = New System.Drawing.Size(275, 17)
        Me.cbScriptOnError.TabIndex = 2
        Me.cbScriptOnError.Text = "Exécution d'une requête SQL après l'export en erreur"
        Me.cbScriptOnError.UseVisualStyleBackColor = True
        '
        'tbScriptOnSuccess
        '
        Me.tbScriptOnSuccess.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbScriptOnSuccess.Enabled = False
        Me.tbScriptOnSuccess.Location = New System.Drawing.Point(25, 30)
        Me.tbScriptOnSuccess.Multiline = True
        Me.tbScriptOnSuccess.Name = "tbScriptOnSuccess"
        Me.tbScriptOnSuccess.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbScriptOnSuccess.Size = New System.Drawing.Size(610, 150)
        Me.tbScriptOnSuccess.TabIndex = 1
        '
        'cbScriptOnSuccess
        '
        Me.cbScriptOnSuccess.AutoSize = True
        Me.cbScriptOnSuccess.Location = New System.Drawing.Point(7, 7)
        Me.cbScriptOnSuccess.Name = "cbScriptOnSuccess"
        Me.cbScriptOnSuccess.Size = New System.Drawing.Size(282, 17)
        Me.cbScriptOnSuccess.TabIndex = 0
        Me.cbScriptOnSuccess.Text = "Exécution d'une requête SQL après l'export en succès"
        Me.cbScriptOnSuccess.UseVisualStyleBackColor = True
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Red
        Me.ImageList2.Images.SetKeyName(0, "CrystalReport.png")
        Me.ImageList2.Images.SetKeyName(1, "48px-Crystal_Clear_app_Community_Help.png")
        Me.ImageList2.Images.SetKeyName(2, "48px-Crystal_Clear_app_xfmail.png")
        Me.ImageList2.Images.SetKeyName(3, "48px-Crystal_Clear_mimetype_kmultiple.png")
        Me.ImageList2.Images.SetKeyName(4, "48px-Crystal_Clear_app_kjobviewer.png")
        Me.ImageList2.Images.SetKeyName(5, "48px-Crystal_Clear_mimetype_binary.png")
        Me.ImageList2.Images.SetKeyName(6, "piece-jointe-icone-7940-16.png")
        '
        'cbDatabase
        '
        Me.cbDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDatabase.FormattingEnabled = True
        Me.cbDatabase.Location = New System.Drawing.Point(359, 11)
        Me.cbDatabase.Name = "cbDatabase"
        Me.cbDatabase.Size = New System.Drawing.Size(292, 21)
        Me.cbDatabase.TabIndex = 2
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(269, 15)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(92, 13)
        Me.Label16.TabIndex = 109
        Me.Label16.Text = "Sur la connexion :"
        '
        'tbExportName
        '
        Me.tbExportName.Location = New System.Drawing.Point(95, 12)
        Me.tbExportName.Name = "tbExportName"
        Me.tbExportName.Size = New System.Drawing.Size(161, 20)
        Me.tbExportName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 107
        Me.Label1.Text = "Nom de l'export :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 103
        Me.Label3.Text = "Fichier RPT : "
        '
        'bParRPT
        '
        Me.bParRPT.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bParRPT.Location = New System.Drawing.Point(624, 13)
        Me.bParRPT.Name = "bParRPT"
        Me.bParRPT.Size = New System.Drawing.Size(27, 20)
        Me.bParRPT.TabIndex = 2
        Me.bParRPT.Text = "..."
        Me.bParRPT.UseVisualStyleBackColor = True
        '
        'tbCRFile
        '
        Me.tbCRFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbCRFile.Location = New System.Drawing.Point(84, 13)
        Me.tbCRFile.Name = "tbCRFile"
        Me.tbCRFile.Size = New System.Drawing.Size(534, 20)
        Me.tbCRFile.TabIndex = 1
        '
        'ilCnxBase
        '
        Me.ilCnxBase.ImageStream = CType(resources.GetObject("ilCnxBase.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilCnxBase.TransparentColor = System.Drawing.Color.Transparent
        Me.ilCnxBase.Images.SetKeyName(0, "Boule_verte_16_fg.gif")
        Me.ilCnxBase.Images.SetKeyName(1, "Boule_rouge_16_fg.gif")
        Me.ilCnxBase.Images.SetKeyName(2, "Boule_jaune_16_fg.gif")
        Me.ilCnxBase.Images.SetKeyName(3, "Boule_grise_16_fg.gif")
        '
        'OFD_RPT
        '
        Me.OFD_RPT.FileName = "OpenFileDialog1"
        '
        'bEnr
        '
        Me.bEnr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bEnr.Location = New System.Drawing.Point(254, 332)
        Me.bEnr.Name = "bEnr"
        Me.bEnr.Size = New System.Drawing.Size(87, 40)
        Me.bEnr.TabIndex = 102
        Me.bEnr.Text = "<-- Ajouter"
        Me.bEnr.UseVisualStyleBackColor = True
        '
        'bSup
        '
        Me.bSup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bSup.Location = New System.Drawing.Point(254, 378)
        Me.bSup.Name = "bSup"
        Me.bSup.Size = New System.Drawing.Size(87, 23)
        Me.bSup.TabIndex = 103
        Me.bSup.Text = "Supprimer"
        Me.bSup.UseVisualStyleBackColor = True
        '
        'bDup
        '
        Me.bDup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bDup.Location = New System.Drawing.Point(254, 407)
        Me.bDup.Name = "bDup"
        Me.bDup.Size = New System.Drawing.Size(87, 23)
        Me.bDup.TabIndex = 104
        Me.bDup.Text = "Dupliquer"
        Me.bDup.UseVisualStyleBackColor = True
        '
        'bExe
        '
        Me.bExe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bExe.Location = New System.Drawing.Point(254, 436)
        Me.bExe.Name = "bExe"
        Me.bExe.Size = New System.Drawing.Size(87, 23)
        Me.bExe.TabIndex = 105
        Me.bExe.Text = "Exécuter"
        Me.bExe.UseVisualStyleBackColor = True
        '
        'tvTache
        '
        Me.tvTache.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvTache.HideSelection = False
        Me.tvTache.ImageIndex = 0
        Me.tvTache.ImageList = Me.ImageList1
        Me.tvTache.Location = New System.Drawing.Point(7, 27)
        Me.tvTache.Name = "tvTache"
        Me.tvTache.SelectedImageIndex = 0
        Me.tvTache.ShowNodeToolTips = True
        Me.tvTache.Size = New System.Drawing.Size(241, 523)
        Me.tvTache.TabIndex = 106
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "48px-Crystal_Clear_app_kwrite.png")
        Me.ImageList1.Images.SetKeyName(1, "48px-Crystal_Clear_app_date.png")
        Me.ImageList1.Images.SetKeyName(2, "CrystalReport.bmp")
        Me.ImageList1.Images.SetKeyName(3, "48px-Crystal_Clear_app_email.png")
        Me.ImageList1.Images.SetKeyName(4, "48px-Crystal_Clear_app_clock.png")
        '
        'gbTache
        '
        Me.gbTache.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbTache.Controls.Add(Me.mtbTimeOut)
        Me.gbTache.Controls.Add(Me.Label12)
        Me.gbTache.Controls.Add(Me.tbTasksName)
        Me.gbTache.Controls.Add(Me.Label2)
        Me.gbTache.Location = New System.Drawing.Point(347, 24)
        Me.gbTache.Name = "gbTache"
        Me.gbTache.Size = New System.Drawing.Size(657, 76)
        Me.gbTache.TabIndex = 107
        Me.gbTache.TabStop = False
        Me.gbTache.Text = "Tâche"
        '
        'mtbTimeOut
        '
        Me.mtbTimeOut.Location = New System.Drawing.Point(239, 38)
        Me.mtbTimeOut.Mask = "99999"
        Me.mtbTimeOut.Name = "mtbTimeOut"
        Me.mtbTimeOut.Size = New System.Drawing.Size(37, 20)
        Me.mtbTimeOut.TabIndex = 102
        Me.mtbTimeOut.ValidatingType = GetType(Integer)
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 41)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(227, 13)
        Me.Label12.TabIndex = 100
        Me.Label12.Text = "Durée du TimeOut d'éxécution (en secondes) :"
        '
        'bNewFichier
        '
        Me.bNewFichier.Enabled = False
        Me.bNewFichier.Location = New System.Drawing.Point(254, 196)
        Me.bNewFichier.Name = "bNewFichier"
        Me.bNewFichier.Size = New System.Drawing.Size(87, 39)
        Me.bNewFichier.TabIndex = 114
        Me.bNewFichier.Text = "Nouveau fichier"
        Me.bNewFichier.UseVisualStyleBackColor = True
        '
        'bNewPlanif
        '
        Me.bNewPlanif.Enabled = False
        Me.bNewPlanif.Location = New System.Drawing.Point(254, 151)
        Me.bNewPlanif.Name = "bNewPlanif"
        Me.bNewPlanif.Size = New System.Drawing.Size(87, 39)
        Me.bNewPlanif.TabIndex = 113
        Me.bNewPlanif.Text = "Nouvelle planification"
        Me.bNewPlanif.UseVisualStyleBackColor = True
        '
        'bNewTache
        '
        Me.bNewTache.Location = New System.Drawing.Point(254, 122)
        Me.bNewTache.Name = "bNewTache"
        Me.bNewTache.Size = New System.Drawing.Size(87, 23)
        Me.bNewTache.TabIndex = 112
        Me.bNewTache.Text = "Nouvelle tâche"
        Me.bNewTache.UseVisualStyleBackColor = True
        '
        'gbFile
        '
        Me.gbFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbFile.Controls.Add(Me.Label3)
        Me.gbFile.Controls.Add(Me.tbCRFile)
        Me.gbFile.Controls.Add(Me.bParRPT)
        Me.gbFile.Location = New System.Drawing.Point(347, 347)
        Me.gbFile.Name = "gbFile"
        Me.gbFile.Size = New System.Drawing.Size(657, 84)
        Me.gbFile.TabIndex = 108
        Me.gbFile.TabStop = False
        Me.gbFile.Text = "Fichier RPT"
        Me.gbFile.Visible = False
        '
        'bNewExport
        '
        Me.bNewExport.Enabled = False
        Me.bNewExport.Location = New System.Drawing.Point(254, 241)
        Me.bNewExport.Name = "bNewExport"
        Me.bNewExport.Size = New System.Drawing.Size(87, 23)
        Me.bNewExport.TabIndex = 106
        Me.bNewExport.Text = "Nouvel export"
        Me.bNewExport.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'tvTacheWait
        '
        Me.tvTacheWait.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvTacheWait.HideSelection = False
        Me.tvTacheWait.ImageIndex = 0
        Me.tvTacheWait.ImageList = Me.ImageList1
        Me.tvTacheWait.Location = New System.Drawing.Point(7, 27)
        Me.tvTacheWait.Name = "tvTacheWait"
        wait.ImageIndex = 4
        wait.Name = "wait"
        wait.Text = "Chargement en cours"
        Me.tvTacheWait.Nodes.AddRange(New System.Windows.Forms.TreeNode() {wait})
        Me.tvTacheWait.SelectedImageIndex = 4
        Me.tvTacheWait.ShowNodeToolTips = True
        Me.tvTacheWait.Size = New System.Drawing.Size(241, 523)
        Me.tvTacheWait.TabIndex = 116
        Me.tvTacheWait.Visible = False
        '
        'OFD_Attachments
        '
        Me.OFD_Attachments.FileName = "OpenFileDialog1"
        '
        'frmPlanif
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1014, 661)
        Me.Controls.Add(Me.bExeAll)
        Me.Controls.Add(Me.bNewExport)
        Me.Controls.Add(Me.bNewFichier)
        Me.Controls.Add(Me.bNewPlanif)
        Me.Controls.Add(Me.bExe)
        Me.Controls.Add(Me.bNewTache)
        Me.Controls.Add(Me.bEnr)
        Me.Controls.Add(Me.bDup)
        Me.Controls.Add(Me.bSup)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.tvTache)
        Me.Controls.Add(Me.tvTacheWait)
        Me.Controls.Add(Me.gbExport)
        Me.Controls.Add(Me.gbTache)
        Me.Controls.Add(Me.gbPlanif)
        Me.Controls.Add(Me.gbFile)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPlanif"
        Me.Text = "Planificateur d'états Crystal Report"
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        CType(Me.StatutService, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.gbPlanif.ResumeLayout(False)
        Me.gbPlanif.PerformLayout()
        CType(Me.dgvSeq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbJours.ResumeLayout(False)
        Me.gbJours.PerformLayout()
        Me.gbExport.ResumeLayout(False)
        Me.gbExport.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.dgvParams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        CType(Me.dgvUsersSAP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.dgvemail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.gbSupHTML.ResumeLayout(False)
        Me.gbSupHTML.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.gbAttachmentsSQL.ResumeLayout(False)
        Me.gbAttachmentsSQL.PerformLayout()
        Me.gbAttachmentsManual.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.gbTache.ResumeLayout(False)
        Me.gbTache.PerformLayout()
        Me.gbFile.ResumeLayout(False)
        Me.gbFile.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
