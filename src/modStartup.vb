' Starts the installer. Without administrator rights, it offers to relaunch itself elevated with
' the same arguments. With those rights, it exits if another copy of the same executable is
' running, registers itself for autostart, and, unless a "continue" argument is given, deletes
' saved settings and the log to start a fresh setup. It then shows the wizard form modally, saves
' the wizard state, and carries out the run-on-exit actions chosen on the last step.
Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess

Module modStartup

    <STAThread>
    Public Sub Main()

        Try

            Dim identity = System.Security.Principal.WindowsIdentity.GetCurrent()
            Dim principal = New System.Security.Principal.WindowsPrincipal(identity)

            If Not principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
                Dim userChoice As MsgBoxResult = MsgBox(
                    "Для запуска программы необходимы права администратора системы." + vbNewLine +
                    "Нажмите кнопку <OK> для перезапуска программы или кнопку <Отмена> для выхода.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "Параметры запуска программы")
                If userChoice = MsgBoxResult.Ok Then
                    Dim pi As New ProcessStartInfo
                    With pi
                        .FileName = Common.FileMeName()
                        .Verb = "runas"
                        .WindowStyle = ProcessWindowStyle.Normal
                        .WorkingDirectory = Common.FileMePath()
                        .Arguments = Join(My.Application.CommandLineArgs.ToArray(), " ")
                    End With
                    Process.Start(pi)
                    Exit Sub
                End If
            Else
                ' Waits a second before the duplicate check, so that an instance which is just
                ' finishing, such as the non-elevated one that started this process, has time to
                ' exit.
                Threading.Thread.Sleep(1000)
                For Each existingProcess As Process In System.Diagnostics.Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
                    ' Only a process with the same name and the same executable path counts as a
                    ' duplicate; this copy then leaves Main without doing anything else.
                    If existingProcess.Id <> Process.GetCurrentProcess.Id AndAlso existingProcess.MainModule.FileName = Process.GetCurrentProcess.MainModule.FileName Then Exit Sub
                Next

                Common.AutostartMe(True)

                Dim isContinueSetup As Boolean = False
                For Each arg In My.Application.CommandLineArgs
                    ' Any argument containing "continue" in any case, such as "/Continue", resumes
                    ' the previous run with its saved settings and log.
                    If Not String.IsNullOrEmpty(arg) AndAlso arg.ToLowerInvariant().Contains("continue") Then
                        isContinueSetup = True
                        Exit For
                    End If
                Next
                If Not isContinueSetup Then
                    Common.DeleteSettings(Common.FileMeName())

                    Dim oLogFile As New FileInfo(Common.FileMeFullName() + ".log.txt")
                    If oLogFile.Exists Then oLogFile.Delete()
                    oLogFile = Nothing

                End If

                Common.mainForm = New frmMain()
                Common.mainForm.ShowDialog()

                'save state variables
                MyStepsValues.SaveSettings()
            End If

            If MyStepsValues.OnExitRunClient Then Common.RunClient()
            If MyStepsValues.OnExitRunService Then Common.RunService()
            If MyStepsValues.OnExitExecuteCleanUp Then Common.ExecuteCleanUp()
            ' Once the wizard ends on its last step, the saved state is deleted, so a later
            ' "continue" start cannot resume the finished setup.
            If MyStepsValues.CurrentStep = MyStepsValues.maxStepNumber Then Common.DeleteSettings(Common.FileMeName())

        Catch ex As Exception
            MsgBox("Необработанное исключение: " & ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub

End Module
