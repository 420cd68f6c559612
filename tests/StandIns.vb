Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-ins of stubs/standins.sh (SQL Server, download server, msiexec.exe) for the tests
''' of a collection, and points this process at them as stubs/run-wizard.sh points the wizard.
''' </summary>
Public Class StandIns
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly State As String = Path.Combine(Path.GetTempPath(), "setup-standins-tests")

    Public Sub New()
        ' Each test run starts from the same empty servers.
        If File.Exists(Path.Combine(State, "databases.xml")) Then File.Delete(Path.Combine(State, "databases.xml"))
        Run("start")
        Environment.SetEnvironmentVariable("NTLM_USER_FILE", Path.Combine(Root, "stubs", "ntlm-user.txt"))
        Environment.SetEnvironmentVariable("SQLSERVER_STANDIN_INSTANCES", Path.Combine(Root, "stubs", "instances.txt"))
        Environment.SetEnvironmentVariable("PATH", Path.Combine(State, "bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>What the SQL Server stand-in has printed so far.</summary>
    Public Function SqlServerLog() As String
        Using reader As New StreamReader(New FileStream(Path.Combine(State, "sqlserver.log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("stop")
    End Sub

    Private Sub Run(command As String)
        Using p = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Root, "stubs", "standins.sh"), command, State)) With {.UseShellExecute = False})
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("stubs/standins.sh " & command & " failed")
        End Using
    End Sub

    Private Shared Function FindRoot() As String
        Dim folder = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(folder.FullName, "stubs", "standins.sh"))
            folder = folder.Parent
        End While
        Return folder.FullName
    End Function

End Class

<CollectionDefinition("Stand-ins")>
Public Class StandInsCollection
    Implements ICollectionFixture(Of StandIns)
End Class

''' <summary>Drives Windows Forms from a test: pumps messages and answers the message boxes shown meanwhile.</summary>
Public Module UI

    ''' <summary>Pumps messages until the condition holds or the time is up; returns the condition.</summary>
    Public Function PumpUntil(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim deadline = Now.AddSeconds(seconds)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ''' <summary>Runs the work with Russian regional settings, other than the interface language, as on many Windows machines.</summary>
    Public Sub WithRussianRegionalSettings(work As Action)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
        Try
            work()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' Answers the message boxes that this thread shows while the work runs, in turn with the given
    ''' results, and returns how many were answered. A message box runs its own message loop on the
    ''' thread that shows it, where this timer goes on ticking.
    ''' </summary>
    Public Function AnsweringMessageBoxes(work As Action, ParamArray answers As DialogResult()) As Integer
        Dim answered = 0
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If f.GetType().Name <> "MessageBoxForm" Then Continue For
                        Dim answer = If(answered < answers.Length, answers(answered), DialogResult.OK)
                        Dim button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.DialogResult = answer)
                        answered += 1
                        If button IsNot Nothing Then button.PerformClick() Else f.DialogResult = answer
                    Next
                End Sub
            timer.Start()
            work()
        End Using
        Return answered
    End Function

End Module
