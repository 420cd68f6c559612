<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.rtbStep1 = New System.Windows.Forms.RichTextBox()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.rtbStep7 = New System.Windows.Forms.RichTextBox()
        Me.rtbStep6 = New System.Windows.Forms.RichTextBox()
        Me.rtbStep5 = New System.Windows.Forms.RichTextBox()
        Me.rtbStep4 = New System.Windows.Forms.RichTextBox()
        Me.rtbStep3 = New System.Windows.Forms.RichTextBox()
        Me.rtbStep2 = New System.Windows.Forms.RichTextBox()
        Me.tabcSteps = New System.Windows.Forms.TabControl()
        Me.Step1 = New System.Windows.Forms.TabPage()
        Me.cbS1LicenseAgreement = New System.Windows.Forms.CheckBox()
        Me.rtbS1LicenseText = New System.Windows.Forms.RichTextBox()
        Me.lblStep1Header = New System.Windows.Forms.Label()
        Me.Step2 = New System.Windows.Forms.TabPage()
        Me.lblS2SetupServiceDescription = New System.Windows.Forms.Label()
        Me.cbS2SetupService = New System.Windows.Forms.CheckBox()
        Me.lblS2SetupDatabaseDescription = New System.Windows.Forms.Label()
        Me.cbS2SetupDatabase = New System.Windows.Forms.CheckBox()
        Me.lblS2SetupClientDescription = New System.Windows.Forms.Label()
        Me.cbS2SetupClient = New System.Windows.Forms.CheckBox()
        Me.Step3 = New System.Windows.Forms.TabPage()
        Me.gbS3FixedDisk = New System.Windows.Forms.GroupBox()
        Me.btnS3RefreshDriveList = New System.Windows.Forms.Button()
        Me.cmbS3SelectedDrive = New System.Windows.Forms.ComboBox()
        Me.gbS3SetupDB = New System.Windows.Forms.GroupBox()
        Me.btnS3RefreshSQLList = New System.Windows.Forms.Button()
        Me.lblS3SQLNetPassword = New System.Windows.Forms.Label()
        Me.tbS3SQLNetworkPassword = New System.Windows.Forms.TextBox()
        Me.lblS3SQLNetUser = New System.Windows.Forms.Label()
        Me.tbS3SQLNetworkUser = New System.Windows.Forms.TextBox()
        Me.cbS3SQLNetworkNotUseTrustedConnection = New System.Windows.Forms.CheckBox()
        Me.lblS3SQLNetName = New System.Windows.Forms.Label()
        Me.tbS3SQLNetworkName = New System.Windows.Forms.TextBox()
        Me.rbS3ExistingSQLNetwork = New System.Windows.Forms.RadioButton()
        Me.rbS3NewSQL = New System.Windows.Forms.RadioButton()
        Me.rbS3ExistingSQLLocal = New System.Windows.Forms.RadioButton()
        Me.dgvS3FoundSqlServers = New System.Windows.Forms.DataGridView()
        Me.Step4 = New System.Windows.Forms.TabPage()
        Me.gbS4SetupSummary = New System.Windows.Forms.GroupBox()
        Me.tbS4SetupSummary = New System.Windows.Forms.TextBox()
        Me.Step5 = New System.Windows.Forms.TabPage()
        Me.lblS5InstallHeader2 = New System.Windows.Forms.Label()
        Me.txtS5InstallDescription = New System.Windows.Forms.TextBox()
        Me.lblS5DownloadDescription = New System.Windows.Forms.Label()
        Me.prbS5Download = New System.Windows.Forms.ProgressBar()
        Me.lblS5DownloadHeader = New System.Windows.Forms.Label()
        Me.lblS5InstallDescription = New System.Windows.Forms.Label()
        Me.prbS5Install = New System.Windows.Forms.ProgressBar()
        Me.lblS5InstallHeader = New System.Windows.Forms.Label()
        Me.Step6 = New System.Windows.Forms.TabPage()
        Me.txtS6FullName = New System.Windows.Forms.TextBox()
        Me.txtS6FullCode = New System.Windows.Forms.MaskedTextBox()
        Me.txtS6TrialCode = New System.Windows.Forms.MaskedTextBox()
        Me.lblS6Code = New System.Windows.Forms.Label()
        Me.lblS6Name = New System.Windows.Forms.Label()
        Me.rbS6FullCode = New System.Windows.Forms.RadioButton()
        Me.rbS6TrialCode = New System.Windows.Forms.RadioButton()
        Me.Step7 = New System.Windows.Forms.TabPage()
        Me.gbS7All = New System.Windows.Forms.GroupBox()
        Me.cbS7ExecuteCleanUp = New System.Windows.Forms.CheckBox()
        Me.cbS7RunService = New System.Windows.Forms.CheckBox()
        Me.cbS7RunClient = New System.Windows.Forms.CheckBox()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.btnInstruction = New System.Windows.Forms.Button()
        Me.lblStepDescription = New System.Windows.Forms.Label()
        Me.lblStepName = New System.Windows.Forms.Label()
        Me.btnPrevStep = New System.Windows.Forms.Button()
        Me.btnNextStep = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.tmrLabelEffect = New System.Windows.Forms.Timer(Me.components)
        Me.lblSplit = New System.Windows.Forms.Label()
        Me.ToolTipRefresh = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrS5CompleteFlash = New System.Windows.Forms.Timer(Me.components)
        Me.tmrS5RefreshControls = New System.Windows.Forms.Timer(Me.components)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.tabcSteps.SuspendLayout()
        Me.Step1.SuspendLayout()
        Me.Step2.SuspendLayout()
        Me.Step3.SuspendLayout()
        Me.gbS3FixedDisk.SuspendLayout()
        Me.gbS3SetupDB.SuspendLayout()
        CType(Me.dgvS3FoundSqlServers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Step4.SuspendLayout()
        Me.gbS4SetupSummary.SuspendLayout()
        Me.Step5.SuspendLayout()
        Me.Step6.SuspendLayout()
        Me.Step7.SuspendLayout()
        Me.gbS7All.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtbStep1
        '
        Me.rtbStep1.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep1.CausesValidation = False
        Me.rtbStep1.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep1.DetectUrls = False
        Me.rtbStep1.Location = New System.Drawing.Point(4, 25)
        Me.rtbStep1.Multiline = False
        Me.rtbStep1.Name = "rtbStep1"
        Me.rtbStep1.ReadOnly = True
        Me.rtbStep1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep1.ShortcutsEnabled = False
        Me.rtbStep1.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep1.TabIndex = 0
        Me.rtbStep1.TabStop = False
        Me.rtbStep1.Tag = "1<*>Лицензионное соглашение<*>Прочитайте текст лицензионного соглашения<*>1"
        Me.rtbStep1.Text = "-- (1)"
        Me.rtbStep1.WordWrap = False
        '
        'scMain
        '
        Me.scMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.IsSplitterFixed = True
        Me.scMain.Location = New System.Drawing.Point(12, 91)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.rtbStep7)
        Me.scMain.Panel1.Controls.Add(Me.rtbStep6)
        Me.scMain.Panel1.Controls.Add(Me.rtbStep5)
        Me.scMain.Panel1.Controls.Add(Me.rtbStep4)
        Me.scMain.Panel1.Controls.Add(Me.rtbStep3)
        Me.scMain.Panel1.Controls.Add(Me.rtbStep2)
        Me.scMain.Panel1.Controls.Add(Me.rtbStep1)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.tabcSteps)
        Me.scMain.Size = New System.Drawing.Size(816, 367)
        Me.scMain.SplitterDistance = 280
        Me.scMain.TabIndex = 2
        '
        'rtbStep7
        '
        Me.rtbStep7.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep7.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep7.CausesValidation = False
        Me.rtbStep7.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep7.DetectUrls = False
        Me.rtbStep7.Location = New System.Drawing.Point(3, 170)
        Me.rtbStep7.Multiline = False
        Me.rtbStep7.Name = "rtbStep7"
        Me.rtbStep7.ReadOnly = True
        Me.rtbStep7.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep7.ShortcutsEnabled = False
        Me.rtbStep7.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep7.TabIndex = 6
        Me.rtbStep7.TabStop = False
        Me.rtbStep7.Tag = "7<*>Завершение<*>Завершение работы программы установки<*>1"
        Me.rtbStep7.Text = "-- (7)"
        Me.rtbStep7.WordWrap = False
        '
        'rtbStep6
        '
        Me.rtbStep6.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep6.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep6.CausesValidation = False
        Me.rtbStep6.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep6.DetectUrls = False
        Me.rtbStep6.Location = New System.Drawing.Point(4, 146)
        Me.rtbStep6.Multiline = False
        Me.rtbStep6.Name = "rtbStep6"
        Me.rtbStep6.ReadOnly = True
        Me.rtbStep6.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep6.ShortcutsEnabled = False
        Me.rtbStep6.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep6.TabIndex = 5
        Me.rtbStep6.TabStop = False
        Me.rtbStep6.Tag = "6<*>Регистрация<*>Зарегистрируйте приложение полнофункциональным кодом или для раб" & _
    "оты в режиме демо-версии<*>1"
        Me.rtbStep6.Text = "-- (6)"
        Me.rtbStep6.WordWrap = False
        '
        'rtbStep5
        '
        Me.rtbStep5.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep5.CausesValidation = False
        Me.rtbStep5.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep5.DetectUrls = False
        Me.rtbStep5.Location = New System.Drawing.Point(4, 122)
        Me.rtbStep5.Multiline = False
        Me.rtbStep5.Name = "rtbStep5"
        Me.rtbStep5.ReadOnly = True
        Me.rtbStep5.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep5.ShortcutsEnabled = False
        Me.rtbStep5.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep5.TabIndex = 4
        Me.rtbStep5.TabStop = False
        Me.rtbStep5.Tag = "5<*>Установка<*>Производится установка компонентов<*>1"
        Me.rtbStep5.Text = "-- (5)"
        Me.rtbStep5.WordWrap = False
        '
        'rtbStep4
        '
        Me.rtbStep4.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep4.CausesValidation = False
        Me.rtbStep4.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep4.DetectUrls = False
        Me.rtbStep4.Location = New System.Drawing.Point(4, 98)
        Me.rtbStep4.Multiline = False
        Me.rtbStep4.Name = "rtbStep4"
        Me.rtbStep4.ReadOnly = True
        Me.rtbStep4.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep4.ShortcutsEnabled = False
        Me.rtbStep4.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep4.TabIndex = 3
        Me.rtbStep4.TabStop = False
        Me.rtbStep4.Tag = "4<*>Обзор параметров установки<*>Просмотрите и подтвердите параметры установки. По" & _
    "сле продолжения возврат к предыдущим шагам будет невозможен<*>1"
        Me.rtbStep4.Text = "-- (4)"
        Me.rtbStep4.WordWrap = False
        '
        'rtbStep3
        '
        Me.rtbStep3.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep3.CausesValidation = False
        Me.rtbStep3.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep3.DetectUrls = False
        Me.rtbStep3.Location = New System.Drawing.Point(4, 74)
        Me.rtbStep3.Multiline = False
        Me.rtbStep3.Name = "rtbStep3"
        Me.rtbStep3.ReadOnly = True
        Me.rtbStep3.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep3.ShortcutsEnabled = False
        Me.rtbStep3.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep3.TabIndex = 2
        Me.rtbStep3.TabStop = False
        Me.rtbStep3.Tag = "3<*>Параметры установки<*>Настройте необходимые параметры для устанавливаемых комп" & _
    "онентов<*>1"
        Me.rtbStep3.Text = "-- (3)"
        Me.rtbStep3.WordWrap = False
        '
        'rtbStep2
        '
        Me.rtbStep2.BackColor = System.Drawing.SystemColors.Control
        Me.rtbStep2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbStep2.CausesValidation = False
        Me.rtbStep2.Cursor = System.Windows.Forms.Cursors.Default
        Me.rtbStep2.DetectUrls = False
        Me.rtbStep2.Location = New System.Drawing.Point(4, 50)
        Me.rtbStep2.Multiline = False
        Me.rtbStep2.Name = "rtbStep2"
        Me.rtbStep2.ReadOnly = True
        Me.rtbStep2.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtbStep2.ShortcutsEnabled = False
        Me.rtbStep2.Size = New System.Drawing.Size(270, 18)
        Me.rtbStep2.TabIndex = 1
        Me.rtbStep2.TabStop = False
        Me.rtbStep2.Tag = "2<*>Выбор компонетов<*>Выберите необходимые компоненты системы для установки<*>1"
        Me.rtbStep2.Text = "-- (2)"
        Me.rtbStep2.WordWrap = False
        '
        'tabcSteps
        '
        Me.tabcSteps.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tabcSteps.Controls.Add(Me.Step1)
        Me.tabcSteps.Controls.Add(Me.Step2)
        Me.tabcSteps.Controls.Add(Me.Step3)
        Me.tabcSteps.Controls.Add(Me.Step4)
        Me.tabcSteps.Controls.Add(Me.Step5)
        Me.tabcSteps.Controls.Add(Me.Step6)
        Me.tabcSteps.Controls.Add(Me.Step7)
        Me.tabcSteps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabcSteps.Location = New System.Drawing.Point(0, 0)
        Me.tabcSteps.Name = "tabcSteps"
        Me.tabcSteps.SelectedIndex = 0
        Me.tabcSteps.Size = New System.Drawing.Size(532, 367)
        Me.tabcSteps.TabIndex = 0
        Me.tabcSteps.TabStop = False
        Me.tabcSteps.Tag = ""
        '
        'Step1
        '
        Me.Step1.Controls.Add(Me.cbS1LicenseAgreement)
        Me.Step1.Controls.Add(Me.rtbS1LicenseText)
        Me.Step1.Controls.Add(Me.lblStep1Header)
        Me.Step1.Location = New System.Drawing.Point(4, 25)
        Me.Step1.Name = "Step1"
        Me.Step1.Padding = New System.Windows.Forms.Padding(3)
        Me.Step1.Size = New System.Drawing.Size(524, 338)
        Me.Step1.TabIndex = 0
        Me.Step1.Tag = "1"
        Me.Step1.Text = "Step1"
        Me.Step1.UseVisualStyleBackColor = True
        '
        'cbS1LicenseAgreement
        '
        Me.cbS1LicenseAgreement.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbS1LicenseAgreement.AutoSize = True
        Me.cbS1LicenseAgreement.Location = New System.Drawing.Point(6, 322)
        Me.cbS1LicenseAgreement.Name = "cbS1LicenseAgreement"
        Me.cbS1LicenseAgreement.Size = New System.Drawing.Size(279, 17)
        Me.cbS1LicenseAgreement.TabIndex = 2
        Me.cbS1LicenseAgreement.Text = "Я принимаю условия Лицензионного соглашения"
        Me.cbS1LicenseAgreement.UseVisualStyleBackColor = True
        '
        'rtbS1LicenseText
        '
        Me.rtbS1LicenseText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbS1LicenseText.Location = New System.Drawing.Point(6, 22)
        Me.rtbS1LicenseText.Name = "rtbS1LicenseText"
        Me.rtbS1LicenseText.ReadOnly = True
        Me.rtbS1LicenseText.Size = New System.Drawing.Size(488, 294)
        Me.rtbS1LicenseText.TabIndex = 1
        Me.rtbS1LicenseText.Text = ""
        '
        'lblStep1Header
        '
        Me.lblStep1Header.AutoSize = True
        Me.lblStep1Header.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStep1Header.Location = New System.Drawing.Point(3, 3)
        Me.lblStep1Header.Name = "lblStep1Header"
        Me.lblStep1Header.Size = New System.Drawing.Size(148, 13)
        Me.lblStep1Header.TabIndex = 3
        Me.lblStep1Header.Text = "Лицензионное соглашение:"
        '
        'Step2
        '
        Me.Step2.Controls.Add(Me.lblS2SetupServiceDescription)
        Me.Step2.Controls.Add(Me.cbS2SetupService)
        Me.Step2.Controls.Add(Me.lblS2SetupDatabaseDescription)
        Me.Step2.Controls.Add(Me.cbS2SetupDatabase)
        Me.Step2.Controls.Add(Me.lblS2SetupClientDescription)
        Me.Step2.Controls.Add(Me.cbS2SetupClient)
        Me.Step2.Location = New System.Drawing.Point(4, 25)
        Me.Step2.Name = "Step2"
        Me.Step2.Padding = New System.Windows.Forms.Padding(3)
        Me.Step2.Size = New System.Drawing.Size(524, 338)
        Me.Step2.TabIndex = 1
        Me.Step2.Tag = "2"
        Me.Step2.Text = "Step2"
        Me.Step2.UseVisualStyleBackColor = True
        '
        'lblS2SetupServiceDescription
        '
        Me.lblS2SetupServiceDescription.AutoSize = True
        Me.lblS2SetupServiceDescription.Enabled = False
        Me.lblS2SetupServiceDescription.Location = New System.Drawing.Point(37, 245)
        Me.lblS2SetupServiceDescription.Name = "lblS2SetupServiceDescription"
        Me.lblS2SetupServiceDescription.Size = New System.Drawing.Size(390, 52)
        Me.lblS2SetupServiceDescription.TabIndex = 7
        Me.lblS2SetupServiceDescription.Text = "Устанавливается служба автоматического выполнения задач системы " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "по заданному расписанию." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "В с" & _
    "лучае наличия установленной версии службы, она будет удалена перед " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "повторной установкой."
        '
        'cbS2SetupService
        '
        Me.cbS2SetupService.AutoSize = True
        Me.cbS2SetupService.Checked = True
        Me.cbS2SetupService.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbS2SetupService.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbS2SetupService.Location = New System.Drawing.Point(6, 225)
        Me.cbS2SetupService.Name = "cbS2SetupService"
        Me.cbS2SetupService.Size = New System.Drawing.Size(198, 17)
        Me.cbS2SetupService.TabIndex = 3
        Me.cbS2SetupService.Text = "Установить службу системы"
        Me.cbS2SetupService.UseVisualStyleBackColor = True
        '
        'lblS2SetupDatabaseDescription
        '
        Me.lblS2SetupDatabaseDescription.AutoSize = True
        Me.lblS2SetupDatabaseDescription.Location = New System.Drawing.Point(36, 121)
        Me.lblS2SetupDatabaseDescription.Name = "lblS2SetupDatabaseDescription"
        Me.lblS2SetupDatabaseDescription.Size = New System.Drawing.Size(415, 91)
        Me.lblS2SetupDatabaseDescription.TabIndex = 5
        Me.lblS2SetupDatabaseDescription.Text = resources.GetString("lblS2SetupDatabaseDescription.Text")
        '
        'cbS2SetupDatabase
        '
        Me.cbS2SetupDatabase.AutoSize = True
        Me.cbS2SetupDatabase.Checked = True
        Me.cbS2SetupDatabase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbS2SetupDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbS2SetupDatabase.Location = New System.Drawing.Point(5, 101)
        Me.cbS2SetupDatabase.Name = "cbS2SetupDatabase"
        Me.cbS2SetupDatabase.Size = New System.Drawing.Size(374, 17)
        Me.cbS2SetupDatabase.TabIndex = 2
        Me.cbS2SetupDatabase.Text = "Установить базу данных и зарегистрировать приложение"
        Me.cbS2SetupDatabase.UseVisualStyleBackColor = True
        '
        'lblS2SetupClientDescription
        '
        Me.lblS2SetupClientDescription.AutoSize = True
        Me.lblS2SetupClientDescription.Enabled = False
        Me.lblS2SetupClientDescription.Location = New System.Drawing.Point(36, 25)
        Me.lblS2SetupClientDescription.Name = "lblS2SetupClientDescription"
        Me.lblS2SetupClientDescription.Size = New System.Drawing.Size(419, 65)
        Me.lblS2SetupClientDescription.TabIndex = 3
        Me.lblS2SetupClientDescription.Text = resources.GetString("lblS2SetupClientDescription.Text")
        '
        'cbS2SetupClient
        '
        Me.cbS2SetupClient.AutoSize = True
        Me.cbS2SetupClient.Checked = True
        Me.cbS2SetupClient.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbS2SetupClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbS2SetupClient.Location = New System.Drawing.Point(5, 5)
        Me.cbS2SetupClient.Name = "cbS2SetupClient"
        Me.cbS2SetupClient.Size = New System.Drawing.Size(251, 17)
        Me.cbS2SetupClient.TabIndex = 1
        Me.cbS2SetupClient.Text = "Установить интерфейс пользователя" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cbS2SetupClient.UseVisualStyleBackColor = True
        '
        'Step3
        '
        Me.Step3.Controls.Add(Me.gbS3FixedDisk)
        Me.Step3.Controls.Add(Me.gbS3SetupDB)
        Me.Step3.Location = New System.Drawing.Point(4, 25)
        Me.Step3.Name = "Step3"
        Me.Step3.Padding = New System.Windows.Forms.Padding(3)
        Me.Step3.Size = New System.Drawing.Size(524, 338)
        Me.Step3.TabIndex = 2
        Me.Step3.Tag = "3"
        Me.Step3.Text = "Step3"
        Me.Step3.UseVisualStyleBackColor = True
        '
        'gbS3FixedDisk
        '
        Me.gbS3FixedDisk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbS3FixedDisk.Controls.Add(Me.btnS3RefreshDriveList)
        Me.gbS3FixedDisk.Controls.Add(Me.cmbS3SelectedDrive)
        Me.gbS3FixedDisk.Location = New System.Drawing.Point(6, 3)
        Me.gbS3FixedDisk.Name = "gbS3FixedDisk"
        Me.gbS3FixedDisk.Size = New System.Drawing.Size(510, 54)
        Me.gbS3FixedDisk.TabIndex = 6
        Me.gbS3FixedDisk.TabStop = False
        Me.gbS3FixedDisk.Text = "Диск для установки программ:"
        '
        'btnS3RefreshDriveList
        '
        Me.btnS3RefreshDriveList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnS3RefreshDriveList.Image = My.Resources.Resources.refresh
        Me.btnS3RefreshDriveList.Location = New System.Drawing.Point(465, 11)
        Me.btnS3RefreshDriveList.Name = "btnS3RefreshDriveList"
        Me.btnS3RefreshDriveList.Size = New System.Drawing.Size(39, 37)
        Me.btnS3RefreshDriveList.TabIndex = 2
        Me.ToolTipRefresh.SetToolTip(Me.btnS3RefreshDriveList, "Обновить список дисков")
        Me.btnS3RefreshDriveList.UseVisualStyleBackColor = True
        '
        'cmbS3SelectedDrive
        '
        Me.cmbS3SelectedDrive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbS3SelectedDrive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbS3SelectedDrive.FormattingEnabled = True
        Me.cmbS3SelectedDrive.Items.AddRange(New Object() {"Item 1:", "Item 2:"})
        Me.cmbS3SelectedDrive.Location = New System.Drawing.Point(6, 19)
        Me.cmbS3SelectedDrive.Name = "cmbS3SelectedDrive"
        Me.cmbS3SelectedDrive.Size = New System.Drawing.Size(451, 21)
        Me.cmbS3SelectedDrive.TabIndex = 1
        '
        'gbS3SetupDB
        '
        Me.gbS3SetupDB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbS3SetupDB.Controls.Add(Me.btnS3RefreshSQLList)
        Me.gbS3SetupDB.Controls.Add(Me.lblS3SQLNetPassword)
        Me.gbS3SetupDB.Controls.Add(Me.tbS3SQLNetworkPassword)
        Me.gbS3SetupDB.Controls.Add(Me.lblS3SQLNetUser)
        Me.gbS3SetupDB.Controls.Add(Me.tbS3SQLNetworkUser)
        Me.gbS3SetupDB.Controls.Add(Me.cbS3SQLNetworkNotUseTrustedConnection)
        Me.gbS3SetupDB.Controls.Add(Me.lblS3SQLNetName)
        Me.gbS3SetupDB.Controls.Add(Me.tbS3SQLNetworkName)
        Me.gbS3SetupDB.Controls.Add(Me.rbS3ExistingSQLNetwork)
        Me.gbS3SetupDB.Controls.Add(Me.rbS3NewSQL)
        Me.gbS3SetupDB.Controls.Add(Me.rbS3ExistingSQLLocal)
        Me.gbS3SetupDB.Controls.Add(Me.dgvS3FoundSqlServers)
        Me.gbS3SetupDB.Location = New System.Drawing.Point(6, 63)
        Me.gbS3SetupDB.Name = "gbS3SetupDB"
        Me.gbS3SetupDB.Size = New System.Drawing.Size(510, 272)
        Me.gbS3SetupDB.TabIndex = 5
        Me.gbS3SetupDB.TabStop = False
        Me.gbS3SetupDB.Text = "База данных:"
        '
        'btnS3RefreshSQLList
        '
        Me.btnS3RefreshSQLList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnS3RefreshSQLList.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnS3RefreshSQLList.Image = My.Resources.Resources.refresh
        Me.btnS3RefreshSQLList.Location = New System.Drawing.Point(465, 38)
        Me.btnS3RefreshSQLList.Name = "btnS3RefreshSQLList"
        Me.btnS3RefreshSQLList.Size = New System.Drawing.Size(39, 37)
        Me.btnS3RefreshSQLList.TabIndex = 4
        Me.ToolTipRefresh.SetToolTip(Me.btnS3RefreshSQLList, "Обновить список локальных серверов SQL")
        Me.btnS3RefreshSQLList.UseVisualStyleBackColor = True
        '
        'lblS3SQLNetPassword
        '
        Me.lblS3SQLNetPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblS3SQLNetPassword.AutoSize = True
        Me.lblS3SQLNetPassword.Location = New System.Drawing.Point(64, 247)
        Me.lblS3SQLNetPassword.Name = "lblS3SQLNetPassword"
        Me.lblS3SQLNetPassword.Size = New System.Drawing.Size(146, 13)
        Me.lblS3SQLNetPassword.TabIndex = 15
        Me.lblS3SQLNetPassword.Text = "Пароль пользователя SQL:"
        '
        'tbS3SQLNetworkPassword
        '
        Me.tbS3SQLNetworkPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbS3SQLNetworkPassword.Enabled = False
        Me.tbS3SQLNetworkPassword.Location = New System.Drawing.Point(214, 240)
        Me.tbS3SQLNetworkPassword.Name = "tbS3SQLNetworkPassword"
        Me.tbS3SQLNetworkPassword.Size = New System.Drawing.Size(117, 20)
        Me.tbS3SQLNetworkPassword.TabIndex = 10
        Me.tbS3SQLNetworkPassword.UseSystemPasswordChar = True
        '
        'lblS3SQLNetUser
        '
        Me.lblS3SQLNetUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblS3SQLNetUser.AutoSize = True
        Me.lblS3SQLNetUser.Location = New System.Drawing.Point(64, 218)
        Me.lblS3SQLNetUser.Name = "lblS3SQLNetUser"
        Me.lblS3SQLNetUser.Size = New System.Drawing.Size(107, 13)
        Me.lblS3SQLNetUser.TabIndex = 13
        Me.lblS3SQLNetUser.Text = "Пользователь SQL:"
        '
        'tbS3SQLNetworkUser
        '
        Me.tbS3SQLNetworkUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbS3SQLNetworkUser.Enabled = False
        Me.tbS3SQLNetworkUser.Location = New System.Drawing.Point(214, 211)
        Me.tbS3SQLNetworkUser.Name = "tbS3SQLNetworkUser"
        Me.tbS3SQLNetworkUser.Size = New System.Drawing.Size(117, 20)
        Me.tbS3SQLNetworkUser.TabIndex = 9
        '
        'cbS3SQLNetworkNotUseTrustedConnection
        '
        Me.cbS3SQLNetworkNotUseTrustedConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbS3SQLNetworkNotUseTrustedConnection.AutoSize = True
        Me.cbS3SQLNetworkNotUseTrustedConnection.Location = New System.Drawing.Point(215, 187)
        Me.cbS3SQLNetworkNotUseTrustedConnection.Name = "cbS3SQLNetworkNotUseTrustedConnection"
        Me.cbS3SQLNetworkNotUseTrustedConnection.Size = New System.Drawing.Size(116, 17)
        Me.cbS3SQLNetworkNotUseTrustedConnection.TabIndex = 8
        Me.cbS3SQLNetworkNotUseTrustedConnection.Text = "Авторизация SQL"
        Me.cbS3SQLNetworkNotUseTrustedConnection.UseVisualStyleBackColor = True
        '
        'lblS3SQLNetName
        '
        Me.lblS3SQLNetName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblS3SQLNetName.AutoSize = True
        Me.lblS3SQLNetName.Location = New System.Drawing.Point(64, 163)
        Me.lblS3SQLNetName.Name = "lblS3SQLNetName"
        Me.lblS3SQLNetName.Size = New System.Drawing.Size(144, 13)
        Me.lblS3SQLNetName.TabIndex = 10
        Me.lblS3SQLNetName.Text = "Имя или IP-адрес сервера:"
        '
        'tbS3SQLNetworkName
        '
        Me.tbS3SQLNetworkName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbS3SQLNetworkName.Location = New System.Drawing.Point(214, 160)
        Me.tbS3SQLNetworkName.Name = "tbS3SQLNetworkName"
        Me.tbS3SQLNetworkName.Size = New System.Drawing.Size(243, 20)
        Me.tbS3SQLNetworkName.TabIndex = 7
        '
        'rbS3ExistingSQLNetwork
        '
        Me.rbS3ExistingSQLNetwork.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbS3ExistingSQLNetwork.AutoSize = True
        Me.rbS3ExistingSQLNetwork.Location = New System.Drawing.Point(6, 137)
        Me.rbS3ExistingSQLNetwork.Name = "rbS3ExistingSQLNetwork"
        Me.rbS3ExistingSQLNetwork.Size = New System.Drawing.Size(307, 17)
        Me.rbS3ExistingSQLNetwork.TabIndex = 6
        Me.rbS3ExistingSQLNetwork.Text = "Установить на сетевой экземпляр MS SQL Server 2008"
        Me.rbS3ExistingSQLNetwork.UseVisualStyleBackColor = True
        '
        'rbS3NewSQL
        '
        Me.rbS3NewSQL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbS3NewSQL.AutoSize = True
        Me.rbS3NewSQL.Checked = True
        Me.rbS3NewSQL.Location = New System.Drawing.Point(6, 114)
        Me.rbS3NewSQL.Name = "rbS3NewSQL"
        Me.rbS3NewSQL.Size = New System.Drawing.Size(355, 17)
        Me.rbS3NewSQL.TabIndex = 5
        Me.rbS3NewSQL.TabStop = True
        Me.rbS3NewSQL.Text = "Установить на новый экземпляр MS SQL Server 2008 Express R2"
        Me.rbS3NewSQL.UseVisualStyleBackColor = True
        '
        'rbS3ExistingSQLLocal
        '
        Me.rbS3ExistingSQLLocal.AutoSize = True
        Me.rbS3ExistingSQLLocal.Location = New System.Drawing.Point(7, 15)
        Me.rbS3ExistingSQLLocal.Name = "rbS3ExistingSQLLocal"
        Me.rbS3ExistingSQLLocal.Size = New System.Drawing.Size(325, 17)
        Me.rbS3ExistingSQLLocal.TabIndex = 3
        Me.rbS3ExistingSQLLocal.Text = "Установить на локальный экземпляр MS SQL Server 2008:"
        Me.rbS3ExistingSQLLocal.UseVisualStyleBackColor = True
        '
        'dgvS3FoundSqlServers
        '
        Me.dgvS3FoundSqlServers.AllowUserToAddRows = False
        Me.dgvS3FoundSqlServers.AllowUserToDeleteRows = False
        Me.dgvS3FoundSqlServers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvS3FoundSqlServers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvS3FoundSqlServers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvS3FoundSqlServers.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvS3FoundSqlServers.Location = New System.Drawing.Point(6, 38)
        Me.dgvS3FoundSqlServers.MultiSelect = False
        Me.dgvS3FoundSqlServers.Name = "dgvS3FoundSqlServers"
        Me.dgvS3FoundSqlServers.ReadOnly = True
        Me.dgvS3FoundSqlServers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvS3FoundSqlServers.Size = New System.Drawing.Size(451, 70)
        Me.dgvS3FoundSqlServers.TabIndex = 5
        '
        'Step4
        '
        Me.Step4.Controls.Add(Me.gbS4SetupSummary)
        Me.Step4.Location = New System.Drawing.Point(4, 25)
        Me.Step4.Name = "Step4"
        Me.Step4.Padding = New System.Windows.Forms.Padding(3)
        Me.Step4.Size = New System.Drawing.Size(524, 338)
        Me.Step4.TabIndex = 3
        Me.Step4.Tag = "4"
        Me.Step4.Text = "Step4"
        Me.Step4.UseVisualStyleBackColor = True
        '
        'gbS4SetupSummary
        '
        Me.gbS4SetupSummary.Controls.Add(Me.tbS4SetupSummary)
        Me.gbS4SetupSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbS4SetupSummary.Location = New System.Drawing.Point(3, 3)
        Me.gbS4SetupSummary.Name = "gbS4SetupSummary"
        Me.gbS4SetupSummary.Size = New System.Drawing.Size(518, 332)
        Me.gbS4SetupSummary.TabIndex = 0
        Me.gbS4SetupSummary.TabStop = False
        Me.gbS4SetupSummary.Text = "Параметры установки:"
        '
        'tbS4SetupSummary
        '
        Me.tbS4SetupSummary.BackColor = System.Drawing.Color.Black
        Me.tbS4SetupSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbS4SetupSummary.ForeColor = System.Drawing.Color.LimeGreen
        Me.tbS4SetupSummary.Location = New System.Drawing.Point(3, 16)
        Me.tbS4SetupSummary.Multiline = True
        Me.tbS4SetupSummary.Name = "tbS4SetupSummary"
        Me.tbS4SetupSummary.ReadOnly = True
        Me.tbS4SetupSummary.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbS4SetupSummary.Size = New System.Drawing.Size(512, 313)
        Me.tbS4SetupSummary.TabIndex = 0
        '
        'Step5
        '
        Me.Step5.Controls.Add(Me.lblS5InstallHeader2)
        Me.Step5.Controls.Add(Me.txtS5InstallDescription)
        Me.Step5.Controls.Add(Me.lblS5DownloadDescription)
        Me.Step5.Controls.Add(Me.prbS5Download)
        Me.Step5.Controls.Add(Me.lblS5DownloadHeader)
        Me.Step5.Controls.Add(Me.lblS5InstallDescription)
        Me.Step5.Controls.Add(Me.prbS5Install)
        Me.Step5.Controls.Add(Me.lblS5InstallHeader)
        Me.Step5.Location = New System.Drawing.Point(4, 25)
        Me.Step5.Name = "Step5"
        Me.Step5.Padding = New System.Windows.Forms.Padding(3)
        Me.Step5.Size = New System.Drawing.Size(524, 338)
        Me.Step5.TabIndex = 4
        Me.Step5.Tag = "5"
        Me.Step5.Text = "Step5"
        Me.Step5.UseVisualStyleBackColor = True
        '
        'lblS5InstallHeader2
        '
        Me.lblS5InstallHeader2.AutoSize = True
        Me.lblS5InstallHeader2.Location = New System.Drawing.Point(10, 162)
        Me.lblS5InstallHeader2.Name = "lblS5InstallHeader2"
        Me.lblS5InstallHeader2.Size = New System.Drawing.Size(80, 13)
        Me.lblS5InstallHeader2.TabIndex = 7
        Me.lblS5InstallHeader2.Text = "Подробности: "
        '
        'txtS5InstallDescription
        '
        Me.txtS5InstallDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtS5InstallDescription.BackColor = System.Drawing.Color.Black
        Me.txtS5InstallDescription.ForeColor = System.Drawing.Color.LimeGreen
        Me.txtS5InstallDescription.Location = New System.Drawing.Point(10, 187)
        Me.txtS5InstallDescription.Multiline = True
        Me.txtS5InstallDescription.Name = "txtS5InstallDescription"
        Me.txtS5InstallDescription.ReadOnly = True
        Me.txtS5InstallDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtS5InstallDescription.Size = New System.Drawing.Size(459, 152)
        Me.txtS5InstallDescription.TabIndex = 3
        '
        'lblS5DownloadDescription
        '
        Me.lblS5DownloadDescription.AutoSize = True
        Me.lblS5DownloadDescription.Location = New System.Drawing.Point(116, 128)
        Me.lblS5DownloadDescription.Name = "lblS5DownloadDescription"
        Me.lblS5DownloadDescription.Size = New System.Drawing.Size(113, 13)
        Me.lblS5DownloadDescription.TabIndex = 5
        Me.lblS5DownloadDescription.Text = "Загрузка выполнена"
        '
        'prbS5Download
        '
        Me.prbS5Download.Location = New System.Drawing.Point(10, 97)
        Me.prbS5Download.Name = "prbS5Download"
        Me.prbS5Download.Size = New System.Drawing.Size(459, 24)
        Me.prbS5Download.Step = 1
        Me.prbS5Download.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prbS5Download.TabIndex = 2
        Me.prbS5Download.Value = 100
        '
        'lblS5DownloadHeader
        '
        Me.lblS5DownloadHeader.AutoSize = True
        Me.lblS5DownloadHeader.Location = New System.Drawing.Point(10, 77)
        Me.lblS5DownloadHeader.Name = "lblS5DownloadHeader"
        Me.lblS5DownloadHeader.Size = New System.Drawing.Size(78, 13)
        Me.lblS5DownloadHeader.TabIndex = 3
        Me.lblS5DownloadHeader.Text = "Ход загрузки:"
        '
        'lblS5InstallDescription
        '
        Me.lblS5InstallDescription.AutoSize = True
        Me.lblS5InstallDescription.Location = New System.Drawing.Point(113, 54)
        Me.lblS5InstallDescription.Name = "lblS5InstallDescription"
        Me.lblS5InstallDescription.Size = New System.Drawing.Size(84, 13)
        Me.lblS5InstallDescription.TabIndex = 2
        Me.lblS5InstallDescription.Text = "Выполняется..."
        '
        'prbS5Install
        '
        Me.prbS5Install.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbS5Install.Location = New System.Drawing.Point(10, 25)
        Me.prbS5Install.Name = "prbS5Install"
        Me.prbS5Install.Size = New System.Drawing.Size(459, 23)
        Me.prbS5Install.Step = 1
        Me.prbS5Install.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prbS5Install.TabIndex = 1
        '
        'lblS5InstallHeader
        '
        Me.lblS5InstallHeader.AutoSize = True
        Me.lblS5InstallHeader.Location = New System.Drawing.Point(7, 7)
        Me.lblS5InstallHeader.Name = "lblS5InstallHeader"
        Me.lblS5InstallHeader.Size = New System.Drawing.Size(87, 13)
        Me.lblS5InstallHeader.TabIndex = 0
        Me.lblS5InstallHeader.Text = "Ход установки: "
        '
        'Step6
        '
        Me.Step6.Controls.Add(Me.txtS6FullName)
        Me.Step6.Controls.Add(Me.txtS6FullCode)
        Me.Step6.Controls.Add(Me.txtS6TrialCode)
        Me.Step6.Controls.Add(Me.lblS6Code)
        Me.Step6.Controls.Add(Me.lblS6Name)
        Me.Step6.Controls.Add(Me.rbS6FullCode)
        Me.Step6.Controls.Add(Me.rbS6TrialCode)
        Me.Step6.Location = New System.Drawing.Point(4, 25)
        Me.Step6.Name = "Step6"
        Me.Step6.Size = New System.Drawing.Size(524, 338)
        Me.Step6.TabIndex = 5
        Me.Step6.Tag = "6"
        Me.Step6.Text = "Step6"
        Me.Step6.UseVisualStyleBackColor = True
        '
        'txtS6FullName
        '
        Me.txtS6FullName.Location = New System.Drawing.Point(165, 123)
        Me.txtS6FullName.Name = "txtS6FullName"
        Me.txtS6FullName.Size = New System.Drawing.Size(258, 20)
        Me.txtS6FullName.TabIndex = 4
        '
        'txtS6FullCode
        '
        Me.txtS6FullCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtS6FullCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtS6FullCode.Location = New System.Drawing.Point(165, 170)
        Me.txtS6FullCode.Mask = "  AAAAA - AAAAA - AAAAA - AAAAA - AAAAA"
        Me.txtS6FullCode.Name = "txtS6FullCode"
        Me.txtS6FullCode.Size = New System.Drawing.Size(258, 20)
        Me.txtS6FullCode.TabIndex = 5
        '
        'txtS6TrialCode
        '
        Me.txtS6TrialCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtS6TrialCode.Enabled = False
        Me.txtS6TrialCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtS6TrialCode.Location = New System.Drawing.Point(165, 56)
        Me.txtS6TrialCode.Mask = "  AAAAA - AAAAA - AAAAA - AAAAA - AAAAA"
        Me.txtS6TrialCode.Name = "txtS6TrialCode"
        Me.txtS6TrialCode.Size = New System.Drawing.Size(258, 20)
        Me.txtS6TrialCode.TabIndex = 2
        '
        'lblS6Code
        '
        Me.lblS6Code.AutoSize = True
        Me.lblS6Code.Location = New System.Drawing.Point(55, 173)
        Me.lblS6Code.Name = "lblS6Code"
        Me.lblS6Code.Size = New System.Drawing.Size(96, 13)
        Me.lblS6Code.TabIndex = 16
        Me.lblS6Code.Text = "Код регистрации:"
        '
        'lblS6Name
        '
        Me.lblS6Name.AutoSize = True
        Me.lblS6Name.Location = New System.Drawing.Point(55, 126)
        Me.lblS6Name.Name = "lblS6Name"
        Me.lblS6Name.Size = New System.Drawing.Size(104, 13)
        Me.lblS6Name.TabIndex = 15
        Me.lblS6Name.Text = "Имя/Организация:"
        '
        'rbS6FullCode
        '
        Me.rbS6FullCode.AutoSize = True
        Me.rbS6FullCode.Location = New System.Drawing.Point(19, 98)
        Me.rbS6FullCode.Name = "rbS6FullCode"
        Me.rbS6FullCode.Size = New System.Drawing.Size(155, 17)
        Me.rbS6FullCode.TabIndex = 3
        Me.rbS6FullCode.Text = "Приобретенная лицензия"
        Me.rbS6FullCode.UseVisualStyleBackColor = True
        '
        'rbS6TrialCode
        '
        Me.rbS6TrialCode.AutoSize = True
        Me.rbS6TrialCode.Checked = True
        Me.rbS6TrialCode.Location = New System.Drawing.Point(19, 20)
        Me.rbS6TrialCode.Name = "rbS6TrialCode"
        Me.rbS6TrialCode.Size = New System.Drawing.Size(327, 30)
        Me.rbS6TrialCode.TabIndex = 1
        Me.rbS6TrialCode.TabStop = True
        Me.rbS6TrialCode.Text = "Демонстрационная лицензия " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(действительна в течение {0} дней с момента регистрации" & _
    ")"
        Me.rbS6TrialCode.UseVisualStyleBackColor = True
        '
        'Step7
        '
        Me.Step7.Controls.Add(Me.gbS7All)
        Me.Step7.Location = New System.Drawing.Point(4, 25)
        Me.Step7.Name = "Step7"
        Me.Step7.Size = New System.Drawing.Size(524, 338)
        Me.Step7.TabIndex = 6
        Me.Step7.Tag = "7"
        Me.Step7.Text = "Step7"
        Me.Step7.UseVisualStyleBackColor = True
        '
        'gbS7All
        '
        Me.gbS7All.Controls.Add(Me.cbS7ExecuteCleanUp)
        Me.gbS7All.Controls.Add(Me.cbS7RunService)
        Me.gbS7All.Controls.Add(Me.cbS7RunClient)
        Me.gbS7All.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbS7All.Location = New System.Drawing.Point(0, 0)
        Me.gbS7All.Name = "gbS7All"
        Me.gbS7All.Size = New System.Drawing.Size(524, 338)
        Me.gbS7All.TabIndex = 0
        Me.gbS7All.TabStop = False
        Me.gbS7All.Text = "Выполнить действия по завершению программы:"
        '
        'cbS7ExecuteCleanUp
        '
        Me.cbS7ExecuteCleanUp.AutoSize = True
        Me.cbS7ExecuteCleanUp.Location = New System.Drawing.Point(41, 164)
        Me.cbS7ExecuteCleanUp.Name = "cbS7ExecuteCleanUp"
        Me.cbS7ExecuteCleanUp.Size = New System.Drawing.Size(329, 56)
        Me.cbS7ExecuteCleanUp.TabIndex = 3
        Me.cbS7ExecuteCleanUp.Text = "Удалить программу установки и все загруженные файлы" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Не используйте эту опцию, если планируете скопирова" & _
    "ть и" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "выполнять программу установки на других компьютерах, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "не имеющи" & _
    "х подключения к интернету"
        Me.cbS7ExecuteCleanUp.UseVisualStyleBackColor = True
        '
        'cbS7RunService
        '
        Me.cbS7RunService.AutoSize = True
        Me.cbS7RunService.Location = New System.Drawing.Point(41, 120)
        Me.cbS7RunService.Name = "cbS7RunService"
        Me.cbS7RunService.Size = New System.Drawing.Size(165, 17)
        Me.cbS7RunService.TabIndex = 2
        Me.cbS7RunService.Text = "Запустить службу системы"
        Me.cbS7RunService.UseVisualStyleBackColor = True
        '
        'cbS7RunClient
        '
        Me.cbS7RunClient.AutoSize = True
        Me.cbS7RunClient.Location = New System.Drawing.Point(41, 43)
        Me.cbS7RunClient.Name = "cbS7RunClient"
        Me.cbS7RunClient.Size = New System.Drawing.Size(295, 56)
        Me.cbS7RunClient.TabIndex = 1
        Me.cbS7RunClient.Text = "Запустить клиентское приложение" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "При первом запуске используйте имя пользователя" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "" & _
    "(логин) - admin и пароль - root для входа в систему" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "с административными правами"
        Me.cbS7RunClient.UseVisualStyleBackColor = True
        '
        'pnlHeader
        '
        Me.pnlHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlHeader.BackColor = System.Drawing.SystemColors.Control
        Me.pnlHeader.BackgroundImage = My.Resources.Resources.header2
        Me.pnlHeader.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlHeader.Controls.Add(Me.btnInstruction)
        Me.pnlHeader.Controls.Add(Me.lblStepDescription)
        Me.pnlHeader.Controls.Add(Me.lblStepName)
        Me.pnlHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlHeader.Location = New System.Drawing.Point(12, 12)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(816, 73)
        Me.pnlHeader.TabIndex = 3
        '
        'btnInstruction
        '
        Me.btnInstruction.BackColor = System.Drawing.SystemColors.Control
        Me.btnInstruction.BackgroundImage = CType(resources.GetObject("btnInstruction.BackgroundImage"), System.Drawing.Image)
        Me.btnInstruction.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnInstruction.Location = New System.Drawing.Point(731, 14)
        Me.btnInstruction.Name = "btnInstruction"
        Me.btnInstruction.Size = New System.Drawing.Size(51, 42)
        Me.btnInstruction.TabIndex = 2
        Me.btnInstruction.UseVisualStyleBackColor = False
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStepDescription.Location = New System.Drawing.Point(53, 43)
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Size = New System.Drawing.Size(83, 13)
        Me.lblStepDescription.TabIndex = 1
        Me.lblStepDescription.Text = "Step description"
        '
        'lblStepName
        '
        Me.lblStepName.AutoSize = True
        Me.lblStepName.BackColor = System.Drawing.Color.Transparent
        Me.lblStepName.Enabled = False
        Me.lblStepName.Location = New System.Drawing.Point(26, 14)
        Me.lblStepName.Name = "lblStepName"
        Me.lblStepName.Size = New System.Drawing.Size(96, 20)
        Me.lblStepName.TabIndex = 0
        Me.lblStepName.Text = "Step name"
        '
        'btnPrevStep
        '
        Me.btnPrevStep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrevStep.Location = New System.Drawing.Point(474, 477)
        Me.btnPrevStep.Name = "btnPrevStep"
        Me.btnPrevStep.Size = New System.Drawing.Size(75, 23)
        Me.btnPrevStep.TabIndex = 1
        Me.btnPrevStep.Text = "Назад"
        Me.btnPrevStep.UseVisualStyleBackColor = True
        '
        'btnNextStep
        '
        Me.btnNextStep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNextStep.Location = New System.Drawing.Point(570, 476)
        Me.btnNextStep.Name = "btnNextStep"
        Me.btnNextStep.Size = New System.Drawing.Size(75, 23)
        Me.btnNextStep.TabIndex = 12
        Me.btnNextStep.Text = "Далее >"
        Me.btnNextStep.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Location = New System.Drawing.Point(734, 476)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(90, 23)
        Me.btnExit.TabIndex = 13
        Me.btnExit.Text = "Выход"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'lblSplit
        '
        Me.lblSplit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSplit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSplit.Location = New System.Drawing.Point(15, 461)
        Me.lblSplit.Name = "lblSplit"
        Me.lblSplit.Size = New System.Drawing.Size(812, 3)
        Me.lblSplit.TabIndex = 7
        '
        'tmrS5CompleteFlash
        '
        Me.tmrS5CompleteFlash.Interval = 1500
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(840, 511)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblSplit)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnNextStep)
        Me.Controls.Add(Me.btnPrevStep)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.scMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Form1"
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.tabcSteps.ResumeLayout(False)
        Me.Step1.ResumeLayout(False)
        Me.Step1.PerformLayout()
        Me.Step2.ResumeLayout(False)
        Me.Step2.PerformLayout()
        Me.Step3.ResumeLayout(False)
        Me.gbS3FixedDisk.ResumeLayout(False)
        Me.gbS3SetupDB.ResumeLayout(False)
        Me.gbS3SetupDB.PerformLayout()
        CType(Me.dgvS3FoundSqlServers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Step4.ResumeLayout(False)
        Me.gbS4SetupSummary.ResumeLayout(False)
        Me.gbS4SetupSummary.PerformLayout()
        Me.Step5.ResumeLayout(False)
        Me.Step5.PerformLayout()
        Me.Step6.ResumeLayout(False)
        Me.Step6.PerformLayout()
        Me.Step7.ResumeLayout(False)
        Me.gbS7All.ResumeLayout(False)
        Me.gbS7All.PerformLayout()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rtbStep1 As System.Windows.Forms.RichTextBox
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents btnPrevStep As System.Windows.Forms.Button
    Friend WithEvents btnNextStep As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents tabcSteps As System.Windows.Forms.TabControl
    Friend WithEvents Step1 As System.Windows.Forms.TabPage
    Friend WithEvents Step2 As System.Windows.Forms.TabPage
    Friend WithEvents Step3 As System.Windows.Forms.TabPage
    Friend WithEvents Step4 As System.Windows.Forms.TabPage
    Friend WithEvents Step5 As System.Windows.Forms.TabPage
    Friend WithEvents lblStepDescription As System.Windows.Forms.Label
    Friend WithEvents lblStepName As System.Windows.Forms.Label
    Friend WithEvents tmrLabelEffect As System.Windows.Forms.Timer
    Friend WithEvents rtbStep2 As System.Windows.Forms.RichTextBox
    Friend WithEvents cbS1LicenseAgreement As System.Windows.Forms.CheckBox
    Friend WithEvents rtbS1LicenseText As System.Windows.Forms.RichTextBox
    Friend WithEvents lblStep1Header As System.Windows.Forms.Label
    Friend WithEvents rtbStep3 As System.Windows.Forms.RichTextBox
    Friend WithEvents lblS2SetupClientDescription As System.Windows.Forms.Label
    Friend WithEvents cbS2SetupClient As System.Windows.Forms.CheckBox
    Friend WithEvents lblS2SetupDatabaseDescription As System.Windows.Forms.Label
    Friend WithEvents cbS2SetupDatabase As System.Windows.Forms.CheckBox
    Friend WithEvents lblS2SetupServiceDescription As System.Windows.Forms.Label
    Friend WithEvents cbS2SetupService As System.Windows.Forms.CheckBox
    Friend WithEvents lblSplit As System.Windows.Forms.Label
    Friend WithEvents gbS3SetupDB As System.Windows.Forms.GroupBox
    Friend WithEvents rbS3ExistingSQLNetwork As System.Windows.Forms.RadioButton
    Friend WithEvents rbS3NewSQL As System.Windows.Forms.RadioButton
    Friend WithEvents rbS3ExistingSQLLocal As System.Windows.Forms.RadioButton
    Friend WithEvents dgvS3FoundSqlServers As System.Windows.Forms.DataGridView
    Friend WithEvents gbS3FixedDisk As System.Windows.Forms.GroupBox
    Friend WithEvents cmbS3SelectedDrive As System.Windows.Forms.ComboBox
    Friend WithEvents cbS3SQLNetworkNotUseTrustedConnection As System.Windows.Forms.CheckBox
    Friend WithEvents lblS3SQLNetName As System.Windows.Forms.Label
    Friend WithEvents tbS3SQLNetworkName As System.Windows.Forms.TextBox
    Friend WithEvents lblS3SQLNetPassword As System.Windows.Forms.Label
    Friend WithEvents tbS3SQLNetworkPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblS3SQLNetUser As System.Windows.Forms.Label
    Friend WithEvents tbS3SQLNetworkUser As System.Windows.Forms.TextBox
    Friend WithEvents rtbStep4 As System.Windows.Forms.RichTextBox
    Friend WithEvents gbS4SetupSummary As System.Windows.Forms.GroupBox
    Friend WithEvents tbS4SetupSummary As System.Windows.Forms.TextBox
    Friend WithEvents prbS5Install As System.Windows.Forms.ProgressBar
    Friend WithEvents lblS5InstallHeader As System.Windows.Forms.Label
    Friend WithEvents rtbStep5 As System.Windows.Forms.RichTextBox
    Friend WithEvents lblS5DownloadHeader As System.Windows.Forms.Label
    Friend WithEvents lblS5InstallDescription As System.Windows.Forms.Label
    Friend WithEvents prbS5Download As System.Windows.Forms.ProgressBar
    Friend WithEvents lblS5DownloadDescription As System.Windows.Forms.Label
    Friend WithEvents lblS5InstallHeader2 As System.Windows.Forms.Label
    Friend WithEvents txtS5InstallDescription As System.Windows.Forms.TextBox
    Friend WithEvents rtbStep7 As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbStep6 As System.Windows.Forms.RichTextBox
    Friend WithEvents Step6 As System.Windows.Forms.TabPage
    Friend WithEvents Step7 As System.Windows.Forms.TabPage
    Friend WithEvents lblS6Code As System.Windows.Forms.Label
    Friend WithEvents lblS6Name As System.Windows.Forms.Label
    Friend WithEvents rbS6FullCode As System.Windows.Forms.RadioButton
    Friend WithEvents rbS6TrialCode As System.Windows.Forms.RadioButton
    Friend WithEvents txtS6TrialCode As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtS6FullName As System.Windows.Forms.TextBox
    Friend WithEvents txtS6FullCode As System.Windows.Forms.MaskedTextBox
    Friend WithEvents gbS7All As System.Windows.Forms.GroupBox
    Friend WithEvents cbS7ExecuteCleanUp As System.Windows.Forms.CheckBox
    Friend WithEvents cbS7RunService As System.Windows.Forms.CheckBox
    Friend WithEvents cbS7RunClient As System.Windows.Forms.CheckBox
    Friend WithEvents btnS3RefreshDriveList As System.Windows.Forms.Button
    Friend WithEvents btnS3RefreshSQLList As System.Windows.Forms.Button
    Friend WithEvents ToolTipRefresh As System.Windows.Forms.ToolTip
    Friend WithEvents tmrS5CompleteFlash As System.Windows.Forms.Timer
    Friend WithEvents tmrS5RefreshControls As System.Windows.Forms.Timer
    Friend WithEvents btnInstruction As System.Windows.Forms.Button
End Class
