' Holds the installer wizard's shared state as static members and decides how the wizard moves
' through its steps, numbered 1 to 7. Initialize restores saved state through LoadSettings, builds
' the SQL-instance and fixed-drive tables, and fills the drive table. SaveSettings writes the same
' state back, so a later run can resume at the step where it stopped. CanMoveNext, CanMovePrevious
' and CanExit read the per-step choices, while MoveNext, MovePrevious and EnterStep change
' CurrentStep and run each step's work. The SQL connection values accept writes only while
' CurrentStep is 3, so they must be changed before MoveNext advances the step.
Imports System.IO
Imports System.ServiceProcess

Public Class MyStepsValues

#Region "Значения"

    ''' <summary>
    ''' Bounds for CurrentStep; CanMoveNext and CanMovePrevious keep ordinary moves between them.
    ''' </summary>
    Public Const minStepNumber As Integer = 1
    Public Const maxStepNumber As Integer = 7

    ''' <summary>
    ''' Whether each component is already installed. These are restored by LoadSettings and saved by
    ''' SaveSettings. MoveNext and CanMovePrevious read the database flag, and EnterStep reads the
    ''' client and service flags to decide what the last steps offer.
    ''' </summary>
    Private Shared _IsInstalledDatabase As Boolean = False
    Private Shared _IsInstalledClient As Boolean = False
    Private Shared _IsInstalledService As Boolean = False

#End Region

#Region "Общее"

    Public Shared Property IsInstalledDatabase As Boolean
        Get
            Return _IsInstalledDatabase
        End Get
        Set(value As Boolean)
            _IsInstalledDatabase = value
        End Set
    End Property

    Public Shared Property IsInstalledClient As Boolean
        Get
            Return _IsInstalledClient
        End Get
        Set(value As Boolean)
            _IsInstalledClient = value
        End Set
    End Property

    Public Shared Property IsInstalledService As Boolean
        Get
            Return _IsInstalledService
        End Get
        Set(value As Boolean)
            _IsInstalledService = value
        End Set
    End Property

    Public Shared Property FoundFixedDrivesTable As DataTable
    Public Shared Property FoundSQLServersTable As DataTable
    ''' <summary>
    ''' True while EnterStep runs a step's work; while it is set, CanExit, CanMoveNext and
    ''' CanMovePrevious all return False.
    ''' </summary>
    Private Shared Property _IsStepInitializing As Boolean
    Public Shared Property IsSQLListWasRefreshed As Boolean
    ''' <summary>
    ''' Result of the last SQL instance enumeration, kept alongside the rows shown in
    ''' FoundSQLServersTable.
    ''' </summary>
    Private Shared Property _FoundSQLInstances As List(Of SQL.ExistingInstances.Instance)

    Public Shared Sub Initialize()

        LoadSettings()

        'sql servers table
        MyStepsValues.FoundSQLServersTable = New DataTable("SQLServers")
        With MyStepsValues.FoundSQLServersTable.Columns
            .Add("Экземпляр", GetType(String))
            .Add("Версия", GetType(String))
            .Add("Издание", GetType(String))
            ' RefreshFoundSQLServersList adds values in this column order; the fourth column marks
            ' instances whose check failed.
            .Add("Ошибка проверки", GetType(Boolean))
        End With

        'server drive list table
        MyStepsValues.FoundFixedDrivesTable = New DataTable("FixedDrives")
        With MyStepsValues.FoundFixedDrivesTable.Columns
            .Add("Диск", GetType(String))
        End With
        ' RefreshDriveList clones FoundFixedDrivesTable to get its columns, so it must be called
        ' only after the table above exists.
        RefreshDriveList()

    End Sub

#End Region

#Region "Шаги"

    ''' <summary>
    ''' LoadSettings overwrites it with the saved step.
    ''' </summary>
    Public Shared Property CurrentStep As Integer = minStepNumber

    Public Shared ReadOnly Property CanExit As Boolean
        Get
            Return Not _IsStepInitializing
        End Get
    End Property

    ''' <summary>
    ''' Forward moves are allowed only below step 7. Steps 1, 2, 3 and 6 add conditions, and other
    ''' steps need nothing more. Step 1 needs the licence accepted, and step 2 needs at least one
    ''' component chosen.
    ''' </summary>
    Public Shared ReadOnly Property CanMoveNext As Boolean
        Get
            Dim bResult As Boolean = CurrentStep + 1 <= maxStepNumber
            If bResult Then
                Select Case CurrentStep
                    Case 1 : bResult = IsLicenseAgreementConfirmed
                    Case 2 : bResult = IsSetupClient Or IsSetupDatabase Or IsSetupService
                    Case 3 'проверить наличие имен сетевых ресурсов
                        ' And binds tighter than Or, so choosing a new SQL install passes on its
                        ' own. An existing local or network server also needs a name and either a
                        ' trusted connection or both user and password. For example, a local
                        ' server named SQLEXPRESS without trusted connection, with user sa and an
                        ' empty password, gives False. When the database is not chosen, step 3
                        ' stays True.
                        If IsSetupDatabase Then bResult = IsSQLSetupNew Or (IsSQLSetupExistingLocal Or IsSQLSetupExistingNet) And Not String.IsNullOrEmpty(MyStepsValues.SQLName) And (MyStepsValues.SQLUseTrustedConnection Or (Not MyStepsValues.SQLUseTrustedConnection And Not String.IsNullOrEmpty(MyStepsValues.SQLUser) And Not String.IsNullOrEmpty(MyStepsValues.SQLPassword)))
                    Case 6
                        ' By the same precedence, a trial registration passes on its own, while a
                        ' full registration needs both a name and a code filled in.
                        bResult = RegistrationTrialChecked Or MyStepsValues.RegistrationFullChecked And Not String.IsNullOrEmpty(MyStepsValues.RegistrationFullName) And Not String.IsNullOrEmpty(MyStepsValues.RegistrationFullCode)
                End Select
            End If
            Return bResult And Not _IsStepInitializing
        End Get
    End Property

    ''' <summary>
    ''' Steps 5 and 6 never allow going back. At step 7, going back to step 6 is allowed only when
    ''' the database is chosen and installed and registration is not completed.
    ''' </summary>
    Public Shared ReadOnly Property CanMovePrevious As Boolean
        Get
            Dim bResult As Boolean = CurrentStep - 1 >= minStepNumber
            If CurrentStep = 5 Or CurrentStep = 6 Then bResult = False
            If CurrentStep = maxStepNumber Then bResult = _IsInstalledDatabase And IsSetupDatabase And Not RegistrationIsCompleted
            Return bResult And Not _IsStepInitializing
        End Get
    End Property

    Public Shared Sub MoveNext()

        ' The SQL setters ignore writes unless CurrentStep is 3. This normalisation must run
        ' before the step number changes below, and only when the database component is chosen.
        If CurrentStep = 3 And IsSetupDatabase Then
            ' A new install always targets the local Express instance, named from
            ' SQL.Common.ExpressInstanceName.
            If IsSQLSetupNew Then
                SQLName = ".\" & SQL.Common.ExpressInstanceName()
            Else
                If IsSQLSetupExistingLocal Then
                    SQLUser = String.Empty
                    SQLPassword = String.Empty
                    SQLUseTrustedConnection = True
                    ' A local instance chosen by name becomes a server name. The default instance
                    ' name MSSQLSERVER, in any case, becomes ".", and for example "SQLEXPRESS"
                    ' becomes ".\SQLEXPRESS". User and password are cleared first, so a local
                    ' server is always reached with a trusted connection.
                    If MyStepsValues.SQLName.ToLowerInvariant() = "mssqlserver" Then
                        MyStepsValues.SQLName = "."
                    Else
                        MyStepsValues.SQLName = String.Format(".\{0}", MyStepsValues.SQLName)
                    End If
                End If
                ' The connection is checked in a modal progress dialog. If the dialog does not end
                ' with Ok, MoveNext returns and the wizard stays on step 3, with the normalised
                ' values above already stored.
                Dim frmLongOperation As New frmLongOperation("Проверка подключения к SQL...", AddressOf SQL.Common.CheckSQLServer, False)
                frmLongOperation.ShowDialog()
                frmLongOperation.Dispose()
                Dim sqlInstance As SQL.ExistingInstances.Instance = frmLongOperation.SQLInstance
                If frmLongOperation.DialogResultCustom <> MsgBoxResult.Ok Then Exit Sub
                frmLongOperation = Nothing
                ' Records whether the server accepts only Windows authentication. This has to be
                ' set while CurrentStep is still 3, or the setter ignores it.
                SQLTrustedConnectionOnly = Not sqlInstance.SQLAuthorizationEnabled
            End If
        End If

        ' From step 5, registration (step 6) is skipped when the database is not chosen or not
        ' installed, and the wizard jumps straight to the last step without consulting
        ' CanMoveNext.
        If CurrentStep = 5 Then

            If Not IsSetupDatabase Or Not _IsInstalledDatabase Then
                CurrentStep = maxStepNumber
            Else
                CurrentStep = 6
            End If

        ElseIf CurrentStep = 6 Then

            ' RegistrationIsCompleted is cleared before the write. A failed or cancelled
            ' registration therefore leaves it False and keeps the wizard on step 6.
            RegistrationIsCompleted = False
            Dim frmLongOperation As New frmLongOperation("Выполняется регистрация программы...", AddressOf RegistrationCodes.WriteToDatabase, False)
            frmLongOperation.ShowDialog()
            frmLongOperation.Dispose()
            If frmLongOperation.DialogResultCustom <> MsgBoxResult.Ok Then Exit Sub
            frmLongOperation = Nothing
            RegistrationIsCompleted = True

            If CanMoveNext Then CurrentStep += 1

        Else

            If CanMoveNext Then CurrentStep += 1

        End If
    End Sub

    Public Shared Sub MovePrevious()
        If CanMovePrevious Then CurrentStep -= 1
    End Sub

    ''' <summary>
    ''' Runs the work for the step just entered. _IsStepInitializing is set around that work, so
    ''' every navigation and exit check returns False meanwhile. The argument is used only on step
    ''' 3: a frmLongOperation passed in has its delayed operation started before the drive list is
    ''' refreshed. Steps 4 and 5 build the summary and run the installation. Step 7 enables the
    ''' run-on-exit options only for components that are both chosen and installed.
    ''' </summary>
    Public Shared Sub EnterStep(ByVal asyncArgument As Object)

        _IsStepInitializing = True

        Select Case CurrentStep

            Case 3
                If Not (asyncArgument Is Nothing) AndAlso TypeOf asyncArgument Is frmLongOperation Then
                    Dim f As frmLongOperation = DirectCast(asyncArgument, frmLongOperation)
                    f.StartDelayedOperation()
                    f = Nothing
                End If
                RefreshDriveList()
            Case 4
                Installation.GetSummary()
            Case 5
                Installation.Install()
            Case 7
                OnExitIsEnabledRunClient = _IsInstalledClient And _IsSetupClient
                OnExitIsEnabledRunService = _IsInstalledService And _IsSetupService
        End Select

        _IsStepInitializing = False

    End Sub

#End Region

#Region "Шаг 7. Завершение."

    ''' <summary>
    ''' Options offered on the last step; modStartup's Main reads the OnExitRun and
    ''' OnExitExecuteCleanUp flags after the wizard form closes.
    ''' </summary>
    Public Shared Property OnExitRunClient As Boolean
    Public Shared Property OnExitRunService As Boolean
    Public Shared Property OnExitExecuteCleanUp As Boolean
    Public Shared Property OnExitIsEnabledRunClient As Boolean
    Public Shared Property OnExitIsEnabledRunService As Boolean
#End Region

#Region "Шаг 3. Подключения"

    Public Shared Property FixedDriveName As String

#End Region

#Region "Шаг 4. Агрегирование всех параграфов..."

    Public Shared Property SQLConnectionChecked As Boolean
    Public Shared Property RegistrationTrialCode As String
    Public Shared Property RegistrationFullName As String
    Public Shared Property RegistrationFullCode As String
    Public Shared Property RegistrationFullChecked As Boolean
    Public Shared Property RegistrationTrialChecked As Boolean
    ''' <summary>
    ''' Set by MoveNext at step 6 and by LoadSettings; CanMovePrevious reads it to block going back
    ''' from step 7 once registration is done.
    ''' </summary>
    Public Shared Property RegistrationIsCompleted As Boolean
    Public Shared Property IsSQLSetupExistingLocal As Boolean
    Public Shared Property IsSQLSetupNew As Boolean
    Public Shared Property IsSQLSetupExistingNet As Boolean
    Public Shared Property IsSetupClient As Boolean
    Public Shared Property IsSetupDatabase As Boolean
    Public Shared Property IsSetupService As Boolean

#End Region

#Region "Шаг 1. Лицензионное соглашение."

    Public Shared Property IsLicenseAgreementConfirmed As Boolean
    Private Shared _SQLName As String
    Private Shared _SQLUseTrustedConnection As Boolean
    Private Shared _SQLUser As String
    Private Shared _SQLPassword As String
    Private Shared _SQLTrustedConnectionOnly As Boolean

    ''' <summary>
    ''' Each SQL connection setter discards writes unless CurrentStep is 3, so these values are
    ''' fixed once the wizard leaves that step. LoadSettings writes the backing fields directly so
    ''' that restoring works at any saved step.
    ''' </summary>
    Public Shared Property SQLName As String
        Get
            Return _SQLName
        End Get
        Set(value As String)
            If CurrentStep <> 3 Then Exit Property
            _SQLName = value
        End Set
    End Property

    Public Shared Property SQLUseTrustedConnection As Boolean
        Get
            Return _SQLUseTrustedConnection
        End Get
        Set(value As Boolean)
            If CurrentStep <> 3 Then Exit Property
            _SQLUseTrustedConnection = value
        End Set
    End Property

    Public Shared Property SQLUser As String
        Get
            Return _SQLUser
        End Get
        Set(value As String)
            If CurrentStep <> 3 Then Exit Property
            _SQLUser = value
        End Set
    End Property

    Public Shared Property SQLPassword As String
        Get
            Return _SQLPassword
        End Get
        Set(value As String)
            If CurrentStep <> 3 Then Exit Property
            _SQLPassword = value
        End Set
    End Property

    Public Shared Property SQLTrustedConnectionOnly As Boolean
        Get
            Return _SQLTrustedConnectionOnly
        End Get
        Set(value As Boolean)
            If CurrentStep <> 3 Then Exit Property
            _SQLTrustedConnectionOnly = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Adds one row for each fixed drive: its root, its label and its free space as formatted by
    ''' Common.BytesToString. A drive whose free space cannot be read is skipped. Any other failure
    ''' is reported in the returned result's ErrorDescription instead of being thrown.
    ''' </summary>
    Public Shared Function RefreshDriveList() As Common.OperationResult
        Dim result As New Common.OperationResult
        Try
            ' A new table is filled, as this runs on the step's worker thread while the drive list
            ' is still bound to the old one; step 3 binds the new table when the work is done.
            FoundFixedDrivesTable = FoundFixedDrivesTable.Clone()

            For Each fsDrive As System.IO.DriveInfo In My.Computer.FileSystem.Drives
                If fsDrive.DriveType = IO.DriveType.Fixed Then
                    Dim availableFreeSpace As Long = 0
                    Try
                        availableFreeSpace = fsDrive.AvailableFreeSpace
                    Catch
                        Continue For
                    End Try
                    Dim driveLabel As String = fsDrive.VolumeLabel
                    ' A drive without a volume label is named after its root, for example "D:\"
                    ' becomes Диск "D".
                    If String.IsNullOrEmpty(driveLabel) Then driveLabel = String.Format("Диск ""{0}""", fsDrive.Name.Replace(":", String.Empty).Replace("\", String.Empty))
                    FoundFixedDrivesTable.Rows.Add(String.Format("{0} ({1}, свободно {2})", fsDrive.Name, driveLabel, Common.BytesToString(availableFreeSpace)))
                End If
            Next
        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Enumerates SQL instances and replaces the table's rows. IsSQLListWasRefreshed is cleared
    ''' first and set only after the loop finishes, so it stays False when enumeration or filling
    ''' fails. Instances whose check failed stay in the list, with their error stored as the row's
    ''' RowError.
    ''' </summary>
    Public Shared Function RefreshFoundSQLServersList() As Common.OperationResult
        Dim result As New Common.OperationResult
        _IsSQLListWasRefreshed = False
        Try
            _FoundSQLInstances = SQL.ExistingInstances.Enumerate

            FoundSQLServersTable.Rows.Clear()

            For Each sqlInstance As SQL.ExistingInstances.Instance In _FoundSQLInstances
                Dim rw As DataRow = FoundSQLServersTable.Rows.Add(sqlInstance.Name, sqlInstance.Version, sqlInstance.Edition, sqlInstance.IsError)
                If sqlInstance.IsError Then rw.RowError = sqlInstance.ErrorDescription
            Next
            _IsSQLListWasRefreshed = True
        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Copies saved values into the shared state. SQL connection values go straight to the backing
    ''' fields, bypassing the step-3 check in their setters. The password is decrypted with DPAPI
    ''' for the current Windows user, and a blank saved value gives an empty password.
    ''' </summary>
    Public Shared Sub LoadSettings()
        With My.Settings
            CurrentStep = .CurrentStep
            IsLicenseAgreementConfirmed = .isLicenseAgreementConfirmed
            IsSetupClient = .isSetupClient
            IsSetupDatabase = .isSetupDatabase
            IsSetupService = .isSetupService
            IsSQLSetupExistingLocal = .isSQLSetupExistingLocal
            IsSQLSetupNew = .isSQLSetupNew
            IsSQLSetupExistingNet = .isSQLSetupExistingNet
            _SQLName = .sqlName
            _SQLUser = .sqlUser
            _SQLPassword = If(String.IsNullOrWhiteSpace(.sqlPassword), String.Empty, Text.Encoding.UTF8.GetString(Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(.sqlPassword), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)))
            _SQLUseTrustedConnection = .sqlUseTrustedConnection
            _SQLTrustedConnectionOnly = .sqlTrustedConnectionOnly
            FixedDriveName = .FixedDriveName
            SQLConnectionChecked = .SQLConnectionChecked
            IsInstalledClient = .isInstalledClient
            IsInstalledDatabase = .isInstalledDatabase
            IsInstalledService = .isInstalledService
            RegistrationIsCompleted = .registrationIsCompleted
        End With

    End Sub

    ''' <summary>
    ''' Mirrors LoadSettings field by field; a value added to one must be added to the other, or it
    ''' will not survive a restart.
    ''' </summary>
    Public Shared Sub SaveSettings()
        With My.Settings
            .CurrentStep = CurrentStep
            .isLicenseAgreementConfirmed = IsLicenseAgreementConfirmed
            .isSetupClient = IsSetupClient
            .isSetupDatabase = IsSetupDatabase
            .isSetupService = IsSetupService
            .isSQLSetupExistingLocal = IsSQLSetupExistingLocal
            .isSQLSetupNew = IsSQLSetupNew
            .isSQLSetupExistingNet = IsSQLSetupExistingNet
            .sqlName = _SQLName
            .sqlUser = _SQLUser
            ' The password is saved encrypted for this Windows user, never as plain text.
            .sqlPassword = If(String.IsNullOrEmpty(_SQLPassword), String.Empty, Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(_SQLPassword), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)))
            .sqlUseTrustedConnection = _SQLUseTrustedConnection
            .sqlTrustedConnectionOnly = _SQLTrustedConnectionOnly
            .FixedDriveName = FixedDriveName
            .SQLConnectionChecked = SQLConnectionChecked
            .isInstalledClient = IsInstalledClient
            .isInstalledDatabase = IsInstalledDatabase
            .isInstalledService = IsInstalledService
            .registrationIsCompleted = RegistrationIsCompleted
            .Save()
        End With
    End Sub
End Class
