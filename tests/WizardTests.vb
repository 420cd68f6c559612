Imports System.IO
Imports SetupAllComponents
Imports Resources = SetupAllComponents.My.Resources.Resources

''' <summary>The wizard's window and its steps, shown under Xvfb.</summary>
Public Class WizardTests

    ''' <summary>
    ''' These are the wizard's persisted user settings; ShowWizard writes into them before creating
    ''' frmMain, so the form starts from these values.
    ''' </summary>
    Private Shared ReadOnly Settings As Global.SetupAllComponents.My.MySettings = Global.SetupAllComponents.My.MySettings.Default

    ''' <summary>Shows the wizard on the given step with the given components chosen, as a resumed start does.</summary>
    Private Shared Function ShowWizard(stepNumber As Integer, Optional database As Boolean = False) As frmMain
        Settings.CurrentStep = stepNumber
        ' Only step 1 leaves the agreement unaccepted, which keeps Next disabled there.
        Settings.isLicenseAgreementConfirmed = stepNumber > 1
        Settings.isSetupClient = True
        Settings.isSetupDatabase = database
        Settings.isSetupService = True
        Dim form As New frmMain()
        form.Show()
        ' Pumps messages for up to 30 seconds until the wizard reports it may exit and the Exit
        ' button is enabled, which is taken here as the form having settled.
        Assert.True(PumpUntil(Function() MyStepsValues.CanExit AndAlso form.btnExit.Enabled))
        Return form
    End Function

    <Fact>
    Public Sub FreshStartDeletesTheSavedProgress()
        ' Where Mono's My.Settings keeps the wizard's progress: <local application data>\<Company>\
        ' <exe name>_Url_<hash>\user.config.
        Dim company = GetType(Common).Assembly.GetCustomAttributes(False).OfType(Of Reflection.AssemblyCompanyAttribute).Single().Company
        ' The 40 hex digits after _Url_ are arbitrary: DeleteSettings gets only the exe name, so
        ' the check passes only if it removes the folder whatever hash follows.
        Dim saved = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company,
                                 Common.FileMeName() & "_Url_0123456789abcdef0123456789abcdef01234567")
        Directory.CreateDirectory(saved)
        File.WriteAllText(Path.Combine(saved, "user.config"), "<configuration />")

        Common.DeleteSettings(Common.FileMeName())

        Assert.False(Directory.Exists(saved))
    End Sub

    <Fact>
    Public Sub SavedProgressKeepsTheSqlPasswordOutOfPlainText()
        MyStepsValues.CurrentStep = 3
        MyStepsValues.SQLPassword = "Setup2008"
        Try
            MyStepsValues.SaveSettings()
            ' The stored setting must not contain the password, yet LoadSettings must give it back
            ' unchanged.
            Assert.DoesNotContain("Setup2008", Settings.sqlPassword)

            MyStepsValues.SQLPassword = ""
            MyStepsValues.LoadSettings()
            Assert.Equal("Setup2008", MyStepsValues.SQLPassword)
        Finally
            ' Reset puts My.Settings back to its defaults, so the saved step and password don't
            ' carry into later tests.
            Settings.Reset()
        End Try
    End Sub

    <Fact>
    Public Sub Step1AllowsNextOnlyOnceTheAgreementIsAccepted()
        Using form = ShowWizard(1)
            Assert.Contains("ЛИЦЕНЗИОННОЕ СОГЛАШЕНИЕ", form.rtbS1LicenseText.Text)
            Assert.False(form.btnNextStep.Enabled)

            form.cbS1LicenseAgreement.Checked = True
            Assert.True(form.btnNextStep.Enabled)
            ' The step change completes only while messages are pumped, so the test waits for Next
            ' to come back enabled before reading the step.
            form.btnNextStep.PerformClick()

            Assert.True(PumpUntil(Function() form.btnNextStep.Enabled))
            Assert.Equal(2, MyStepsValues.CurrentStep)
            Assert.Equal("Step2", form.tabcSteps.SelectedTab.Name)
        End Using
    End Sub

    <Fact>
    Public Sub Step2AllowsNextOnlyWithAComponentChosen()
        Using form = ShowWizard(2)
            form.cbS2SetupClient.Checked = False
            form.cbS2SetupService.Checked = False
            Assert.False(form.btnNextStep.Enabled)

            ' The checkboxes write straight into MyStepsValues, with no Next click needed.
            form.cbS2SetupService.Checked = True
            Assert.True(form.btnNextStep.Enabled)
            Assert.True(MyStepsValues.IsSetupService)
            Assert.False(MyStepsValues.IsSetupClient)
        End Using
    End Sub

    <Fact>
    Public Sub Step4ShowsTheSummaryOfTheChosenComponents()
        Using form = ShowWizard(3)
            MyStepsValues.FixedDriveName = "D:\"
            ' Unchecking the service leaves only the client chosen, since ShowWizard chose no
            ' database.
            form.cbS2SetupService.Checked = False
            ' Chosen before the database component was deselected on step 2: no instance is checked.
            form.rbS3ExistingSQLLocal.Checked = True
            ' Moving on from step 3 shows no message box, even though an existing local instance
            ' is selected.
            Assert.Equal(0, AnsweringMessageBoxes(Sub() form.btnNextStep.PerformClick()))
            Assert.True(PumpUntil(Function() MyStepsValues.CurrentStep = 4 AndAlso form.btnNextStep.Enabled))

            Dim summary = form.tbS4SetupSummary.Text
            ' The version comes from the Windows Installer stub, which always reports
            ' 5.0.7601.17514.
            Assert.Contains("Версия Windows Installer - 5.0", summary)
            ' Each component heading is followed by CRLF and a tab before its status line.
            Assert.Contains("База данных:" & vbCrLf & vbTab & "Компонент не выбран для установки", summary)
            Assert.Contains("Интерфейс пользователя:" & vbCrLf & vbTab & "Приложение устанавливается на диск - <D:\>", summary)
            Assert.Contains("Служба системы:" & vbCrLf & vbTab & "Компонент не выбран для установки", summary)
        End Using
    End Sub

    <Fact>
    Public Sub SummaryOfANewInstanceListsTheMissingPrerequisites()
        Common.MyInstallationParameters.IsInstalledFramework35 = False
        Common.MyInstallationParameters.IsInstalledPowerShell = True
        MyStepsValues.IsSetupDatabase = True
        MyStepsValues.IsSQLSetupNew = True
        MyStepsValues.CurrentStep = 3
        ' GetSummary works from the shared values alone, without a form; the instance name matches
        ' what ExpressInstanceName gives when no instance is found.
        MyStepsValues.SQLName = ".\SyriRex"

        Installation.GetSummary()

        Dim summary = Installation.GetSummaryResult
        Assert.Contains("Устанавливается на новый экземпляр SQL 2008 Express R2", summary)
        Assert.Contains("Microsoft .Net Framework 3.5 SP 1 - компонент будет установлен", summary)
        ' Components already marked installed, such as PowerShell, are left out of the summary.
        Assert.DoesNotContain("Windows PowerShell", summary)
        Assert.DoesNotContain("Windows Installer - компонент будет обновлен", summary)
    End Sub

    <Fact>
    Public Sub RegistrationIsSkippedWhenTheDatabaseWasNotInstalled()
        MyStepsValues.IsSetupDatabase = True
        MyStepsValues.IsInstalledDatabase = False
        MyStepsValues.CurrentStep = 5

        MyStepsValues.MoveNext()

        ' With the database chosen but not installed, MoveNext from step 5 skips step 6 and lands
        ' on 7.
        Assert.Equal(7, MyStepsValues.CurrentStep)
    End Sub

    <Fact>
    Public Sub ExitAsksTwiceAndClosesTheWizard()
        Using form = ShowWizard(2)
            ' One box answered No keeps the wizard open.
            Assert.Equal(1, AnsweringMessageBoxes(Sub() form.btnExit.PerformClick(), DialogResult.No))
            Assert.True(form.Visible)

            ' This time two boxes appear in turn, the first answered Yes and the second No, and
            ' the window then closes.
            Assert.Equal(2, AnsweringMessageBoxes(Sub() form.btnExit.PerformClick(), DialogResult.Yes, DialogResult.No))
            Assert.True(PumpUntil(Function() Not form.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub CleanUpDeletesTheDownloadsTheHelpFileAndTheLog()
        Dim downloads = Path.Combine(Common.FileMePath(), Resources.INSFolderNameDNF)
        Directory.CreateDirectory(downloads)
        File.WriteAllText(Path.Combine(downloads, "dotnetfx35setup.exe"), "")
        Dim help = Path.Combine(Common.FileMePath(), Resources.HelpFileName)
        File.WriteAllText(help, "")
        ' Makes sure the log file exists before the clean-up runs.
        Common.LogEventToFile("cleanup test")

        ' The clean-up script is started last; Linux has no cmd.exe for it (README).
        WithRussianRegionalSettings(Sub() Record.Exception(Sub() Common.ExecuteCleanUp()))

        Assert.False(Directory.Exists(downloads))
        Assert.False(File.Exists(help))
        Assert.False(File.Exists(Common.FileMeFullName() & ".log.txt"))
        ' The script itself remains, because it is written before the start attempt that
        ' Record.Exception absorbs.
        Assert.True(File.Exists(Path.Combine(Common.FileMePath(), "cleanup.bat")))
    End Sub

    <Fact>
    Public Sub HelpButtonOpensTheHelpFile()
        Dim help = Path.Combine(Common.FileMePath(), Resources.HelpFileName)
        File.WriteAllText(help, "")
        Try
            Using form = ShowWizard(2)
                Assert.True(form.btnInstruction.Visible)
                ' Opening a document goes through the Windows shell, which Mono lacks: the click ends
                ' in Process.Start's error for the help file.
                Dim e = Record.Exception(Sub() form.btnInstruction.PerformClick())
                Assert.IsType(Of ComponentModel.Win32Exception)(e)
            End Using
        Finally
            ' Deleted in Finally, so the help file doesn't stay behind for other tests whatever
            ' the click did.
            File.Delete(help)
        End Try
    End Sub

    <Fact>
    Public Sub NewInstanceIsNamedAboveTheNumbersFound()
        MyStepsValues.FoundSQLServersTable = New DataTable()
        MyStepsValues.FoundSQLServersTable.Columns.Add("Экземпляр", GetType(String))
        ' An empty table gives the bare name.
        Assert.Equal("SyriRex", SQL.Common.ExpressInstanceName())

        MyStepsValues.FoundSQLServersTable.Rows.Add("SyriRex")
        MyStepsValues.FoundSQLServersTable.Rows.Add("SQLEXPRESS")
        MyStepsValues.FoundSQLServersTable.Rows.Add("SyriRex2")
        ' Worked case: with SyriRex, SQLEXPRESS and SyriRex2 listed, the next name is SyriRex3.
        Assert.Equal("SyriRex3", SQL.Common.ExpressInstanceName())
    End Sub

    <Fact>
    Public Sub TrialCodeCarriesTheDateAndTheTrialPeriod()
        Dim today = Now
        Dim code = RegistrationCodes.GetTrial(30, today)

        ' The code is 25 uppercase hex digits, read below as five groups of five; only the first
        ' three digits of each group carry checked values.
        Assert.Matches("^[0-9A-F]{25}$", code)
        Dim core = Function(part As Integer) Convert.ToInt32(code.Substring(part * 5, 3), 16)
        ' Day and month are checked modulo 100, so their three hex digits may hold extra hundreds;
        ' the year is stored whole, and three hex digits hold values up to 4095.
        Assert.Equal(today.Day, core(0) Mod 100)
        Assert.Equal(today.Month, core(1) Mod 100)
        Assert.Equal(today.Year, core(2))
        ' The first three digits of groups 3 and 4 join into six hex digits of seconds; 30 days is
        ' 2592000 seconds, hex 278D00, split as 278 and D00.
        Dim seconds = Convert.ToInt64(code.Substring(15, 3) & code.Substring(20, 3), 16)
        ' The allowed range runs from a minute short of 30 days up to 31 days.
        Assert.InRange(seconds, 30 * 86400L - 60, 31 * 86400L)
    End Sub

End Class
