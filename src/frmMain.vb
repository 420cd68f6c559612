' Drives a step-by-step installer wizard. A tab control with hidden headers shows one page per
' step, and the shared MyStepsValues object holds the current step number and every choice the
' user makes. The Back and Next buttons go through _ChangeStep, which moves MyStepsValues, shows
' the page and then runs MyStepsValues.EnterStep on a BackgroundWorker. When the worker completes,
' backgroundWorkerInitializeStep_Completed fills that step's controls and _SetNavigationControls
' re-reads which buttons are allowed. Each control handler writes its change straight back into
' MyStepsValues and refreshes the buttons, while ErrorProvider fields mark required inputs; timers
' poll Installation progress on step 5 and animate the current step's caption.
Imports System.ComponentModel

Partial Public Class frmMain

    ''' <summary>
    ''' One worker instance is reused for every step change; _ChangeStep disables all navigation
    ''' before starting it so a second click cannot call RunWorkerAsync while it is still busy, and
    ''' the buttons come back only through _SetNavigationControls in the completed handler.
    ''' </summary>
    Private WithEvents backgroundWorkerInitializeStep As BackgroundWorker
    ''' <summary>
    ''' Each validated control has its own ErrorProvider, so icon alignment, padding and blink style
    ''' can differ per control and clearing one error never touches another.
    ''' </summary>
    Private epgbS3SetupDB As ErrorProvider
    Private epdgvS3FoundSqlServers As ErrorProvider
    Private eptbS3SQLNetworkName As ErrorProvider
    Private eptbS3SQLNetworkUser As ErrorProvider
    Private eptbS3SQLNetworkPassword As ErrorProvider
    Private eptxtS6FullName As ErrorProvider
    Private eptxtS6FullCode As ErrorProvider

    Public Sub New()

        ' Этот вызов является обязательным для конструктора
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        backgroundWorkerInitializeStep = New BackgroundWorker
        ' The help button appears only when the help file exists in the FileMePath() folder at
        ' construction time; the click handler checks the file again before opening it.
        btnInstruction.Visible = New IO.FileInfo(IO.Path.Combine(FileMePath(), My.Resources.HelpFileName)).Exists

        ' Negative padding moves the error icon onto the control's own area instead of beside it;
        ' this provider never blinks, unlike the field-level ones below.
        epgbS3SetupDB = New ErrorProvider
        With epgbS3SetupDB
            .SetIconAlignment(gbS3SetupDB, ErrorIconAlignment.TopLeft)
            .SetIconPadding(gbS3SetupDB, -10)
            .BlinkRate = 500
            .BlinkStyle = ErrorBlinkStyle.NeverBlink
        End With

        epdgvS3FoundSqlServers = New ErrorProvider
        With epdgvS3FoundSqlServers
            .SetIconAlignment(dgvS3FoundSqlServers, ErrorIconAlignment.TopLeft)
            .SetIconPadding(dgvS3FoundSqlServers, -30)
            .BlinkRate = 500
            .BlinkStyle = ErrorBlinkStyle.AlwaysBlink
        End With

        eptbS3SQLNetworkName = New ErrorProvider
        With eptbS3SQLNetworkName
            .SetIconAlignment(tbS3SQLNetworkName, ErrorIconAlignment.MiddleLeft)
            .SetIconPadding(tbS3SQLNetworkName, -20)
            .BlinkRate = 250
            .BlinkStyle = ErrorBlinkStyle.AlwaysBlink
        End With

        eptbS3SQLNetworkUser = New ErrorProvider
        With eptbS3SQLNetworkUser
            .SetIconAlignment(tbS3SQLNetworkUser, ErrorIconAlignment.MiddleLeft)
            .SetIconPadding(tbS3SQLNetworkUser, -20)
            .BlinkRate = 250
            .BlinkStyle = ErrorBlinkStyle.AlwaysBlink
        End With

        eptbS3SQLNetworkPassword = New ErrorProvider
        With eptbS3SQLNetworkPassword
            .SetIconAlignment(tbS3SQLNetworkPassword, ErrorIconAlignment.MiddleLeft)
            .SetIconPadding(tbS3SQLNetworkPassword, -20)
            .BlinkRate = 250
            .BlinkStyle = ErrorBlinkStyle.AlwaysBlink
        End With

        eptxtS6FullName = New ErrorProvider
        With eptxtS6FullName
            .SetIconAlignment(txtS6FullName, ErrorIconAlignment.MiddleLeft)
            .SetIconPadding(txtS6FullName, -30)
            .BlinkRate = 500
            .BlinkStyle = ErrorBlinkStyle.AlwaysBlink
        End With

        eptxtS6FullCode = New ErrorProvider
        With eptxtS6FullCode
            .SetIconAlignment(txtS6FullCode, ErrorIconAlignment.MiddleLeft)
            .SetIconPadding(txtS6FullCode, -30)
            .BlinkRate = 500
            .BlinkStyle = ErrorBlinkStyle.AlwaysBlink
        End With

        ' Runs after InitializeComponent and before Load, so the MyStepsValues properties that
        ' Load copies into the controls are already set.
        MyStepsValues.Initialize()

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Window title: product name from resources plus the assembly version string.
        Me.Text = String.Format("Установка компонентов продукта ""{0}"", версия программы: {1}", My.Resources.ProductName, My.Application.Info.Version.ToString)

        ' блок инициализации controls
        ' перерисовка tabcontrol
        tabcSteps.DrawMode = TabDrawMode.OwnerDrawFixed  ' установка всем свойство owner draw
        ' Owner-draw button tabs with a fixed 1-pixel item height leave the tab headers
        ' practically invisible, so pages change only through SelectTab in _ShowCurrentStep;
        ' TabStop off keeps keyboard focus off the strip.
        tabcSteps.Appearance = TabAppearance.Buttons
        tabcSteps.ItemSize = New Size(0, 1)  ' делаем заголовки табов никакими
        tabcSteps.SizeMode = TabSizeMode.Fixed
        tabcSteps.TabStop = False
        rtbS1LicenseText.Rtf = My.Resources.Лицензионное_соглашение
        ' The radio button's designer text is a format template whose {0} receives the trial
        ' length in days; this runs once, because after formatting the placeholder is gone.
        rbS6TrialCode.Text = String.Format(rbS6TrialCode.Text, My.Resources.TrialPeriodLengthDays)  'Process parameters
        ' Generates a trial code from the trial length and the current time; the saved
        ' RegistrationTrialCode assigned further down replaces this text.
        txtS6TrialCode.Text = RegistrationCodes.GetTrial(CType(My.Resources.TrialPeriodLengthDays, Integer), Now)

        ' блок установки параметров из ранее сохраненных ресурсов
        cbS1LicenseAgreement.Checked = MyStepsValues.IsLicenseAgreementConfirmed
        ' Each assignment that changes Checked raises the control's CheckedChanged handler, which
        ' writes the value back into MyStepsValues and refreshes the navigation buttons.
        cbS2SetupClient.Checked = MyStepsValues.IsSetupClient
        cbS2SetupDatabase.Checked = MyStepsValues.IsSetupDatabase
        cbS2SetupService.Checked = MyStepsValues.IsSetupService
        ' Checking one SQL mode button raises rbS3SQLMode_CheckedChanged, which also sets SQLName
        ' and the SQL network fields and error icons for that mode.
        rbS3ExistingSQLLocal.Checked = MyStepsValues.IsSQLSetupExistingLocal
        rbS3NewSQL.Checked = MyStepsValues.IsSQLSetupNew
        rbS3ExistingSQLNetwork.Checked = MyStepsValues.IsSQLSetupExistingNet
        ' Checking a registration button runs rbS6Code_CheckedChanged, which rewrites the code and
        ' name boxes and, through their TextChanged handlers, the matching MyStepsValues fields;
        ' the box texts are assigned after the buttons for that reason.
        rbS6FullCode.Checked = MyStepsValues.RegistrationFullChecked
        rbS6TrialCode.Checked = MyStepsValues.RegistrationTrialChecked
        txtS6FullCode.Text = MyStepsValues.RegistrationFullCode
        txtS6FullName.Text = MyStepsValues.RegistrationFullName
        txtS6TrialCode.Text = MyStepsValues.RegistrationTrialCode
        cbS7RunClient.Checked = MyStepsValues.OnExitRunClient
        cbS7RunService.Checked = MyStepsValues.OnExitRunService
        cbS7ExecuteCleanUp.Checked = MyStepsValues.OnExitExecuteCleanUp

        ' Starts the caption animation driven by tmrLabelEffect_Tick.
        tmrLabelEffect.Start()

        ' установка шага
        _ChangeStep(Nothing, Nothing)
    End Sub

    Private Sub cbS1LicenseAgreement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbS1LicenseAgreement.CheckedChanged
        ' Stores the agreement choice and re-evaluates navigation, since moving past the license
        ' step depends on it.
        MyStepsValues.IsLicenseAgreementConfirmed = cbS1LicenseAgreement.Checked
        _SetNavigationControls()
    End Sub

    ''' <summary>
    ''' Shared by the three component check boxes; sender tells which one changed.
    ''' </summary>
    Private Sub cbSetup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbS2SetupClient.CheckedChanged, cbS2SetupDatabase.CheckedChanged, cbS2SetupService.CheckedChanged

        Dim cb As CheckBox = DirectCast(sender, CheckBox)

        '------------------------------------------------------------

        If cb.Checked Then
            ' New Font(font, style) replaces the whole style, so a checked box is bold only and an
            ' unchecked one strikeout only, never both.
            cb.Font = New Font(cb.Font, FontStyle.Bold)
        Else
            cb.Font = New Font(cb.Font, FontStyle.Strikeout)
        End If
        If cb Is cbS2SetupClient Then
            lblS2SetupClientDescription.Enabled = cb.Checked
        ElseIf cb Is cbS2SetupDatabase Then
            lblS2SetupDatabaseDescription.Enabled = cb.Checked
            ' Turning the database component off also disables the step 3 group box with the SQL
            ' and drive options.
            gbS3SetupDB.Enabled = cb.Checked
        ElseIf cb Is cbS2SetupService Then
            lblS2SetupServiceDescription.Enabled = cb.Checked
        End If

        '------------------------------------------------------------
        If sender Is cbS2SetupClient Then MyStepsValues.IsSetupClient = cbS2SetupClient.Checked
        ' Only the sender's flag is written, so the other two components' stored choices are left
        ' unchanged.
        If sender Is cbS2SetupDatabase Then MyStepsValues.IsSetupDatabase = cbS2SetupDatabase.Checked
        If sender Is cbS2SetupService Then MyStepsValues.IsSetupService = cbS2SetupService.Checked

        _SetNavigationControls()

    End Sub

    ''' <summary>
    ''' Keeps MyStepsValues.FixedDriveName in step with the drive combo box.
    ''' </summary>
    Private Sub cmbS3SelectedDrive_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbS3SelectedDrive.SelectedIndexChanged
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        If cmb.SelectedItem IsNot Nothing Then
            ' Items are DataRowView rows because the combo is bound to FoundFixedDrivesTable.
            Dim rowView As DataRowView = DirectCast(cmb.SelectedItem, DataRowView)
            Dim sel As String = CType(rowView.Item(0), String)
            If Not String.IsNullOrEmpty(sel) Then
                ' Keeps the text before the first "(", trimmed: a row reading "D: (Data)" stores
                ' "D:". Because empty entries are removed, a text starting with "(" keeps what
                ' follows it instead.
                MyStepsValues.FixedDriveName = sel.Split(New String() {"("}, StringSplitOptions.RemoveEmptyEntries)(0).Trim
            End If
        End If
    End Sub

    Private Sub btnS3RefreshDriveList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS3RefreshDriveList.Click
        ' A Nothing sender means the call came from the completed handler, so the existing table
        ' is rebound without scanning the drives again.
        If sender IsNot Nothing Then MyStepsValues.RefreshDriveList()
        '-------------------------------------------------------------
        ' попытка сохранения выбора
        Dim selectItem As String = MyStepsValues.FixedDriveName
        cmbS3SelectedDrive.DataSource = MyStepsValues.FoundFixedDrivesTable
        cmbS3SelectedDrive.DisplayMember = "Диск"
        '-------------------------------------------------------------
        If Not String.IsNullOrEmpty(selectItem) Then MyStepsValues.FixedDriveName = selectItem
        '-------------------------------------------------------------
        If Not String.IsNullOrEmpty(MyStepsValues.FixedDriveName) Then
            Dim i As Integer = 0
            For Each r As DataRow In MyStepsValues.FoundFixedDrivesTable.Rows
                ' Matches by substring, so a stored "D:" selects the row whose text is "D:
                ' (Data)"; i counts rows to turn the match into a combo index, and setting
                ' SelectedIndex again rewrites FixedDriveName from that row.
                If CType(r.Item("Диск"), String).Contains(MyStepsValues.FixedDriveName) Then
                    cmbS3SelectedDrive.SelectedIndex = i
                    Exit For
                End If
                i += 1
            Next
        Else
            ' With no remembered drive the first row is selected, which also stores its name
            ' through the selection handler.
            cmbS3SelectedDrive.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the SQL instance grid from MyStepsValues.FoundSQLServersTable; the grid is filled
    ''' by hand instead of bound.
    ''' </summary>
    Private Sub btnS3RefreshSQLList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS3RefreshSQLList.Click
        ' Clearing selection and rows raises SelectionChanged, whose handler resets
        ' MyStepsValues.SQLName.
        dgvS3FoundSqlServers.ClearSelection()
        dgvS3FoundSqlServers.Rows.Clear()
        dgvS3FoundSqlServers.Columns.Clear()
        '-----------------------------------------------------
        If sender IsNot Nothing Then
            Dim frm As New frmLongOperation("Выполняется опрос экземпляров SQL...", New frmLongOperation.WorkFunction(AddressOf MyStepsValues.RefreshFoundSQLServersList), False)
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        End If
        '-----------------------------------------------------
        If MyStepsValues.FoundSQLServersTable IsNot Nothing Then
            For Each c As DataColumn In MyStepsValues.FoundSQLServersTable.Columns
                Dim dgvColumn As DataGridViewColumn = Nothing
                ' Boolean columns become check box columns, others text columns; names copy the
                ' DataTable column names, which dgvS3FoundSqlServers_SelectionChanged reads by
                ' name ("Ошибка проверки" and "Экземпляр").
                If c.DataType Is GetType(Boolean) Then
                    dgvColumn = New DataGridViewCheckBoxColumn
                Else
                    dgvColumn = New DataGridViewTextBoxColumn
                End If
                dgvColumn.Name = c.ColumnName
                dgvColumn.HeaderText = c.ColumnName
                dgvColumn.ValueType = c.DataType
                dgvColumn.CellTemplate.ValueType = c.DataType
                dgvS3FoundSqlServers.Columns.Add(dgvColumn)
            Next
            '------------------------------------------------------
            For Each r As DataRow In MyStepsValues.FoundSQLServersTable.Rows
                ' ItemArray follows DataTable column order, which matches the grid columns added
                ' above in the same order.
                Dim rowIndex As Integer = dgvS3FoundSqlServers.Rows.Add(r.ItemArray)
                ' A DataRow error text is shown as the grid row's error icon and tooltip.
                If r.HasErrors Then
                    With dgvS3FoundSqlServers.Rows(rowIndex)
                        .ErrorText = r.RowError
                    End With
                End If
            Next
        End If
        dgvS3FoundSqlServers.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        dgvS3FoundSqlServers.Refresh()

    End Sub

    ''' <summary>
    ''' Shared by the three SQL mode radio buttons; a change in the group raises it for the button
    ''' being unchecked as well as the one being checked.
    ''' </summary>
    Private Sub rbS3SQLMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbS3ExistingSQLNetwork.CheckedChanged, rbS3ExistingSQLLocal.CheckedChanged, rbS3NewSQL.CheckedChanged
        ' сброс имени выбранного экземпляра SQL при изменении радиокнопки
        If rbS3ExistingSQLLocal.Checked Then
            dgvS3FoundSqlServers.ClearSelection()
            ' The null checks cover calls that arrive before the constructor creates the
            ' ErrorProviders, such as Checked values set during InitializeComponent.
            If epdgvS3FoundSqlServers IsNot Nothing Then
                epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "Необходимо выбрать экземпляр, прошедший проверку")
            End If
            ' Local mode drops any earlier instance name until a grid row that passed the check is
            ' selected.
            MyStepsValues.SQLName = ""
        Else
            If epdgvS3FoundSqlServers IsNot Nothing Then
                epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "")
            End If
        End If

        ' перезапись переменных окружения при изменении радиокнопки
        If rbS3ExistingSQLNetwork.Checked Then
            ' Network mode takes the server name and credentials straight from the text boxes;
            ' trusted connection is the inverse of the "not use trusted connection" box.
            MyStepsValues.SQLName = tbS3SQLNetworkName.Text
            MyStepsValues.SQLPassword = tbS3SQLNetworkPassword.Text
            MyStepsValues.SQLUser = tbS3SQLNetworkUser.Text
            MyStepsValues.SQLUseTrustedConnection = Not cbS3SQLNetworkNotUseTrustedConnection.Checked
            '------------------------------------------------------------------------------
            ' добавление ошибок инициализации
            If String.IsNullOrEmpty(tbS3SQLNetworkName.Text.Trim) Then eptbS3SQLNetworkName.SetError(tbS3SQLNetworkName, "Поле обязательно для заполнения!")
            ' User and password are required only when trusted connection is switched off; the
            ' server name is always required in this mode.
            If cbS3SQLNetworkNotUseTrustedConnection.Checked And String.IsNullOrEmpty(tbS3SQLNetworkPassword.Text.Trim) Then eptbS3SQLNetworkPassword.SetError(tbS3SQLNetworkPassword, "Поле обязательно для заполнения!")
            If cbS3SQLNetworkNotUseTrustedConnection.Checked And String.IsNullOrEmpty(tbS3SQLNetworkUser.Text.Trim) Then eptbS3SQLNetworkUser.SetError(tbS3SQLNetworkUser, "Поле обязательно для заполнения!")
            '------------------------------------------------------------------------------
        Else
            '------------------------------------------------------------------------------
            ' очистка имеющихся ошибок
            If eptbS3SQLNetworkName IsNot Nothing Then eptbS3SQLNetworkName.SetError(tbS3SQLNetworkName, "")
            If eptbS3SQLNetworkPassword IsNot Nothing Then eptbS3SQLNetworkPassword.SetError(tbS3SQLNetworkPassword, "")
            If eptbS3SQLNetworkUser IsNot Nothing Then eptbS3SQLNetworkUser.SetError(tbS3SQLNetworkUser, "")
            '------------------------------------------------------------------------------
        End If
        '------------------------------------------------------------------------------
        ' управление управляющими элементами dependces control
        dgvS3FoundSqlServers.Enabled = rbS3ExistingSQLLocal.Checked
        ' Each input is enabled only for the mode it belongs to; user and password also need
        ' trusted connection switched off.
        tbS3SQLNetworkName.Enabled = rbS3ExistingSQLNetwork.Checked
        cbS3SQLNetworkNotUseTrustedConnection.Enabled = rbS3ExistingSQLNetwork.Checked
        tbS3SQLNetworkPassword.Enabled = rbS3ExistingSQLNetwork.Checked And cbS3SQLNetworkNotUseTrustedConnection.Checked
        tbS3SQLNetworkUser.Enabled = rbS3ExistingSQLNetwork.Checked And cbS3SQLNetworkNotUseTrustedConnection.Checked
        ' проверка заполненности и задание errorprovider
        If (rbS3ExistingSQLLocal.Checked Or rbS3ExistingSQLNetwork.Checked Or rbS3NewSQL.Checked) Then
            ' The group box error stays visible until one of the three modes is chosen, and with
            ' none chosen no instance name is kept.
            If epgbS3SetupDB IsNot Nothing Then epgbS3SetupDB.SetError(gbS3SetupDB, "")
        Else
            If epgbS3SetupDB IsNot Nothing Then epgbS3SetupDB.SetError(gbS3SetupDB, "Необходимо выбрать опцию установки базы данных!")
            MyStepsValues.SQLName = ""
        End If

        '------------------------------------------------------------------------------
        ' задание переменных окружения
        If sender Is rbS3ExistingSQLLocal Then MyStepsValues.IsSQLSetupExistingLocal = rbS3ExistingSQLLocal.Checked
        ' Only the sender's flag is written; when one button unchecks another, the handler's
        ' second call records the other's state.
        If sender Is rbS3ExistingSQLNetwork Then MyStepsValues.IsSQLSetupExistingNet = rbS3ExistingSQLNetwork.Checked
        If sender Is rbS3NewSQL Then MyStepsValues.IsSQLSetupNew = rbS3NewSQL.Checked
        _SetNavigationControls()

    End Sub

    ''' <summary>
    ''' Runs on any change to the network server fields and re-checks all three required-field
    ''' errors each time, so the icons match the current checkbox state.
    ''' </summary>
    Private Sub SetupSQLNetworkControls_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbS3SQLNetworkName.TextChanged, cbS3SQLNetworkNotUseTrustedConnection.CheckedChanged, tbS3SQLNetworkPassword.TextChanged, tbS3SQLNetworkUser.TextChanged

        '--------------------------------------------
        ' задем поведение
        If String.IsNullOrEmpty(tbS3SQLNetworkName.Text.Trim) Then
            eptbS3SQLNetworkName.SetError(tbS3SQLNetworkName, "Поле обязательно для заполнения!")
        Else
            eptbS3SQLNetworkName.SetError(tbS3SQLNetworkName, "")
        End If

        If cbS3SQLNetworkNotUseTrustedConnection.Checked And String.IsNullOrEmpty(tbS3SQLNetworkPassword.Text.Trim) Then
            eptbS3SQLNetworkPassword.SetError(tbS3SQLNetworkPassword, "Поле обязательно для заполнения!")
        Else
            eptbS3SQLNetworkPassword.SetError(tbS3SQLNetworkPassword, "")
        End If

        If cbS3SQLNetworkNotUseTrustedConnection.Checked And String.IsNullOrEmpty(tbS3SQLNetworkUser.Text.Trim) Then
            eptbS3SQLNetworkUser.SetError(tbS3SQLNetworkUser, "Поле обязательно для заполнения!")
        Else
            eptbS3SQLNetworkUser.SetError(tbS3SQLNetworkUser, "")
        End If

        ' Credentials are editable only when trusted connection is switched off.
        tbS3SQLNetworkPassword.Enabled = cbS3SQLNetworkNotUseTrustedConnection.Checked
        tbS3SQLNetworkUser.Enabled = cbS3SQLNetworkNotUseTrustedConnection.Checked

        '------------------------------------------------------------------------
        ' задаем переменные окружения
        MyStepsValues.SQLName = tbS3SQLNetworkName.Text
        MyStepsValues.SQLPassword = tbS3SQLNetworkPassword.Text
        MyStepsValues.SQLUser = tbS3SQLNetworkUser.Text
        MyStepsValues.SQLUseTrustedConnection = Not cbS3SQLNetworkNotUseTrustedConnection.Checked
        _SetNavigationControls()

    End Sub

    ''' <summary>
    ''' Accepts a grid selection as the SQL instance only if the row passed the check.
    ''' </summary>
    Private Sub dgvS3FoundSqlServers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvS3FoundSqlServers.SelectionChanged

        Dim sql_server_row As DataGridViewRow
        '----------------------------------------------------------------------------------------------
        If dgvS3FoundSqlServers.SelectedRows.Count <> 0 Then
            sql_server_row = dgvS3FoundSqlServers.SelectedRows(0)
            ' Relies on the grid having a Boolean column named "Ошибка проверки"; a true value
            ' marks an instance that failed the check.
            If CType(sql_server_row.Cells("Ошибка проверки").Value, Boolean) Then
                ' имеется ошибка проверки
                dgvS3FoundSqlServers.ClearSelection()
                If epdgvS3FoundSqlServers IsNot Nothing Then
                    ' The "select a checked instance" error is shown only while local
                    ' existing-instance mode is chosen; in other modes the icon is cleared.
                    If MyStepsValues.IsSQLSetupExistingLocal Then
                        epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "Необходимо выбрать экземпляр, прошедший проверку")
                    Else
                        epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "")
                    End If

                End If
                MyStepsValues.SQLName = ""
            Else
                ' ошибок нет
                epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "")
                ' The instance name comes from the "Экземпляр" column of the selected row.
                MyStepsValues.SQLName = CType(sql_server_row.Cells("Экземпляр").Value, String)
            End If
        Else
            If epdgvS3FoundSqlServers IsNot Nothing Then
                If MyStepsValues.IsSQLSetupExistingLocal Then
                    epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "Необходимо выбрать экземпляр, прошедший проверку")
                Else
                    epdgvS3FoundSqlServers.SetError(dgvS3FoundSqlServers, "")
                End If

            End If
            MyStepsValues.SQLName = ""
        End If
        _SetNavigationControls()

    End Sub

    Private Sub tmrS5RefreshControls_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrS5RefreshControls.Tick
        ' вывод на экран состояния обработки
        With prbS5Install
            ' Maximum is set before Value so that a current value equal to the new total is
            ' accepted by the ProgressBar.
            .Maximum = Installation.StepTotal
            .Value = Installation.StepCurrent
        End With

        With prbS5Download
            .Maximum = Installation.DownloadSizeTotal
            .Value = Installation.DownloadSizeCurrent
        End With

        lblS5InstallDescription.Text = Installation.StepCurrentDescription
        lblS5DownloadDescription.Text = Installation.DownloadDescription
        ' Replaces the whole journal text on each tick with Installation.JournalContent.
        txtS5InstallDescription.Text = Installation.JournalContent
    End Sub

    Private Sub tmrS5CompleteFlash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrS5CompleteFlash.Tick
        ' Once step 5 allows moving on, each tick swaps text and background colours so the journal
        ' box blinks; otherwise it is held at lime-on-black.
        If MyStepsValues.CurrentStep = 5 And MyStepsValues.CanMoveNext Then
            ' инвертируем цвета
            With txtS5InstallDescription
                Dim clr As Color = .ForeColor
                .ForeColor = .BackColor
                .BackColor = clr
                .Refresh()
            End With
        Else
            ' устанавливаем стандартные
            With txtS5InstallDescription
                .ForeColor = Color.LimeGreen
                .BackColor = Color.Black
                .Refresh()
            End With

        End If

    End Sub

    '------------------------------------------------------------------------------
    ' шаг 6 обработка событий
    Private Sub rbS6Code_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbS6TrialCode.CheckedChanged, rbS6FullCode.CheckedChanged
        ' сброс переменных окружения при выборе демонстрационного кода
        If rbS6TrialCode.Checked Then
            ' A fresh trial code is generated every time trial mode is chosen, and the
            ' full-registration inputs are cleared, disabled and their errors removed.
            MyStepsValues.RegistrationTrialCode = RegistrationCodes.GetTrial(CType(My.Resources.TrialPeriodLengthDays, Integer), Now)
            txtS6TrialCode.Text = MyStepsValues.RegistrationTrialCode
            txtS6FullName.Text = String.Empty
            txtS6FullName.Enabled = False
            txtS6FullCode.Enabled = False
            '---------------------------------------------------------------------------
            ' сбрасываем проверку заполнения полей
            If eptxtS6FullName IsNot Nothing Then eptxtS6FullName.SetError(txtS6FullName, String.Empty)
            If eptxtS6FullCode IsNot Nothing Then eptxtS6FullCode.SetError(txtS6FullCode, String.Empty)
        End If
        '---------------------------------------------------------------------------
        If rbS6FullCode.Checked Then
            ' Full mode drops the trial code from both the box and MyStepsValues.
            txtS6TrialCode.Text = String.Empty
            MyStepsValues.RegistrationTrialCode = String.Empty
            ' очищаем тексты полных кодов и имени пользователя, сохраняя активность проверки
            txtS6FullName.Text = " " : txtS6FullName.Text = String.Empty : txtS6FullName.Enabled = True
            txtS6FullCode.Text = " " : txtS6FullCode.Text = String.Empty : txtS6FullCode.Enabled = True
        End If
        '---------------------------------------------------------------------------
        If sender Is rbS6FullCode Then MyStepsValues.RegistrationFullChecked = rbS6FullCode.Checked
        If sender Is rbS6TrialCode Then MyStepsValues.RegistrationTrialChecked = rbS6TrialCode.Checked

        _SetNavigationControls()
    End Sub

    Private Sub txtS6FullName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS6FullName.TextChanged
        If eptxtS6FullName IsNot Nothing Then
            ' A name of only spaces counts as empty.
            If String.IsNullOrEmpty(txtS6FullName.Text.Trim) Then
                eptxtS6FullName.SetError(txtS6FullName, "Заполните это поле именем пользователя или названием организации для регистрации")
            Else
                eptxtS6FullName.SetError(txtS6FullName, "")
            End If
        End If
        MyStepsValues.RegistrationFullName = txtS6FullName.Text
        _SetNavigationControls()
    End Sub

    Private Sub txtS6FullCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtS6FullCode.TextChanged
        If eptxtS6FullCode IsNot Nothing Then
            ' Spaces and dashes are ignored when checking for emptiness, so "--- -" shows the
            ' error; the text is still stored unchanged.
            If String.IsNullOrEmpty(txtS6FullCode.Text.Replace(" ", "").Replace("-", "").Trim) Then
                eptxtS6FullCode.SetError(txtS6FullCode, "Введите в это поле регистрационный код, полученный при покупке программы")
            Else
                eptxtS6FullCode.SetError(txtS6FullCode, "")
            End If
        End If
        MyStepsValues.RegistrationFullCode = txtS6FullCode.Text
        _SetNavigationControls()
    End Sub
    '-------------------------------------------------------------------------
    ' шаг 7
    Private Sub cbS7ExecuteCleanUp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbS7ExecuteCleanUp.CheckedChanged, cbS7RunService.CheckedChanged, cbS7RunClient.CheckedChanged
        ' обновляем последние задания
        If sender Is cbS7RunClient Then MyStepsValues.OnExitRunClient = cbS7RunClient.Checked
        ' Stores only the option that changed, then refreshes navigation.
        If sender Is cbS7RunService Then MyStepsValues.OnExitRunService = cbS7RunService.Checked
        If sender Is cbS7ExecuteCleanUp Then MyStepsValues.OnExitExecuteCleanUp = cbS7ExecuteCleanUp.Checked
        _SetNavigationControls()
    End Sub
    '----------------------------------------------------------------------------------

    Private Sub btnInstruction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstruction.Click
        ' Checks again that the help file exists, then opens it with the shell "Open" verb from
        ' its own folder.
        If New IO.FileInfo(IO.Path.Combine(FileMePath(), My.Resources.HelpFileName)).Exists Then
            Dim psi As New ProcessStartInfo
            With psi
                .FileName = IO.Path.Combine(FileMePath(), My.Resources.HelpFileName)
                .Verb = "Open"
                .WindowStyle = ProcessWindowStyle.Normal
                .WorkingDirectory = FileMePath()
            End With
            Process.Start(psi)
            ' Blocks the UI thread for two seconds after launching the viewer.
            System.Threading.Thread.Sleep(2000)
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' On the last step the button closes at once; on earlier steps it asks twice, the second
        ' time whether to run ExecuteCleanUp before closing.
        If MyStepsValues.CurrentStep <> MyStepsValues.maxStepNumber Then
            If MsgBox("Завершить работу программы установки ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                If MsgBox("Вы хотите удалить программу установки и все загруженные дистрибутивы ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ExecuteCleanUp()
                End If
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub backgroundWorkerInitializeStep_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles backgroundWorkerInitializeStep.DoWork
        ' Runs on a worker thread; e.Argument is the frmLongOperation on the first step-3 entry
        ' and Nothing otherwise, and controls are only updated afterwards in the completed
        ' handler.
        MyStepsValues.EnterStep(e.Argument)
    End Sub

    ''' <summary>
    ''' Called by Back, Next and once from Load with Nothing, where neither move runs and the saved
    ''' current step is just shown.
    ''' </summary>
    Private Sub _ChangeStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevStep.Click, btnNextStep.Click
        ' All navigation is disabled until the completed handler calls _SetNavigationControls, so
        ' no step change can start while the worker is busy.
        btnExit.Enabled = False
        btnNextStep.Enabled = False
        btnPrevStep.Enabled = False
        ' сначала показываем новый tabpage и запускаем инициализиующий Background worker
        If sender Is btnNextStep Then MyStepsValues.MoveNext()
        If sender Is btnPrevStep Then MyStepsValues.MovePrevious()

        ' The page is shown before the step's work starts, so the user sees it while EnterStep
        ' runs.
        _ShowCurrentStep()

        ' запускаем BackgroundWorker асинхронно; если MyStepsValues.IsSQLListWasRefreshed = False, то с окном ожидания
        If MyStepsValues.CurrentStep = 3 And Not MyStepsValues.IsSQLListWasRefreshed And MyStepsValues.IsSetupDatabase Then
            Dim longFrm As New frmLongOperation("Выполняется опрос экземпляров SQL...", New frmLongOperation.WorkFunction(AddressOf MyStepsValues.RefreshFoundSQLServersList), True)
            backgroundWorkerInitializeStep.RunWorkerAsync(longFrm)

            ' ShowDialog blocks here until the wait window closes.
            longFrm.ShowDialog()
            longFrm.Dispose()

            ' укщзываем, что список уже обновлялся, после первого опроса SQL серверов для уже выполненного шага
            MyStepsValues.IsSQLListWasRefreshed = True
            '---------------------------------------------------------------------
            ' выполняем команды backgroundWorkerInitializeStep_Completed,
            ' которые успел выполнить backgroundWorkerInitializeStep
            backgroundWorkerInitializeStep_Completed(Nothing, Nothing)
            '---------------------------------------------------------------------
        Else
            ' Every other step change runs EnterStep without an argument, and the completed event
            ' updates the page.
            backgroundWorkerInitializeStep.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Animates the current step's caption in the side panel. Each step RichTextBox keeps its state
    ''' in Tag as "step&lt;*&gt;name&lt;*&gt;description&lt;*&gt;index".
    ''' </summary>
    Private Sub tmrLabelEffect_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLabelEffect.Tick

        For Each c As Control In scMain.Panel1.Controls
            ' Only the box whose Tag starts with the current step number followed by "<*>" is
            ' animated; "1<*>" does not match a Tag starting "11<*>".
            If TypeOf c Is RichTextBox AndAlso Not String.IsNullOrEmpty(CType(c.Tag, String)) AndAlso CType(c.Tag, String).StartsWith(String.Format("{0}<*>", MyStepsValues.CurrentStep)) Then
                Dim rtBox As RichTextBox = CType(c, RichTextBox)
                Dim sTag As String = CType(rtBox.Tag, String)
                Dim values() As String = sTag.Split(New String() {"<*>"}, StringSplitOptions.RemoveEmptyEntries)
                '--------------------------------------------------------------------------------
                ' получаем значения
                If values.Length = 4 Then
                    '---------------------------------------------------------------
                    Dim stepNumber As Integer = CType(values(0), Integer)
                    Dim stepName As String = values(1)
                    Dim stepDescription As String = values(2)
                    Dim cIndex As Integer = CType(values(3), Integer)
                    ' Once the index passes the end of the name it wraps back to the first
                    ' character.
                    If cIndex > stepName.Length Then cIndex = 1
                    Dim sResult As String = String.Empty
                    Dim currentIndex As Integer = 1
                    ' The whole name is bold except the character at cIndex, wrapped in {\b0 ...}.
                    ' A space at that position is skipped by moving cIndex on, so for "Data base"
                    ' with index 5 the space stays bold and "b" at position 6 is unbolded instead.
                    For Each ch As Char In stepName.ToCharArray
                        If currentIndex = cIndex Then
                            If ch <> Space(1) Then
                                sResult &= "{\b0" & ch & "}"
                            Else
                                sResult &= ch
                                cIndex += 1
                            End If
                        Else
                            sResult &= ch
                        End If
                        currentIndex += 1
                    Next
                    rtBox.Rtf = "{\rtf\ansicpg1251{\b" & sResult & "}}"
                    ' The next tick unbolds the following character; the new index goes back into
                    ' Tag, which is the only place the animation state is kept.
                    cIndex += 1
                    rtBox.Tag = String.Format("{0}<*>{1}<*>{2}<*>{3}", stepNumber, stepName, stepDescription, cIndex)
                End If
                '--------------------------------------------------------------------------------
            End If
        Next

    End Sub

    ''' <summary>
    ''' Marks the current step's caption bold and the others normal, shows its name and description,
    ''' and selects its tab page.
    ''' </summary>
    Private Sub _ShowCurrentStep()
        '-----------------------------------------------------
        ' отображение текущего шага
        tmrLabelEffect.Stop()
        For Each c As Control In scMain.Panel1.Controls
            If TypeOf c Is RichTextBox Then
                Dim rtBox As RichTextBox = CType(c, RichTextBox)
                Dim sTag As String = CType(rtBox.Tag, String)
                If Not String.IsNullOrEmpty(sTag) Then
                    Dim values() As String = sTag.Split(New String() {"<*>"}, StringSplitOptions.RemoveEmptyEntries)
                    If values.Length = 4 Then
                        Dim stepNumber As Integer = CType(values(0), Integer)
                        Dim stepName As String = values(1)
                        Dim stepDescription As String = values(2)
                        If stepNumber = MyStepsValues.CurrentStep Then
                            ' The current step is bold and fills the header labels; every other
                            ' step is drawn with \b0, which also removes any animation leftover.
                            rtBox.Rtf = "{\rtf\ansicpg1251{\b" & stepName & "}}"
                            lblStepName.Text = stepName
                            lblStepDescription.Text = stepDescription
                        Else
                            rtBox.Rtf = "{\rtf\ansicpg1251{\b0" & stepName & "}}"
                        End If
                    End If
                End If
            End If
        Next

        ' On the last step the exit button is labelled "Завершить" (finish) instead of "Выход"
        ' (exit).
        If MyStepsValues.CurrentStep = MyStepsValues.maxStepNumber Then
            btnExit.Text = "Завершить"
        Else
            btnExit.Text = "Выход"
        End If

        tmrLabelEffect.Start()

        ' Tab pages must be named "Step" plus the step number for this lookup to find them.
        tabcSteps.SelectTab(String.Format("Step{0}", MyStepsValues.CurrentStep))

        ' Еще + для пятого шага здесь же запускаем фоновое задание начинающее постепенно менять
        ' цвет фрейма с результатами установки
        If MyStepsValues.CurrentStep = 5 Then
            ' On step 5 any earlier blinking stops, the journal colours reset, and progress
            ' polling starts; the completed handler stops the polling when EnterStep returns.
            tmrS5CompleteFlash.Stop()
            With txtS5InstallDescription
                .ForeColor = Color.LimeGreen
                .BackColor = Color.Black
            End With
            tmrS5RefreshControls.Start()
        End If

    End Sub

    ''' <summary>
    ''' Fills the page of the step just entered once EnterStep is done, on the UI thread, and always
    ''' ends by recomputing navigation.
    ''' </summary>
    Private Sub backgroundWorkerInitializeStep_Completed(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles backgroundWorkerInitializeStep.RunWorkerCompleted

        If MyStepsValues.CurrentStep = 3 Then
            ' A Nothing sender makes both refresh handlers rebind the current data without
            ' scanning drives or SQL instances again.
            btnS3RefreshDriveList_Click(Nothing, Nothing)
            btnS3RefreshSQLList_Click(Nothing, Nothing)
        End If

        If MyStepsValues.CurrentStep = 4 Then
            tbS4SetupSummary.Text = Installation.GetSummaryResult
        End If

        ' When step 5's work has returned, the final journal is shown, both bars are forced full
        ' with "Готово" (done) and "Выполнено" (completed), and the blinking starts.
        If MyStepsValues.CurrentStep = 5 Then
            tmrS5RefreshControls.Stop()
            txtS5InstallDescription.Text = Installation.JournalContent
            prbS5Download.Value = prbS5Download.Maximum
            lblS5DownloadDescription.Text = "Готово"
            lblS5InstallDescription.Text = "Выполнено"
            prbS5Install.Value = prbS5Install.Maximum
            tmrS5CompleteFlash.Start()
        Else
            ' Leaving step 5 stops both timers and restores the journal's normal colours.
            tmrS5CompleteFlash.Stop()
            tmrS5RefreshControls.Stop()
            With txtS5InstallDescription
                .ForeColor = Color.LimeGreen
                .BackColor = Color.Black
            End With
        End If

        If MyStepsValues.CurrentStep = 6 Then

            ' Re-applies the stored registration choices to the step 6 controls on every entry to
            ' that step.
            rbS6FullCode.Checked = MyStepsValues.RegistrationFullChecked
            rbS6TrialCode.Checked = MyStepsValues.RegistrationTrialChecked
            txtS6FullCode.Text = MyStepsValues.RegistrationFullCode
            txtS6FullName.Text = MyStepsValues.RegistrationFullName
            txtS6TrialCode.Text = MyStepsValues.RegistrationTrialCode

        End If

        If MyStepsValues.CurrentStep = MyStepsValues.maxStepNumber Then
            ' заполнение пользовательскими выборами + проверки
            cbS7RunClient.Checked = MyStepsValues.OnExitRunClient
            cbS7RunService.Checked = MyStepsValues.OnExitRunService
            cbS7ExecuteCleanUp.Checked = MyStepsValues.OnExitExecuteCleanUp

            ' Run-on-exit options can be disabled by MyStepsValues, for example when that
            ' component was not chosen for install.
            cbS7RunClient.Enabled = MyStepsValues.OnExitIsEnabledRunClient
            cbS7RunService.Enabled = MyStepsValues.OnExitIsEnabledRunService
        End If
        _SetNavigationControls()

    End Sub

    ''' <summary>
    ''' Sets the three buttons from MyStepsValues alone, so every rule for when a step may be left
    ''' is in that object; called after each change the user makes.
    ''' </summary>
    Private Sub _SetNavigationControls()
        btnExit.Enabled = MyStepsValues.CanExit
        btnNextStep.Enabled = MyStepsValues.CanMoveNext
        btnPrevStep.Enabled = MyStepsValues.CanMovePrevious
    End Sub
    
End Class
