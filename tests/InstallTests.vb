Imports System.IO
Imports SetupAllComponents
Imports Resources = SetupAllComponents.My.Resources.Resources

''' <summary>Step 5's prerequisites: downloaded from the download stand-in and run.</summary>
<Collection("Stand-ins")>
Public Class InstallTests

    Private ReadOnly _standIns As StandIns

    Public Sub New(standIns As StandIns)
        _standIns = standIns
    End Sub

    ''' <summary>A new instance that the WMI stand-in already lists, with only .NET 3.5 missing.</summary>
    Private Shared Sub ChooseNewInstanceMissingDotNet()
        MyStepsValues.CurrentStep = 3
        MyStepsValues.SQLName = ".\SQLEXPRESS"
        MyStepsValues.IsSetupDatabase = True
        MyStepsValues.IsSQLSetupNew = True
        MyStepsValues.IsInstalledDatabase = True
        MyStepsValues.IsSetupClient = False
        MyStepsValues.IsSetupService = False
        Common.MyInstallationParameters.IsInstalledFramework35 = False
        Common.MyInstallationParameters.IsInstalledPowerShell = True
        Dim downloads As New DirectoryInfo(Path.Combine(Common.FileMePath(), Resources.INSFolderNameDNF))
        ' Clears anything an earlier run downloaded, so the file found after Install can only come
        ' from this run.
        If downloads.Exists Then downloads.Delete(True)
    End Sub

    <Fact>
    Public Sub InstallDownloadsAndRunsAMissingPrerequisite()
        ChooseNewInstanceMissingDotNet()

        ' Zero means no message box was shown while Install ran; the Russian culture applies only
        ' during the call.
        WithRussianRegionalSettings(Sub() Assert.Equal(0, AnsweringMessageBoxes(Sub() Installation.Install())))

        Assert.Contains("Завершена загрузка файла ""dotnetfx35setup.exe""", Installation.JournalContent)
        Assert.Contains("Завершена установка дистрибутива ""dotnetfx35setup.exe"", код выхода программы = 0", Installation.JournalContent)
        Assert.True(File.Exists(Path.Combine(Common.FileMePath(), Resources.INSFolderNameDNF, "dotnetfx35setup.exe")))
        Assert.Contains("Установка завершена", File.ReadAllText(Common.FileMeFullName() & ".log.txt"))
    End Sub

    <Fact>
    Public Sub InstallTriesAMissingDownloadThreeTimes()
        ChooseNewInstanceMissingDotNet()
        Dim served = Path.Combine(_standIns.State, "downloads", "dotnetfx35setup.exe")
        File.Move(served, served & ".away")
        Try
            ' The failure shows exactly one message box, which is answered with OK because no
            ' answers are given.
            Assert.Equal(1, AnsweringMessageBoxes(Sub() Installation.Install()))
        Finally
            File.Move(served & ".away", served)
        End Try

        Dim journal = Installation.JournalContent
        ' Each of the three attempts writes its own numbered journal line.
        For tries = 1 To 3
            Assert.Contains(String.Format("Неудачно завершена попытка ({0}) из (3) загрузки файла ""dotnetfx35setup.exe""", tries), journal)
        Next
        Assert.Contains("Установка компонента завершена с ошибкой: Не удалось загрузить файл ""dotnetfx35setup.exe"": ", journal)
        ' After the download has failed, no installer run may be started.
        Assert.DoesNotContain("Запущена установка дистрибутива", journal)
    End Sub

End Class
