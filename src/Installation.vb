Imports SetupAllComponents.My.Resources.Resources

''' <summary>
''' Detects the host's Windows family, architecture, UI language, Windows Installer version and
''' installed prerequisites (the nested Parameters class), builds a text summary of the planned work
''' (GetSummary), and then runs the installation (Install). Install sizes StepTotal up front and
''' calls per-component routines. Each routine finds or downloads a distribution file through
''' _GetDownloadLinks and _DownloadFileWeb, runs an external installer, and checks whether Windows
''' needs a restart. Progress lives in shared properties (Step*, Download*, JournalContent) that
''' every routine overwrites as it goes, so each routine's StepCurrent increments must stay in line
''' with the StepTotal arithmetic in Install. All downloads share one WebClient, whose event
''' handlers signal _DownloadFileWeb through private shared fields. A required restart ends Install
''' immediately through _InstallRestart.
''' </summary>
Public Class Installation

#Region "Объявление типов и переменных"

    ''' <summary>
    ''' Snapshot of the host, filled once by the constructor. The rest of the class reads it through
    ''' MyInstallationParameters to pick download variants, to decide which prerequisites to
    ''' install, and to fill the summary.
    ''' </summary>
    Public Class Parameters

        ''' <summary>
        ''' Versions other than 5.1, 5.2, 6.0 and 6.1 stay Unknown. _GetDownloadLinks treats
        ''' WinVista and WinServer2008 alike when choosing OS-tagged links.
        ''' </summary>
        Public Enum OSFamilyType
            WinXP = 0
            WinServer2003 = 1
            WinVista = 2
            WinServer2008 = 3
            WinServer2008R2 = 4
            Win7 = 5
            Unknown = 6
        End Enum
        ''' <summary>
        ''' In _GetDownloadLinks, x32 drops keys tagged _x64 and x64 drops keys tagged _x86. Unknown
        ''' drops neither, so both variants stay in the link list.
        ''' </summary>
        Public Enum ArchitectureType
            x32 = 0
            x64 = 1
            Unknown = 2
        End Enum
        ''' <summary>
        ''' Chooses between links tagged _Rus and _Eng. There is no unknown member, so language
        ''' detection always lands on one of the two.
        ''' </summary>
        Public Enum LanguageType
            Russian = 0
            English = 1
        End Enum

        ''' <summary>
        ''' Set only by the constructor in the shown code, and read by GetSummary, Install and
        ''' _GetDownloadLinks.
        ''' </summary>
        Public Property OSFamily As OSFamilyType
        Public Property OSArchitecture As ArchitectureType
        Public Property OSLanguage As LanguageType

        ''' <summary>
        ''' Split from the Installer COM object's version string. GetSummary and Install both test
        ''' Major &lt;= 4 And Minor &lt; 5: for example 4.0 schedules the Windows Installer update,
        ''' while 4.5 or 5.0 does not.
        ''' </summary>
        Public Property WindowsInstallerMajor As Integer
        Public Property WindowsInstallerMinor As Integer

        ''' <summary>
        ''' True only when the .NET 3.5 registry key reports Install = 1 and, if an SP value exists,
        ''' SP = 1. False makes Install download and run the .NET package.
        ''' </summary>
        Public Property IsInstalledFramework35 As Boolean
        Public Property IsInstalledPowerShell As Boolean

#Region "Свойства только для чтения"
        ''' <summary>
        ''' Display text for the summary only. Unknown, or any value not listed, falls to the
        ''' Russian "unknown" label.
        ''' </summary>
        Public ReadOnly Property OSFamilyFullName As String
            Get
                Select Case OSFamily

                    Case OSFamilyType.Win7 : Return "Microsoft Windows 7"
                    Case OSFamilyType.WinServer2003 : Return "Microsoft Windows Server 2003"
                    Case OSFamilyType.WinServer2008 : Return "Microsoft Windows Server 2008"
                    Case OSFamilyType.WinServer2008R2 : Return "Microsoft Windows Server 2008 R2"
                    Case OSFamilyType.WinVista : Return "Microsoft Windows Vista"
                    Case OSFamilyType.WinXP : Return "Microsoft Windows XP"

                    Case Else
                        Return "Неизвестно"

                End Select

            End Get
        End Property
#End Region

        ''' <summary>
        ''' Each probe starts from a default that makes the installer act rather than skip: Unknown
        ''' family and architecture, and prerequisites not installed. A failed registry read
        ''' therefore leads to the component being installed.
        ''' </summary>
        Public Sub New()

            OSFamily = OSFamilyType.Unknown
            OSArchitecture = ArchitectureType.Unknown
            OSLanguage = LanguageType.Russian
            IsInstalledFramework35 = False
            IsInstalledPowerShell = False

            Dim registryValue As Object

            ' The version text has the form major.minor.build…, and only the first two numbers are
            ' used. Example: "6.1.7601" gives major 6 and minor 1, and the product name then
            ' decides between Windows 7 and Server 2008 R2. Other majors, or unlisted minors, keep
            ' Unknown.
            Select Case CInt(My.Computer.Info.OSVersion.Split("."c)(0))
                Case 5
                    If CInt(My.Computer.Info.OSVersion.Split("."c)(1)) = 1 Then
                        OSFamily = OSFamilyType.WinXP
                    ElseIf CInt(My.Computer.Info.OSVersion.Split("."c)(1)) = 2 Then
                        OSFamily = OSFamilyType.WinServer2003
                    End If
                Case 6
                    If CInt(My.Computer.Info.OSVersion.Split("."c)(1)) = 0 Then
                        ' Client and server releases share version 6.0 (and 6.1), so the full
                        ' product name is searched for "2008" to tell them apart.
                        If My.Computer.Info.OSFullName.ToLowerInvariant.Contains("2008") Then
                            OSFamily = OSFamilyType.WinServer2008
                        Else
                            OSFamily = OSFamilyType.WinVista
                        End If
                    ElseIf CInt(My.Computer.Info.OSVersion.Split("."c)(1)) = 1 Then
                        If My.Computer.Info.OSFullName.ToLowerInvariant.Contains("2008") Then
                            OSFamily = OSFamilyType.WinServer2008R2
                        Else
                            OSFamily = OSFamilyType.Win7
                        End If
                    End If

            End Select

            Try
                ' Reads the machine-wide PROCESSOR_ARCHITECTURE value stored in the registry,
                ' opened read-only, rather than this process's own environment.
                Using regKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager\Environment", False)

                    Dim processorArchitecture As String = CStr(regKey.GetValue("PROCESSOR_ARCHITECTURE"))
                    ' The comparison is case-insensitive; any other value keeps Unknown. A missing
                    ' key or value makes a call on Nothing throw inside the Try, which also yields
                    ' Unknown.
                    If processorArchitecture.ToLowerInvariant = "amd64" Then OSArchitecture = ArchitectureType.x64
                    If processorArchitecture.ToLowerInvariant = "x86" Then OSArchitecture = ArchitectureType.x32

                End Using
            Catch ex As Exception
                OSArchitecture = ArchitectureType.Unknown
            End Try

            ' Anything but a Russian installed UI culture counts as English. For example, "German
            ' (Germany)" gives English, so English-tagged download links are chosen.
            If Not My.Computer.Info.InstalledUICulture.EnglishName.ToLowerInvariant.Contains("russian") Then
                OSLanguage = LanguageType.English
            Else
                OSLanguage = LanguageType.Russian
            End If

            ' The version comes from the Windows Installer COM automation object, for example
            ' "4.5.6001.22159" giving 4 and 5. This call sits outside any Try, so a failure here
            ' propagates out of the constructor.
            Dim installerVersionParts As String() = CType(CreateObject("WindowsInstaller.Installer"), WindowsInstaller.Installer).Version.Split("."c)
            Me.WindowsInstallerMajor = CInt(installerVersionParts(0))
            Me.WindowsInstallerMinor = CInt(installerVersionParts(1))
            installerVersionParts = Nothing

            Try
                ' A missing key or Install value leaves False. Install = 1 with no SP value leaves
                ' True. Example: Install = 1 and SP = 0 gives False, so the 3.5 SP1 package is
                ' scheduled.
                Using regKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v3.5", False)

                    If regKey IsNot Nothing Then
                        registryValue = regKey.GetValue("Install")
                        If registryValue IsNot Nothing Then
                            Me.IsInstalledFramework35 = (CInt(registryValue) = 1)
                            If Me.IsInstalledFramework35 Then
                                registryValue = regKey.GetValue("SP")
                                If registryValue IsNot Nothing Then
                                    Me.IsInstalledFramework35 = (CInt(registryValue) = 1)
                                End If
                            End If
                        End If
                    End If

                End Using
            Catch ex As Exception
                ' Any read or conversion error counts as "not installed", which schedules the
                ' package.
                Me.IsInstalledFramework35 = False
            End Try

            Try
                ' Only Install = 1 under the PowerShell "1" key counts as installed; a missing key
                ' or value leaves False.
                Using regKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\PowerShell\1", False)

                    If regKey IsNot Nothing Then
                        registryValue = regKey.GetValue("Install")
                        If registryValue IsNot Nothing Then
                            Me.IsInstalledPowerShell = (CInt(registryValue) = 1)
                        End If
                    End If

                End Using
            Catch ex As Exception
                Me.IsInstalledPowerShell = False
            End Try

        End Sub

    End Class

#End Region

#Region "Расчет итогов для показа пользователю"

    ''' <summary>
    ''' Holds the text built by the most recent GetSummary call. Callers read it after calling the
    ''' method, and each call starts it afresh.
    ''' </summary>
    Public Shared GetSummaryResult As String
    ''' <summary>
    ''' Builds the summary in a fixed order (OS, database, client UI, service), separated by lines
    ''' of 80 asterisks, using the same prerequisite tests Install uses to count and run steps.
    ''' Besides building text, it gives SQLName a default when none was chosen, and Install and the
    ''' SQL Server setup later read that value.
    ''' </summary>
    Public Shared Sub GetSummary()

        GetSummaryResult = String.Empty

        GetSummaryResult = vbCrLf + "Операционная система:"
        ' Enum values are formatted by name: OSArchitecture prints "x64", "x32" or "Unknown", and
        ' OSLanguage prints "Russian" or "English".
        GetSummaryResult += vbCrLf + vbTab + String.Format("Семейство - {0}", MyInstallationParameters.OSFamilyFullName)
        GetSummaryResult += vbCrLf + vbTab + String.Format("Разрядность - {0}", MyInstallationParameters.OSArchitecture)
        GetSummaryResult += vbCrLf + vbTab + String.Format("Версия Windows Installer - {0}.{1}", MyInstallationParameters.WindowsInstallerMajor, MyInstallationParameters.WindowsInstallerMinor)
        GetSummaryResult += vbCrLf + vbTab + String.Format("Предпочитаемый язык дополнительно устанавливаемых компонентов - {0}", MyInstallationParameters.OSLanguage)

        GetSummaryResult += vbCrLf + vbCrLf + StrDup(80, "*")

        GetSummaryResult += vbCrLf + vbCrLf + "База данных:"
        ' Each component section prints either a "not selected" line or its details, based on
        ' MyStepsValues flags the same way Install does.
        If Not MyStepsValues.IsSetupDatabase Then
            GetSummaryResult += vbCrLf + vbTab + "Компонент не выбран для установки"
        Else

            If MyStepsValues.IsSQLSetupNew Then

                ' Side effect: an empty SQLName becomes the local instance path ".\" plus
                ' SQL.Common.ExpressInstanceName. The summary and the later install therefore use
                ' the same name.
                If String.IsNullOrEmpty(MyStepsValues.SQLName) Then MyStepsValues.SQLName = ".\" + SQL.Common.ExpressInstanceName

                GetSummaryResult += vbCrLf + vbTab + String.Format("Устанавливается на новый экземпляр SQL 2008 Express R2 - <{0}>, возможно, потребуется перезагрузка системы", MyStepsValues.SQLName)
                GetSummaryResult += vbCrLf + vbTab + String.Format("Компоненты сервера SQL устанавливаются на диск - <{0}>", MyStepsValues.FixedDriveName)

                ' Fixed size estimates in bytes, rendered by BytesToString. They are not read from
                ' the download links or the server.
                Dim lng_bytes As Long = 1082083096
                GetSummaryResult += vbCrLf + vbTab + vbTab + String.Format("Оценка объема загрузки дистрибутива: ~{0}", BytesToString(lng_bytes))

                ' Same test as Install. For example, Windows Installer 4.0 adds this line and its
                ' size estimate, while 4.5 does not.
                If (MyInstallationParameters.WindowsInstallerMajor <= 4) And (MyInstallationParameters.WindowsInstallerMinor < 5) Then
                    GetSummaryResult += vbCrLf + vbTab + "Windows Installer - компонент будет обновлен до версии 4.5, возможно, потребуется перезагрузка системы"

                    lng_bytes = 4691480
                    GetSummaryResult += vbCrLf + vbTab + vbTab + String.Format("Оценка объема загрузки дистрибутива: ~{0}", BytesToString(lng_bytes))
                End If

                ' Prerequisites are listed only inside the new-instance branch, because Install
                ' schedules them only there.
                If (Not MyInstallationParameters.IsInstalledFramework35) Then
                    GetSummaryResult += vbCrLf + vbTab + "Microsoft .Net Framework 3.5 SP 1 - компонент будет установлен, возможно, потребуется перезагрузка системы"

                    lng_bytes = 242743296
                    GetSummaryResult += vbCrLf + vbTab + vbTab + String.Format("Оценка объема загрузки дистрибутива: ~{0}", BytesToString(lng_bytes))
                End If


                If (Not MyInstallationParameters.IsInstalledPowerShell) Then
                    GetSummaryResult += vbCrLf + vbTab + "Windows PowerShell - компонент будет установлен, возможно, потребуется перезагрузка системы"

                    lng_bytes = 5422373
                    GetSummaryResult += vbCrLf + vbTab + vbTab + String.Format("Оценка объема загрузки дистрибутива: ~{0}", BytesToString(lng_bytes))
                End If

            Else
                ' For an existing instance no prerequisites or downloads are listed, only the
                ' instance name and a notice about the database named by the SQLDatabaseName
                ' resource.
                GetSummaryResult += vbCrLf + vbTab + String.Format("Устанавливается на существующий экземпляр SQL 2008 - <{0}>", MyStepsValues.SQLName)
                GetSummaryResult += vbCrLf + vbTab + String.Format("База данных '{0}' удаляется, в случае её наличия", My.Resources.SQLDatabaseName)
            End If

        End If

        '---------------------------------------------------------------------------

        GetSummaryResult += vbCrLf + vbCrLf + StrDup(80, "*")

        GetSummaryResult += vbCrLf + vbCrLf + "Интерфейс пользователя:"
        ' Client section: the drive shown is the same FixedDriveName that _InstallProductComponent
        ' uses to build the installation folder.
        If Not MyStepsValues.IsSetupClient Then
            GetSummaryResult += vbCrLf + vbTab + "Компонент не выбран для установки"
        Else

            GetSummaryResult += vbCrLf + vbTab + String.Format("Приложение устанавливается на диск - <{0}>", MyStepsValues.FixedDriveName)

            ' Fixed estimate for the client package, shown whatever file the links actually point
            ' to.
            Dim lng_bytes As Long = 15472128
            GetSummaryResult += vbCrLf + vbTab + vbTab + String.Format("Оценка объема загрузки дистрибутива: ~{0}", BytesToString(lng_bytes))

        End If

        '---------------------------------------------------------------------------

        GetSummaryResult += vbCrLf + vbCrLf + StrDup(80, "*")

        GetSummaryResult += vbCrLf + vbCrLf + "Служба системы:"
        ' Service section: it mentions a possible restart because _InstallProductComponent checks
        ' for one after the MSI runs.
        If Not MyStepsValues.IsSetupService Then
            GetSummaryResult += vbCrLf + vbTab + "Компонент не выбран для установки"
        Else

            GetSummaryResult += vbCrLf + vbTab + String.Format("Приложение устанавливается на диск - <{0}>", MyStepsValues.FixedDriveName)
            GetSummaryResult += vbCrLf + vbTab + "Возможно, потребуется перезагрузка системы"

            Dim lng_bytes As Long = 718848
            GetSummaryResult += vbCrLf + vbTab + vbTab + String.Format("Оценка объема загрузки дистрибутива: ~{0}", BytesToString(lng_bytes))

        End If

    End Sub

#End Region

#Region "Выполнение установки"

#Region "Объявление типов и переменных"

    ''' <summary>
    ''' StepTotal and StepCurrent form the overall progress. StepTotal is fixed at the start of
    ''' Install, and each helper raises StepCurrent once per sub-step.
    ''' </summary>
    Public Shared Property StepTotal As Integer
    Public Shared Property StepCurrent As Integer
    ''' <summary>
    ''' Short text for the current sub-step. Helpers set it to "Готово" or "Ошибка" when a sub-step
    ''' ends.
    ''' </summary>
    Public Shared Property StepCurrentDescription As String
    ''' <summary>
    ''' During a download these hold a percentage (total 100, current 0–100). Between steps they are
    ''' reset to 0 with an empty description.
    ''' </summary>
    Public Shared Property DownloadSizeTotal As Integer
    Public Shared Property DownloadSizeCurrent As Integer
    Public Shared Property DownloadDescription As String
    ''' <summary>
    ''' Gains one timestamped line per _AddJournalLine call and is cleared only at the start of
    ''' Install.
    ''' </summary>
    Public Shared Property JournalContent As String

    ''' <summary>
    ''' Size announced by the server for the current download, or -1 until a progress event supplies
    ''' it. _DownloadFileWeb compares it with the saved file's length to detect a truncated
    ''' download.
    ''' </summary>
    Private Shared _downloadTotalBytes As Long
    ''' <summary>
    ''' Set True before each download and cleared only by the completed handler. Both wait loops in
    ''' _DownloadFileWeb poll it.
    ''' </summary>
    Private Shared _downloadInProgress As Boolean
    ''' <summary>
    ''' Time of the last progress event. The stall timeout in _DownloadFileWeb counts from this
    ''' moment.
    ''' </summary>
    Private Shared _downloadLastProgress As Date
    ''' <summary>
    ''' Error reported by the completed handler for the current attempt; Nothing means the transfer
    ''' ended without an error.
    ''' </summary>
    Private Shared _downloadLastError As Exception

    ''' <summary>
    ''' One shared client is reused for every download, so only one transfer can run at a time. It
    ''' uses the system default proxy, and its no-cache policy forces a fresh transfer. WithEvents
    ''' wires its completion and progress events to the two handlers below.
    ''' </summary>
    Private Shared WithEvents _myWebClient As New Net.WebClient With _
        { _
            .UseDefaultCredentials = True, _
            .Proxy = Net.WebRequest.DefaultWebProxy, _
            .CachePolicy = New Net.Cache.RequestCachePolicy(Net.Cache.RequestCacheLevel.NoCacheNoStore) _
            }

#End Region

#Region "Загрузка файла из WEB по ресурсной ссылке"

    ''' <summary>
    ''' Tries each link in order until one yields a complete file. It turns the asynchronous
    ''' WebClient download into a blocking call by polling the shared fields while pumping messages
    ''' with DoEvents. A transfer with no progress event for more than 2 minutes is cancelled, and a
    ''' file whose length differs from the announced size counts as failed. A failed attempt's
    ''' partial file is deleted before the next link, and the Finally deletes it again if the final
    ''' result is not Success.
    ''' </summary>
    Private Shared Function _DownloadFileWeb(ByVal resourceLinks As String(), ByVal fileName As String) As OperationResult

        Dim result As New OperationResult

        Try

            ' An empty target name fails the whole call before any link is tried.
            If String.IsNullOrEmpty(fileName) Then
                Throw New Exception("Передано пустое имя файла для записи")
            End If

            'Если не удастся загрузить файл, то не выходим с ошибкой пока не перепробуем все ресурсные ссылки
            For Each resourceLink As String In resourceLinks

                ' Each link starts as Success; the Result check after the transfer decides whether
                ' to keep this file or move on to the next link.
                result.Result = OperationResult.ResultType.Success

                ' Blank entries are skipped without touching the client or the target file.
                If String.IsNullOrEmpty(resourceLink) Then
                    Continue For
                End If

                ' Resets per-attempt state. -1 means "size unknown", which keeps the size check
                ' below off unless a progress event supplies a size.
                _downloadLastError = Nothing
                _downloadInProgress = True
                _downloadTotalBytes = -1
                ' Makes sure no earlier transfer is still running on the shared client before a
                ' new one starts.
                _myWebClient.CancelAsync()
                ' Removes a leftover file from an earlier attempt, so the size check only ever
                ' sees this download.
                If My.Computer.FileSystem.FileExists(fileName) Then
                    My.Computer.FileSystem.DeleteFile(fileName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                End If

                ' FTP links log in anonymously; every other scheme uses the current user's default
                ' network credentials. Both settings are rewritten for each link because the
                ' client is shared.
                If resourceLink.StartsWith("ftp://") Then
                    _myWebClient.UseDefaultCredentials = False
                    _myWebClient.Credentials = New Net.NetworkCredential("Anonymous", "anonymous@setup.com")
                Else
                    _myWebClient.UseDefaultCredentials = True
                    _myWebClient.Credentials = Net.CredentialCache.DefaultNetworkCredentials
                End If

                ' Starts the transfer asynchronously. The completed and progress handlers update
                ' the shared fields that the loop below reads.
                _myWebClient.DownloadFileAsync(New Uri(resourceLink), fileName)

                _downloadLastProgress = Now
                ' Polls every 100 ms. DoEvents keeps the window responsive and lets queued
                ' messages, including the client's events when they are posted to this thread, be
                ' processed.
                While _downloadInProgress

                    Threading.Thread.Sleep(100)

                    ' Stall timeout: the progress handler keeps refreshing _downloadLastProgress,
                    ' so only a transfer that stays silent is cancelled. For example, a last event
                    ' at 10:00 with nothing after it is cancelled once DateDiff exceeds 2 minutes.
                    If Math.Abs(DateDiff(DateInterval.Minute, _downloadLastProgress, Now)) > 2 Then
                        _myWebClient.CancelAsync()
                        System.Windows.Forms.Application.DoEvents()
                        result.ErrorDescription = "Превышено время ожидания"
                        Exit While
                    End If

                    System.Windows.Forms.Application.DoEvents()
                End While

                ' A network error, or the cancellation recorded by the completed handler, becomes
                ' this attempt's error text.
                If _downloadLastError IsNot Nothing Then
                    result.ErrorDescription = _downloadLastError.Message
                End If

                ' Second wait: it cancels anything still running and waits until the completed
                ' handler clears the flag, so the next link never starts while the client is busy.
                _myWebClient.CancelAsync()
                System.Windows.Forms.Application.DoEvents()

                While _downloadInProgress
                    Threading.Thread.SpinWait(1)
                    System.Windows.Forms.Application.DoEvents()
                End While

                If My.Computer.FileSystem.FileExists(fileName) Then
                    ' Truncation check, skipped when no size was announced. Example: 1,000,000
                    ' bytes announced but 900,000 on disk gives an error, and the file is then
                    ' deleted.
                    If _downloadTotalBytes <> -1 AndAlso My.Computer.FileSystem.GetFileInfo(fileName).Length <> _downloadTotalBytes Then
                        result.ErrorDescription = "Размер загруженного файла не совпадает с заданным"
                    End If
                End If

                ' On failure the partial file is deleted and the next link is tried; on success no
                ' further links are used.
                If result.Result <> OperationResult.ResultType.Success Then
                    If My.Computer.FileSystem.FileExists(fileName) Then
                        My.Computer.FileSystem.DeleteFile(fileName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                    End If
                Else
                    Exit For
                End If

            Next

        Catch ex As Exception
            ' Exceptions such as an empty file name, a malformed URI or a failed delete end the
            ' whole loop; the Finally then removes any partial file.
            result.ErrorDescription = ex.Message
        Finally
            If result.Result <> OperationResult.ResultType.Success AndAlso My.Computer.FileSystem.FileExists(fileName) Then
                My.Computer.FileSystem.DeleteFile(fileName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
            End If
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Runs when a transfer ends in any way. It is the only place that clears _downloadInProgress,
    ''' which releases both wait loops in _DownloadFileWeb.
    ''' </summary>
    Private Shared Sub _myWebClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles _myWebClient.DownloadFileCompleted

        ' A cancellation, including the stall timeout's CancelAsync, is recorded as an error so
        ' the attempt is never treated as a success.
        If e.Cancelled Then
            _downloadLastError = New Exception("Загрузка отменена")

            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = "Загрузка отменена"
        Else
            ' e.Error is Nothing for a completed transfer. The progress display shows 100 of 100
            ' in this branch whether or not an error occurred.
            _downloadLastError = e.Error

            DownloadSizeTotal = 100
            DownloadSizeCurrent = 100
            DownloadDescription = "Загрузка выполнена"
        End If

        _downloadInProgress = False

    End Sub

    ''' <summary>
    ''' Refreshes the stall timer and the announced size on every event. It rewrites the progress
    ''' properties only when the whole percentage changes, so each file updates them at most about
    ''' 100 times.
    ''' </summary>
    Private Shared Sub _myWebClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles _myWebClient.DownloadProgressChanged

        ' Static keeps the last percentage across calls and across files. A new download whose
        ' first event carries the same percentage as the previous file's last event skips that
        ' update.
        Static lastProgressPercentage As Integer

        _downloadLastProgress = Now
        ' TotalBytesToReceive is -1 when the server sends no length, which keeps the size check in
        ' _DownloadFileWeb switched off.
        _downloadTotalBytes = e.TotalBytesToReceive

        If Not lastProgressPercentage = e.ProgressPercentage Then

            DownloadSizeTotal = 100
            DownloadSizeCurrent = e.ProgressPercentage
            ' Shows received and total bytes, both formatted by BytesToString.
            DownloadDescription = String.Format("Загружено {0} из {1}", BytesToString(e.BytesReceived), BytesToString(e.TotalBytesToReceive))

            lastProgressPercentage = e.ProgressPercentage

        End If


    End Sub

#End Region

#Region "Определение наименования файла загрузки в целевой папке"

    ''' <summary>
    ''' Builds a distinct list of URLs from resource entries whose key contains "link_". Each filter
    ''' word must appear in the key as "_word"; architecture, language and OS-family tags in the key
    ''' then drop variants that don't fit the detected host, unless the matching ignore flag is set.
    ''' A resource value may hold several URLs separated by ";", and these become fallback links for
    ''' _DownloadFileWeb.
    ''' </summary>
    Private Shared Function _GetDownloadLinks(ByVal filterWordsCSV As String, ByVal ignoreArchitecture As Boolean, ByVal ignoreLanguage As Boolean, ByVal ignoreOSFamily As Boolean) As List(Of String)

        Dim result As New List(Of String)
        Dim filterWordsSplit As String() = New String() {}

        ' Filter words are comma-separated, with empty pieces dropped. For example, "DNF,Full"
        ' requires both "_dnf" and "_full" in the key; an empty filter accepts every link key.
        If Not String.IsNullOrEmpty(filterWordsCSV) Then
            filterWordsSplit = filterWordsCSV.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        End If

        Dim linkValues As String()

        Dim isLinkMatch As Boolean

        ' Enumerates the resource set for the application culture, creating it or falling back to
        ' a parent culture's set when needed.
        For Each itemDictionary As DictionaryEntry In My.Resources.ResourceManager.GetResourceSet(My.Application.Culture, True, True)

            ' Keys are lowered before matching, so for example "Link_Abc_x64" is a candidate.
            If CStr(itemDictionary.Key).ToLower.Contains("link_") Then

                isLinkMatch = True

                If filterWordsSplit.Count > 0 Then
                    For Each comparator As String In filterWordsSplit
                        ' Every filter word must match; the first miss rejects the key and stops
                        ' checking further words.
                        If Not CStr(itemDictionary.Key).ToLower.Trim.Contains(String.Format("_{0}", comparator.ToLower.Trim)) Then
                            isLinkMatch = False
                            Exit For
                        End If
                    Next
                End If

                ' With x64 detected, keys tagged _x86 are dropped, and with x32 detected, keys
                ' tagged _x64 are dropped. Untagged keys always pass this test.
                If Not ignoreArchitecture Then
                    If CStr(itemDictionary.Key).ToLower.Trim.Contains("_x86".ToLower) And MyInstallationParameters.OSArchitecture = Parameters.ArchitectureType.x64 Then isLinkMatch = False
                    If CStr(itemDictionary.Key).ToLower.Trim.Contains("_x64".ToLower) And MyInstallationParameters.OSArchitecture = Parameters.ArchitectureType.x32 Then isLinkMatch = False
                End If

                ' Same rule for _rus and _eng against the detected language: an English host drops
                ' _rus keys, and a Russian host drops _eng keys.
                If Not ignoreLanguage Then
                    If CStr(itemDictionary.Key).ToLower.Trim.Contains("_Rus".ToLower) And MyInstallationParameters.OSLanguage = Parameters.LanguageType.English Then isLinkMatch = False
                    If CStr(itemDictionary.Key).ToLower.Trim.Contains("_Eng".ToLower) And MyInstallationParameters.OSLanguage = Parameters.LanguageType.Russian Then isLinkMatch = False
                End If

                ' OS filtering applies only to keys still matching and carrying an _xp, _vista or
                ' _srv2003 tag. Such a key stays only if its tag fits the host: on Server 2008
                ' only "_vista" keys stay, and on Windows 7, Server 2008 R2 or Unknown every
                ' tagged key is dropped.
                If Not ignoreOSFamily And isLinkMatch And _
                    (CStr(itemDictionary.Key).ToLower.Trim.Contains("_XP".ToLower) Or _
                    CStr(itemDictionary.Key).ToLower.Trim.Contains("_Vista".ToLower) Or _
                    CStr(itemDictionary.Key).ToLower.Trim.Contains("_Srv2003".ToLower)) Then
                    Select Case MyInstallationParameters.OSFamily
                        Case Parameters.OSFamilyType.WinXP : isLinkMatch = CStr(itemDictionary.Key).ToLower.Trim.Contains("_XP".ToLower)
                        Case Parameters.OSFamilyType.WinVista, Parameters.OSFamilyType.WinServer2008 : isLinkMatch = CStr(itemDictionary.Key).ToLower.Trim.Contains("_Vista".ToLower)
                        Case Parameters.OSFamilyType.WinServer2003 : isLinkMatch = CStr(itemDictionary.Key).ToLower.Trim.Contains("_Srv2003".ToLower)
                        Case Else : isLinkMatch = False
                    End Select
                End If

                If isLinkMatch Then

                    ' Pieces are trimmed, empty ones skipped and duplicates ignored, so a URL
                    ' listed under two keys is tried only once.
                    linkValues = CStr(itemDictionary.Value).Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

                    For Each linkValue As String In linkValues
                        linkValue = linkValue.Trim
                        If Not String.IsNullOrEmpty(linkValue) AndAlso Not result.Contains(linkValue) Then
                            result.Add(linkValue)
                        End If
                    Next

                End If

            End If

        Next

        ' Order follows the resource-set enumeration, then the order of URLs inside each value. An
        ' empty list means nothing matched.
        Return result

    End Function

    ''' <summary>
    ''' Returns the file-name part of the first host-matching link; for example, a link ending in
    ''' "/dir/setup.exe" gives "setup.exe". Returns an empty string when no link matches.
    ''' </summary>
    Private Shared Function _GetFileNameFromDownloadLinks(ByVal filterWordsCSV As String) As String

        Dim result As String = String.Empty

        For Each link As String In _GetDownloadLinks(filterWordsCSV, False, False, False)

            If Not String.IsNullOrEmpty(link) Then

                link = link.Trim
                ' Splitting on "/" with empty entries removed keeps a trailing slash from
                ' producing an empty name.
                Dim link_splited As String() = link.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)
                If link_splited.Count > 0 Then
                    result = link_splited.ElementAt(link_splited.Count - 1)
                    Exit For
                End If
                link_splited = Nothing

            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Unlike the single-name variant, this ignores architecture, language and OS tags. It
    ''' therefore lists every distinct file name any variant of the component could have, which
    ''' _InstallSQLServerExpress uses to find a package already present under any variant's name.
    ''' </summary>
    Private Shared Function _GetFileNamesFromDownloadLinks(ByVal filterWordsCSV As String) As String()

        Dim result As New List(Of String)
        Dim downloadLinks As List(Of String) = _GetDownloadLinks(filterWordsCSV, True, True, True)

        For Each link As String In downloadLinks

            If Not String.IsNullOrEmpty(link) Then

                link = link.Trim
                Dim link_splited As String() = link.Split(New String() {"/"}, StringSplitOptions.RemoveEmptyEntries)
                ' Several links can share a file name (mirrors of the same package), so names are
                ' deduplicated.
                If link_splited.Count > 0 AndAlso Not result.Contains(link_splited.ElementAt(link_splited.Count - 1)) Then
                    result.Add(link_splited.ElementAt(link_splited.Count - 1))
                End If
                link_splited = Nothing

            End If

        Next

        Return result.ToArray

    End Function

#End Region

#Region "Определение порядка установки"

    ''' <summary>
    ''' Runs the whole installation synchronously. It first sizes StepTotal from the same flags the
    ''' helpers check, then installs in order: Windows Installer, .NET Framework 3.5, PowerShell,
    ''' SQL Server Express, the database, the client and the service. A component error is written
    ''' to the journal and installation goes on. A required restart calls _InstallRestart and
    ''' returns at once, leaving the remaining steps undone.
    ''' </summary>
    Public Shared Sub Install()

        ' Resets all progress state, so the properties describe only this run.
        StepTotal = 1
        StepCurrent = 0
        StepCurrentDescription = String.Empty
        DownloadSizeTotal = 0
        DownloadSizeCurrent = 0
        DownloadDescription = String.Empty
        JournalContent = String.Empty

        ' The step budget must equal the StepCurrent increments the helpers make: base 1, database
        ' 1, a new SQL Server instance 4 (check, extract, install, restart check), and each
        ' missing prerequisite 3. Example with a new instance, all three prerequisites missing,
        ' and both service and client: 1+1+4+3+3+3+5+6 = 26.
        If MyStepsValues.IsSetupDatabase Then
            StepTotal += 1
            If MyStepsValues.IsSQLSetupNew Then
                'Создание папки для хранения установочных файлов + подготовка ссылок на загружаемые файлы
                StepTotal += 4
                If Not MyInstallationParameters.IsInstalledFramework35 Then
                    StepTotal += 3 'Загрузка, установка и удаление файла
                End If
                If Not MyInstallationParameters.IsInstalledPowerShell Then
                    StepTotal += 3 'Загрузка, установка и удаление файла
                End If
                ' Same Windows Installer test as GetSummary, so the summary and the step count
                ' agree.
                If (MyInstallationParameters.WindowsInstallerMajor <= 4) And (MyInstallationParameters.WindowsInstallerMinor < 5) Then
                    StepTotal += 3 'Загрузка, установка и удаление файла
                End If
            End If
        End If

        ' Service: check, uninstall, install and restart check, plus configuration when the
        ' database is installed too.
        If MyStepsValues.IsSetupService Then
            'Загрузка + Удаление + Копирование + Запуск (+ Конфигурация при установке базы данных)
            StepTotal = StepTotal + 4
            If MyStepsValues.IsSetupDatabase Then StepTotal += 1
        End If

        ' Client: one step more than the service, for clearing the old version's settings.
        If MyStepsValues.IsSetupClient Then
            'Загрузка + Удаление + очистка настроек + Копирование + Запуск (+ Конфигурация при установке базы данных)
            StepTotal = StepTotal + 5
            If MyStepsValues.IsSetupDatabase Then StepTotal += 1
        End If

        ' Collected across all components, so one final message can report that something failed.
        Dim hasErrors As Boolean = False

        ' This first counted step only writes to the journal; it accounts for the base 1 in
        ' StepTotal.
        StepCurrent += 1
        StepCurrentDescription = "Определение порядка установки компонентов"
        DownloadSizeTotal = 0
        DownloadSizeCurrent = 0
        DownloadDescription = String.Empty
        _AddJournalLine("Производится создание скрипта установки компонентов")

        StepCurrentDescription = "Готово"
        DownloadSizeTotal = 0
        DownloadSizeCurrent = 0
        DownloadDescription = String.Empty
        _AddJournalLine(vbTab + "Завершено успешно")

        If MyStepsValues.IsSetupDatabase Then

            If MyStepsValues.IsSQLSetupNew Then

                'Установка установщика Windows
                If (MyInstallationParameters.WindowsInstallerMajor <= 4) And (MyInstallationParameters.WindowsInstallerMinor < 5) Then

                    ' Each prerequisite is installed only when detection found it missing. An
                    ' error is journaled, yet a restart request is still honoured afterwards and
                    ' ends Install.
                    Dim result_internal As OperationResult = _InstallSQLExpressComponent("WI")

                    If result_internal.Result = OperationResult.ResultType.Error Then
                        StepCurrentDescription = "Готово"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty
                        _AddJournalLine("Установка компонента завершена с ошибкой: " + result_internal.Description)
                        hasErrors = True
                    End If

                    ' Install stops here; the remaining components run only when the setup program
                    ' is started again.
                    If result_internal.IsRestartRequired Then
                        _InstallRestart()
                        Exit Sub
                    End If

                    result_internal = Nothing

                End If

                'Установка Microsoft .NET Framework 3.5
                If Not MyInstallationParameters.IsInstalledFramework35 Then

                    ' The .NET step runs after the Windows Installer step in this order; a restart
                    ' requested by the previous step would already have returned.
                    Dim result_internal As OperationResult = _InstallSQLExpressComponent("DNF")

                    If result_internal.Result = OperationResult.ResultType.Error Then
                        StepCurrentDescription = "Готово"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty
                        _AddJournalLine("Установка компонента завершена с ошибкой: " + result_internal.Description)
                        hasErrors = True
                    End If

                    If result_internal.IsRestartRequired Then
                        _InstallRestart()
                        Exit Sub
                    End If

                    result_internal = Nothing

                End If

                'Установка Windows PowerShell
                If Not MyInstallationParameters.IsInstalledPowerShell Then

                    Dim result_internal As OperationResult = _InstallSQLExpressComponent("WPS")

                    If result_internal.Result = OperationResult.ResultType.Error Then
                        StepCurrentDescription = "Готово"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty
                        _AddJournalLine("Установка компонента завершена с ошибкой: " + result_internal.Description)
                        hasErrors = True
                    End If

                    If result_internal.IsRestartRequired Then
                        _InstallRestart()
                        Exit Sub
                    End If

                    result_internal = Nothing

                End If

                'Установка Microsoft SQL Server Express 2008 R2
                If Not SQL.ExistingInstances.IsExists(MyStepsValues.SQLName) Then

                    ' Skipped when SQL.ExistingInstances reports that an instance with the chosen
                    ' name exists. The prerequisites above are tested independently of this check.
                    Dim result_internal As OperationResult = _InstallSQLServerExpress()

                    If result_internal.Result = OperationResult.ResultType.Error Then
                        StepCurrentDescription = "Готово"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty
                        _AddJournalLine("Установка компонента завершена с ошибкой: " + result_internal.Description)
                        hasErrors = True
                    End If

                    If result_internal.IsRestartRequired Then
                        _InstallRestart()
                        Exit Sub
                    End If

                    result_internal = Nothing

                End If

            End If

            'Установка базы данных
            If Not MyStepsValues.IsInstalledDatabase Then

                ' Runs for both new and existing instances, but only while IsInstalledDatabase is
                ' False, since success sets that flag.
                StepCurrentDescription = "Установка базы данных"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine("Запуск процедуры установки базы данных")

                Dim result_internal As OperationResult = SQL.Common.SetupDatabase

                ' Counts the database step from the "database 1" in StepTotal, whatever the
                ' outcome.
                StepCurrent += 1

                If result_internal.Result = OperationResult.ResultType.Error Then
                    StepCurrentDescription = "Готово"
                    DownloadSizeTotal = 0
                    DownloadSizeCurrent = 0
                    DownloadDescription = String.Empty
                    _AddJournalLine(vbTab + "Завершено с ошибкой: " + result_internal.Description)
                    hasErrors = True
                Else
                    ' A Warning still marks the database as installed; only Error leaves the flag
                    ' False.
                    MyStepsValues.IsInstalledDatabase = True
                    If result_internal.Result = OperationResult.ResultType.Warning Then
                        StepCurrentDescription = "Готово"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty
                        _AddJournalLine(vbTab + "Завершено с предупреждением: " + result_internal.Description)
                    Else
                        StepCurrentDescription = "Готово"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty
                        _AddJournalLine(vbTab + "Завершено успешно")
                    End If
                End If

                result_internal = Nothing

            End If

        End If

        'Установка клиентского компонента
        If (Not MyStepsValues.IsInstalledClient) And MyStepsValues.IsSetupClient Then

            ' The client is installed before the service. The step budget adds them in the other
            ' order, but only the totals have to match.
            Dim result_internal As OperationResult = _InstallProductComponent("CLN")

            If result_internal.Result = OperationResult.ResultType.Error Then
                StepCurrentDescription = "Готово"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(vbTab + "Завершено с ошибкой: " + result_internal.Description)
                hasErrors = True

            Else
                ' Marks the client done, so a later Install with the same MyStepsValues skips it.
                MyStepsValues.IsInstalledClient = True
                StepCurrentDescription = "Готово"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(vbTab + "Завершено успешно")
            End If

            result_internal = Nothing

        End If

        'Установка серверного компонента
        If (Not MyStepsValues.IsInstalledService) And MyStepsValues.IsSetupService Then

            Dim result_internal As OperationResult = _InstallProductComponent("SVC")

            If result_internal.Result = OperationResult.ResultType.Error Then
                StepCurrentDescription = "Готово"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(vbTab + "Завершено с ошибкой: " + result_internal.Description)
                hasErrors = True
            Else
                ' Same for the service: only a non-error result sets the flag.
                MyStepsValues.IsInstalledService = True
                StepCurrentDescription = "Готово"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(vbTab + "Завершено успешно")
            End If

            result_internal = Nothing

        End If

        ' Final journal line, written whether or not any component failed.
        StepCurrentDescription = "Готово"
        DownloadSizeTotal = 0
        DownloadSizeCurrent = 0
        DownloadDescription = String.Empty
        _AddJournalLine("Установка завершена")

        If hasErrors Then
            ' Points the user at the log file named after the executable. Lines reach that file
            ' through LogEventToFile, called from _AddJournalLine.
            MsgBox("В процессе установки компонентов возникали ошибки, содержимое журнала установки сохранено в файле """ + Common.FileMeFullName + ".log.txt"" в папке запуска программы." + vbCrLf + _
                   "Возможно, часть ошибок удастся исправить обновлением операционной системы с помощью ""Центра обновления Windows""", MsgBoxStyle.Exclamation, "Предупреждение")
        End If

    End Sub

#End Region

#Region "Запуск установки в случае необходимости перезагрузки"

    ''' <summary>
    ''' Used when a component needs a restart. It calls Common.AutostartMe, then Common.RestartOS
    ''' shows a prompt saying setup will start with Windows and asks whether to reboot now, and
    ''' finally the application exits.
    ''' </summary>
    Private Shared Sub _InstallRestart()

        Common.AutostartMe(False)
        ' Lets pending window messages run before the restart prompt appears.
        System.Windows.Forms.Application.DoEvents()

        Common.RestartOS("Для продолжения работы программы установки необходим перезапуск компьютера." + vbCrLf + _
                         "Программа установки будет запущена вместе с Windows после перезагрузки." + vbCrLf + _
                         "Если этого не произошло, запустите программу SetupAllComponents.exe самостоятельно." + vbCrLf + vbCrLf + _
                         "Выполнить автоматическую перезагрузку компьютера ?", 0)
        System.Windows.Forms.Application.Exit()

    End Sub

#End Region

#Region "Установка отдельных компонентов"

    ''' <summary>
    ''' Installs one prerequisite identified by a short code: WI, WPS or DNF. It makes sure the
    ''' distribution file is in a subfolder of the program's folder, reusing a non-empty file or
    ''' else downloading with up to 3 tries. It then runs the installer without restart, waits up to
    ''' the configured timeout, and flags a restart when the exit code or Windows asks for one. On
    ''' success it makes exactly three StepCurrent increments, matching the 3 per prerequisite in
    ''' Install.
    ''' </summary>
    Private Shared Function _InstallSQLExpressComponent(ByVal componentName As String) As OperationResult

        Dim result As New OperationResult

        Try

            ' Codes are trimmed and upper-cased, so " dnf " is accepted. Any other code throws,
            ' and the Catch returns it as an error.
            componentName = componentName.Trim.ToUpper

            Dim installerProcess As Process
            Dim installerStartInfo As ProcessStartInfo
            Dim installerExitCodeText As String
            Dim str_distributionFileName As String

            Dim str_componentName As String
            Dim str_componentFolderName As String
            '-----------------

            Select Case componentName.Trim.ToUpper
                Case "WI"
                    str_componentName = "Windows Installer 4.5"
                    str_componentFolderName = INSFolderNameWI
                Case "WPS"
                    str_componentName = "Windows PowerShell 1.0"
                    str_componentFolderName = INSFolderNameWPS
                Case "DNF"
                    str_componentName = "Microsoft .Net Framework 3.5 SP1"
                    str_componentFolderName = INSFolderNameDNF
                Case Else : Throw New Exception("Имя компонента не поддерживается")
            End Select

            StepCurrent += 1
            StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Проверка наличия дистрибутива для компонента {0}", str_componentName))

            ' Folders are relative to FileMePath, so downloaded files stay next to the setup
            ' program and are found again on a later run.
            Dim dir_installer As New IO.DirectoryInfo(IO.Path.Combine(FileMePath, str_componentFolderName))
            If Not dir_installer.Exists Then
                dir_installer.Create()
                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Создана папка ""{1}""для загрузки компонента {0}", str_componentName, dir_installer.FullName))
            End If

            str_componentFolderName = dir_installer.FullName
            dir_installer = Nothing

            Dim distributionFile As IO.FileInfo

            'Для .NET Framework используем полную сборку, если она уже есть в папке, иначе только загрузчик
            If componentName = "DNF" Then
                ' For .NET, a full package already in the folder is preferred; otherwise the
                ' filter becomes "DNF,Bootstrapper". The chosen filter then both names the file
                ' and selects the links.
                str_distributionFileName = _GetFileNameFromDownloadLinks("DNF,Full")
                distributionFile = New IO.FileInfo(IO.Path.Combine(str_componentFolderName, str_distributionFileName))
                If distributionFile.Exists Then
                    componentName = "DNF,Full"
                Else
                    componentName = "DNF,Bootstrapper"
                End If
                distributionFile = Nothing
            End If

            ' Name of the first host-matching link. The same filter is passed to _GetDownloadLinks
            ' below, so the file name and the links agree.
            str_distributionFileName = _GetFileNameFromDownloadLinks(componentName)

            distributionFile = New IO.FileInfo(IO.Path.Combine(str_componentFolderName, str_distributionFileName))

            ' Reuses an existing non-empty file; a zero-length file is deleted and downloaded
            ' again.
            If Not (distributionFile.Exists AndAlso (Not distributionFile.Exists OrElse distributionFile.Length <> 0)) Then

                If distributionFile.Exists Then distributionFile.Delete()

                Dim isDownloadSuccess As Boolean = False
                Dim downloadErrorDescription As String = String.Empty

                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Начата загрузка файла ""{0}""", str_distributionFileName))

                'Несколько попыток по загрузке файла
                For tries As Integer = 1 To 3
                    ' Each try passes every matching link, so one try can already fall back across
                    ' mirrors. A 5 s pause follows each failed try.
                    Dim result_downloading As OperationResult = _DownloadFileWeb(_GetDownloadLinks(componentName, False, False, False).ToArray, distributionFile.FullName)
                    If result_downloading.Result <> OperationResult.ResultType.Success Then
                        downloadErrorDescription = result_downloading.Description

                        StepCurrentDescription = "Ошибка"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty

                        _AddJournalLine(vbTab + String.Format("Неудачно завершена попытка ({0}) из (3) загрузки файла ""{1}""", tries, str_distributionFileName))
                        _AddJournalLine(vbTab + String.Format("Ошибка загрузки файла ""{0}"": {1}", str_distributionFileName, downloadErrorDescription))
                    Else
                        isDownloadSuccess = True
                        Exit For
                    End If
                    result_downloading = Nothing
                    Threading.Thread.Sleep(5000) 'Пауза в 5 секунд перед новой попыткой загрузки
                Next

                ' After three failed tries, this exception carries the last download error into
                ' result.ErrorDescription through the Catch.
                If Not isDownloadSuccess Then
                    Throw New Exception(String.Format("Не удалось загрузить файл ""{0}"": {1}", str_distributionFileName, downloadErrorDescription))
                End If

                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Завершена загрузка файла ""{0}""", str_distributionFileName))

            Else

                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Найден существующий файл дистрибутива ""{0}"", он будет использован для установки", str_distributionFileName))

            End If

            distributionFile = Nothing

            StepCurrentDescription = "Готово"
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(vbTab + "Завершено успешно")

            '-----------------

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Запущена установка дистрибутива ""{0}""", str_distributionFileName))

            installerStartInfo = New ProcessStartInfo
            With installerStartInfo
                .CreateNoWindow = False
                .UseShellExecute = False

                ' .msu packages are Windows Update packages and are handed to wusa.exe. Other
                ' files are run directly with /passive /norestart.
                If str_distributionFileName.EndsWith(".msu") Then
                    .WorkingDirectory = Environment.GetFolderPath(Environment.SpecialFolder.System)
                    .FileName = "wusa.exe"
                    .Arguments = String.Format("""{0}"" /quiet /norestart", IO.Path.Combine(str_componentFolderName, str_distributionFileName))
                Else
                    .WorkingDirectory = str_componentFolderName
                    .FileName = IO.Path.Combine(str_componentFolderName, str_distributionFileName)
                    .Arguments = "/passive /norestart"
                End If

                .WindowStyle = ProcessWindowStyle.Normal
                .ErrorDialog = True
            End With
            ' UseShellExecute False starts the file directly. WaitForExit takes milliseconds: a
            ' timeout resource of 30 gives 60000 × 30 = 1,800,000 ms. If the process is still
            ' running afterwards, reading ExitCode throws, and the Catch reports that as an error.
            installerProcess = Process.Start(installerStartInfo)
            installerProcess.WaitForExit(60000 * CInt(My.Resources.ExternalProcessTimeoutMinutes))

            ' The exit code is kept as hexadecimal text, both for the journal and for the restart
            ' test below.
            installerExitCodeText = Hex(installerProcess.ExitCode)
            installerProcess.Dispose()

            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Завершена установка дистрибутива ""{0}"", код выхода программы = {1}", str_distributionFileName, installerExitCodeText))

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine("Проверка необходимости перезагрузки")
            ' A restart is needed when the hex code ends in "BC2" (exit code 3010 gives "BC2") or
            ' when IsOSRestartPending reports one. Install then stops after this component.
            If installerExitCodeText.EndsWith("BC2") Or IsOSRestartPending() Then
                StepCurrentDescription = "Проверка перезагрузки"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine("Необходимо перезапустить систему")
                result.IsRestartRequired = True
            End If

            StepCurrentDescription = "Готово"
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(vbTab + "Завершено успешно")

            '-----------------

        Catch ex As Exception
            ' Every failure, including download and process-start errors, becomes the returned
            ' error text; StepCurrent stays at the sub-step where it failed.
            result.ErrorDescription = ex.Message
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Installs SQL Server Express in four counted steps: find or download the package, extract it
    ''' into its own folder, run the extracted setup.exe with unattended arguments, then check for a
    ''' restart. A package already present under any variant's file name is used instead of
    ''' downloading.
    ''' </summary>
    Private Shared Function _InstallSQLServerExpress() As OperationResult

        Dim result As New OperationResult

        Try

            Dim str_distributionFileName As String = String.Empty
            ' The folder comes from the INSFolderNameSSE resource, resolved under FileMePath below
            ' just as for the prerequisites.
            Dim str_componentFolderName As String = INSFolderNameSSE

            StepCurrent += 1
            StepCurrentDescription = String.Format("Проверка компонента {0}", "Microsoft SQL Server Express 2008 R2")
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Проверка наличия дистрибутива для компонента {0}", "Microsoft SQL Server Express 2008 R2"))

            Dim dir_installer As New IO.DirectoryInfo(IO.Path.Combine(FileMePath, str_componentFolderName))
            If Not dir_installer.Exists Then
                dir_installer.Create()
                StepCurrentDescription = String.Format("Проверка компонента {0}", "Microsoft SQL Server Express 2008 R2")
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Создана папка ""{1}"" для загрузки компонента {0}", "Microsoft SQL Server Express 2008 R2", dir_installer.FullName))
            End If

            str_componentFolderName = dir_installer.FullName
            dir_installer = Nothing

            ' Stops at the first file that exists. A non-empty file is used; an empty one is
            ' deleted and the search ends, which leads to a fresh download.
            For Each link As String In _GetFileNamesFromDownloadLinks("SSE")
                Dim distributionFile As New IO.FileInfo(IO.Path.Combine(str_componentFolderName, link))
                If distributionFile.Exists Then
                    If distributionFile.Length > 0 Then
                        str_distributionFileName = distributionFile.Name
                    Else
                        distributionFile.Delete()
                    End If
                    Exit For
                End If
                distributionFile = Nothing
            Next

            If String.IsNullOrEmpty(str_distributionFileName) Then

                ' The download name comes from the host-matching link, unlike the search above,
                ' which accepted any variant.
                str_distributionFileName = _GetFileNameFromDownloadLinks("SSE")

                Dim isDownloadSuccess As Boolean = False
                Dim downloadErrorDescription As String = String.Empty

                StepCurrentDescription = String.Format("Проверка компонента {0}", "Microsoft SQL Server Express 2008 R2")
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Начата загрузка файла ""{0}""", str_distributionFileName))

                'Несколько попыток по загрузке файла
                For tries As Integer = 1 To 3
                    ' Same three-try scheme as the prerequisites, with the "SSE" links filtered
                    ' for this host.
                    Dim result_downloading As OperationResult = _DownloadFileWeb(_GetDownloadLinks("SSE", False, False, False).ToArray, IO.Path.Combine(str_componentFolderName, str_distributionFileName))
                    If result_downloading.Result <> OperationResult.ResultType.Success Then
                        downloadErrorDescription = result_downloading.Description

                        StepCurrentDescription = "Ошибка"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty

                        _AddJournalLine(vbTab + String.Format("Неудачно завершена попытка ({0}) из (3) загрузки файла ""{1}""", tries, str_distributionFileName))
                        _AddJournalLine(vbTab + String.Format("Ошибка загрузки файла ""{0}"": {1}", str_distributionFileName, downloadErrorDescription))
                    Else
                        isDownloadSuccess = True
                        Exit For
                    End If
                    result_downloading = Nothing
                    Threading.Thread.Sleep(5000) 'Пауза в 5 секунд перед новой попыткой загрузки
                Next

                If Not isDownloadSuccess Then
                    Throw New Exception(String.Format("Не удалось загрузить файл ""{0}"": {1}", str_distributionFileName, downloadErrorDescription))
                End If

                StepCurrentDescription = String.Format("Проверка компонента {0}", "Microsoft SQL Server Express 2008 R2")
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Завершена загрузка файла ""{0}""", str_distributionFileName))

            Else

                StepCurrentDescription = String.Format("Проверка компонента {0}", "Microsoft SQL Server Express 2008 R2")
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Найден существующий файл ""{0}"", он будет использован для установки", str_distributionFileName))

            End If

            StepCurrentDescription = "Готово"
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(vbTab + "Завершено успешно")

            '----------

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", "Microsoft SQL Server Express 2008 R2")
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Начата распаковка файла дистрибутива ""{0}"" в папку ""{1}""", str_distributionFileName, str_componentFolderName))

            Dim installerProcess As Process
            Dim installerStartInfo As ProcessStartInfo
            Dim installerExitCodeText As String
            Dim str_arguments As String

            installerStartInfo = New ProcessStartInfo
            With installerStartInfo
                .CreateNoWindow = False
                .UseShellExecute = False
                .WorkingDirectory = str_componentFolderName
                .FileName = IO.Path.Combine(str_componentFolderName, str_distributionFileName)
                ' Runs the package with /X: and /Q to unpack it into its own folder without
                ' prompts; the next step expects setup.exe there.
                .Arguments = String.Format("/X: ""{0}"" /Q", str_componentFolderName)
                .WindowStyle = ProcessWindowStyle.Normal
                .ErrorDialog = True
            End With
            installerProcess = Process.Start(installerStartInfo)
            installerProcess.WaitForExit(60000 * CInt(My.Resources.ExternalProcessTimeoutMinutes))

            installerExitCodeText = Hex(installerProcess.ExitCode)
            installerProcess.Dispose()

            StepCurrentDescription = String.Format("Установка компонента {0}", "Microsoft SQL Server Express 2008 R2")
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Завершена распаковка дистрибутива ""{0}"", код выхода программы = {1}", str_distributionFileName, installerExitCodeText))

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", "Microsoft SQL Server Express 2008 R2")
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Запущена установка дистрибутива ""{0}""", str_distributionFileName))

            installerStartInfo = New ProcessStartInfo
            With installerStartInfo
                .CreateNoWindow = False
                .UseShellExecute = False
                .WindowStyle = ProcessWindowStyle.Normal
                .ErrorDialog = True
                .WorkingDirectory = str_componentFolderName
                ' setup.exe is taken directly from the extraction folder.
                .FileName = IO.Path.Combine(str_componentFolderName, "setup.exe")

                'Указываем путь к дополнительным компонентам SQL2008 R2
                Dim programFilesParts As String() = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).Split(New String() {":\"}, StringSplitOptions.RemoveEmptyEntries)
                'Корень всех файлов SQL 2008 R2 установить на тот же физ.диск, куда ставятся файлы самого приложения
                programFilesParts(0) = MyStepsValues.FixedDriveName.Replace(":", String.Empty).Replace("\", String.Empty)
                ' Moves the Program Files path onto the chosen drive. Example: "C:\Program Files"
                ' with FixedDriveName "D:\" splits into ("C", "Program Files"), becomes ("D",
                ' "Program Files"), rejoins as "D:\Program Files", and then "Microsoft SQL
                ' Server\" is appended.
                Dim str_SQLFilesRoot As String = IO.Path.Combine(Join(programFilesParts, ":\"), "Microsoft SQL Server\\")

                ' Setup takes a bare instance name, so ".\INST1" becomes "INST1"; a name without a
                ' backslash is used as it stands.
                Dim str_instance_name As String = MyStepsValues.SQLName
                If Not String.IsNullOrEmpty(str_instance_name) AndAlso str_instance_name.Contains("\") Then
                    str_instance_name = str_instance_name.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)(str_instance_name.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries).Length - 1)
                End If

                ' Unattended install of the engine, full-text search and management tools.
                ' Services run as LocalSystem and start automatically, named pipes and TCP are
                ' enabled, the collation is Cyrillic_General_CI_AS, and authentication is mixed
                ' with the SA password from My.Settings. One root is used for shared, instance and
                ' data folders.
                str_arguments = String.Format("/ACTION=Install /QS /IACCEPTSQLSERVERLICENSETERMS /FEATURES=SQLEngine,FullText,SSMS " + _
                                        "/INSTALLSHAREDDIR=""{0}""  " + _
                                        "/INSTANCEDIR=""{0}"" " + _
                                        "/INSTANCENAME=""{1}"" " + _
                                        "/AGTSVCACCOUNT=""NT AUTHORITY\SYSTEM"" /AGTSVCSTARTUPTYPE=""Automatic"" " + _
                                        "/SQLSVCACCOUNT=""NT AUTHORITY\SYSTEM"" /SQLSVCSTARTUPTYPE=""Automatic"" " + _
                                        "/BROWSERSVCSTARTUPTYPE=""Automatic"" " + _
                                        "/INSTALLSQLDATADIR=""{0}"" /SQLCOLLATION=""Cyrillic_General_CI_AS"" " + _
                                        "/ADDCURRENTUSERASSQLADMIN=True " + _
                                        "/NPENABLED=1 /TCPENABLED=1 " + _
                                        "/FTSVCACCOUNT=""NT AUTHORITY\SYSTEM"" /SECURITYMODE=SQL /SAPWD=""{2}""", _
                                str_SQLFilesRoot, str_instance_name, My.Settings.sqlSAPassword)

                ' On 64-bit Windows, two Windows Installer component registrations under the
                ' system account's key are removed first, ignoring any failure. A separate root
                ' for 32-bit shared files is then added, built from Program Files (x86) moved onto
                ' the chosen drive.
                If MyInstallationParameters.OSArchitecture = Parameters.ArchitectureType.x64 Then

                    Try
                        ' Opened for writing because subkeys are deleted. DeleteSubKeyTree with
                        ' False does not throw when a key is absent.
                        Using regKeyRoot As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Components", True)
                            If regKeyRoot IsNot Nothing Then
                                regKeyRoot.DeleteSubKeyTree("0D1F366D0FE0E404F8C15EE4F1C15094", False)
                                regKeyRoot.DeleteSubKeyTree("C90BFAC020D87EA46811C836AD3C507F", False)
                            End If
                        End Using
                    Catch ex As Exception
                    End Try

                    Dim programFilesX86Parts As String() = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86).Split(New String() {":\"}, StringSplitOptions.RemoveEmptyEntries)
                    programFilesX86Parts(0) = MyStepsValues.FixedDriveName.Replace(":", String.Empty).Replace("\", String.Empty)
                    Dim str_SQLFilesRoot_x86 As String = IO.Path.Combine(Join(programFilesX86Parts, ":\"), "Microsoft SQL Server\\")
                    str_arguments += String.Format(" /INSTALLSHAREDWOWDIR=""{0}""", str_SQLFilesRoot_x86)
                End If

                .Arguments = str_arguments
            End With
            installerProcess = Process.Start(installerStartInfo)
            installerProcess.WaitForExit(60000 * CInt(My.Resources.ExternalProcessTimeoutMinutes))

            installerExitCodeText = Hex(installerProcess.ExitCode)
            installerProcess.Dispose()

            StepCurrentDescription = String.Format("Установка компонента {0}", "Microsoft SQL Server Express 2008 R2")
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Завершена установка дистрибутива ""{0}"", код выхода программы = {1}", str_distributionFileName, installerExitCodeText))

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", "Microsoft SQL Server Express 2008 R2")
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine("Проверка необходимости перезагрузки")
            ' Same restart rule as for the prerequisites: hex code ending in "BC2", or a pending
            ' restart reported by Windows.
            If installerExitCodeText.EndsWith("BC2") Or IsOSRestartPending() Then
                StepCurrentDescription = "Проверка перезагрузки"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine("Необходимо перезапустить систему")
                result.IsRestartRequired = True
            End If

            StepCurrentDescription = "Готово"
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(vbTab + "Завершено успешно")

        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Installs the client (CLN) or the service (SVC) from an MSI package. It ensures the package
    ''' is present, uninstalls the previous version by product code, deletes stored settings for the
    ''' client only, and installs into a folder on the chosen drive. When the database is part of
    ''' this installation, it also rewrites the connection settings in the installed .config file.
    ''' Step increments (4 for the service, 5 for the client, plus 1 with the database) match the
    ''' budget in Install.
    ''' </summary>
    Private Shared Function _InstallProductComponent(ByVal componentName As String) As OperationResult

        Dim result As New OperationResult

        Try

            componentName = componentName.Trim.ToUpper

            Dim str_componentName As String
            Dim str_componentFolderName As String

            ' Both components share one download folder; their file names come from their own
            ' links.
            str_componentFolderName = INSFolderNameCMP

            Select Case componentName.Trim.ToUpper
                Case "CLN" : str_componentName = "EMail Sender Client"
                Case "SVC" : str_componentName = "EMail Sender Service"
                Case Else : Throw New Exception("Имя компонента не поддерживается")
            End Select

            StepCurrent += 1
            StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Проверка наличия дистрибутива для компонента {0}", str_componentName))

            Dim dir_installer As New IO.DirectoryInfo(IO.Path.Combine(FileMePath, str_componentFolderName))
            If Not dir_installer.Exists Then
                dir_installer.Create()
                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Создана папка ""{1}""для загрузки компонента {0}", str_componentName, dir_installer.FullName))
            End If

            str_componentFolderName = dir_installer.FullName
            dir_installer = Nothing

            ' The same filter selects the file name here and the links below, so the two agree.
            Dim str_distributionFileName As String = _GetFileNameFromDownloadLinks(componentName)
            Dim distributionFile As New IO.FileInfo(IO.Path.Combine(str_componentFolderName, str_distributionFileName))
            ' Reuses an existing non-empty package; a zero-length one is deleted and downloaded
            ' again.
            If Not (distributionFile.Exists AndAlso (Not distributionFile.Exists OrElse distributionFile.Length <> 0)) Then

                If distributionFile.Exists Then distributionFile.Delete()

                Dim isDownloadSuccess As Boolean = False
                Dim downloadErrorDescription As String = String.Empty

                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Начата загрузка файла ""{0}""", str_distributionFileName))

                'Несколько попыток по загрузке файла
                For tries As Integer = 1 To 3
                    Dim result_downloading As OperationResult = _DownloadFileWeb(_GetDownloadLinks(componentName, False, False, False).ToArray, distributionFile.FullName)
                    If result_downloading.Result <> OperationResult.ResultType.Success Then
                        downloadErrorDescription = result_downloading.Description

                        StepCurrentDescription = "Ошибка"
                        DownloadSizeTotal = 0
                        DownloadSizeCurrent = 0
                        DownloadDescription = String.Empty

                        _AddJournalLine(vbTab + String.Format("Неудачно завершена попытка ({0}) из (3) загрузки файла ""{1}""", tries, str_distributionFileName))
                        _AddJournalLine(vbTab + String.Format("Ошибка загрузки файла ""{0}"": {1}", str_distributionFileName, downloadErrorDescription))
                    Else
                        isDownloadSuccess = True
                        Exit For
                    End If
                    result_downloading = Nothing
                    Threading.Thread.Sleep(5000) 'Пауза в 5 секунд перед новой попыткой загрузки
                Next

                If Not isDownloadSuccess Then
                    Throw New Exception(String.Format("Не удалось загрузить файл ""{0}"": {1}", str_distributionFileName, downloadErrorDescription))
                End If

                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Завершена загрузка файла ""{0}""", str_distributionFileName))

            Else

                StepCurrentDescription = String.Format("Проверка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Найден существующий файл дистрибутива ""{0}"", он будет использован для установки", str_distributionFileName))

            End If

            distributionFile = Nothing

            StepCurrentDescription = "Готово"
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(vbTab + "Завершено успешно")

            '----------

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Запущено удаление существующей версии", str_distributionFileName))

            Dim processUninstallStartInfo As New ProcessStartInfo
            With processUninstallStartInfo
                .CreateNoWindow = False
                .UseShellExecute = False
                .WorkingDirectory = Environment.GetFolderPath(Environment.SpecialFolder.System)
                ' msiexec /x with the product code from resources removes whatever version is
                ' installed. Its exit code is not read, so the absence of a previous version does
                ' not stop the install.
                .FileName = IO.Path.Combine(.WorkingDirectory, "msiexec.exe")

                Select Case componentName.Trim.ToUpper
                    Case "CLN" : .Arguments = String.Format("/x{0} /passive /norestart", My.Resources.ProductCodeClient)
                    Case "SVC" : .Arguments = String.Format("/x{0} /passive /norestart", My.Resources.ProductCodeService)
                End Select

                .WindowStyle = ProcessWindowStyle.Normal
                .ErrorDialog = True
            End With
            Dim processUninstall As Process = Process.Start(processUninstallStartInfo)
            processUninstall.WaitForExit(60000 * CInt(My.Resources.ExternalProcessTimeoutMinutes))
            processUninstall.Dispose()

            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Удаление существующей версии завершено"))

            '----------

            If componentName.Trim.ToUpper = "CLN" Then
                StepCurrent += 1
                StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine("Запущено удаление настроек существующей версии")
                ' Client only: clears the previous version's stored settings before the new
                ' version is installed.
                DeleteSettings(My.Resources.ComponentNameUI)
                StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine("Удаление настроек существующей версии завершено")
            End If

            Dim programFilesParts As String() = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).Split(New String() {":\"}, StringSplitOptions.RemoveEmptyEntries)
            programFilesParts(0) = MyStepsValues.FixedDriveName.Replace(":", String.Empty).Replace("\", String.Empty)

            ' The install folder lives under Program Files moved onto the chosen drive (the same
            ' drive-letter swap as for SQL Server), and Client or Service is appended below it.
            Dim str_installationPath As String = IO.Path.Combine(Join(programFilesParts, ":\"), "SyriRex\EMail Sender v1.0")

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Запущена установка дистрибутива ""{0}""", str_distributionFileName))

            Dim installerProcess As Process
            Dim installerStartInfo As ProcessStartInfo
            Dim installerExitCodeText As String

            installerStartInfo = New ProcessStartInfo
            With installerStartInfo
                .CreateNoWindow = False
                .UseShellExecute = False

                Select Case componentName.Trim.ToUpper
                    Case "CLN" : str_installationPath = IO.Path.Combine(str_installationPath, "Client")
                    Case "SVC" : str_installationPath = IO.Path.Combine(str_installationPath, "Service")
                End Select

                Dim dir_componentInstallationPath As New IO.DirectoryInfo(str_installationPath)
                If Not dir_componentInstallationPath.Exists Then
                    ' The target folder is created before msiexec runs, and the configuration
                    ' search later enumerates it.
                    dir_componentInstallationPath.Create()
                End If
                dir_componentInstallationPath = Nothing

                .WorkingDirectory = Environment.GetFolderPath(Environment.SpecialFolder.System)
                .FileName = IO.Path.Combine(.WorkingDirectory, "msiexec.exe")
                ' /i installs with a progress window only and no reboot; TARGETDIR points the MSI
                ' at the folder built above.
                .Arguments = String.Format("/i ""{0}"" /passive /norestart TARGETDIR=""{1}""", IO.Path.Combine(str_componentFolderName, str_distributionFileName), str_installationPath)

                .WindowStyle = ProcessWindowStyle.Normal
                .ErrorDialog = True
            End With

            installerProcess = Process.Start(installerStartInfo)
            ' Same wait rule as the other installers: the timeout resource is in minutes, and a
            ' process still running afterwards makes ExitCode throw into the Catch.
            installerProcess.WaitForExit(60000 * CInt(My.Resources.ExternalProcessTimeoutMinutes))

            installerExitCodeText = Hex(installerProcess.ExitCode)
            installerProcess.Dispose()

            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(String.Format("Завершена установка дистрибутива ""{0}"", код выхода программы = {1}", str_distributionFileName, installerExitCodeText))

            ' Configuration runs only when this run also sets up the database; the values written
            ' come from MyStepsValues and the resources.
            If MyStepsValues.IsSetupDatabase Then
                StepCurrent += 1
                StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Выполняется конфигурация дистрибутива ""{0}""", str_distributionFileName))

                Dim file_configuration As IO.FileInfo = Nothing

                Dim dir_componentConfiguration As New IO.DirectoryInfo(str_installationPath)
                ' Only the first *.config in the top folder is edited. With none, the step is
                ' still counted but nothing changes.
                For Each file_config As IO.FileInfo In dir_componentConfiguration.EnumerateFiles("*.config", IO.SearchOption.TopDirectoryOnly)
                    file_configuration = file_config
                    Exit For
                Next
                dir_componentConfiguration = Nothing

                'Внесение изменений в файл настроек
                Dim configurationDocument As System.Xml.XmlDocument = Nothing

                If file_configuration IsNot Nothing Then

                    configurationDocument = New System.Xml.XmlDocument
                    ' No resolver is set, so Load does not fetch external DTDs or entities
                    ' referenced by the file.
                    configurationDocument.XmlResolver = Nothing
                    configurationDocument.Load(file_configuration.FullName)

                    ' Matches every <setting> element anywhere in the file. Each is recognised by
                    ' a substring of its name attribute, and only its first child is rewritten,
                    ' and only when that child is a <value> element. The first matching branch
                    ' wins: a name containing "sqlserver" never reaches the later tests.
                    For Each nodeItem As System.Xml.XmlNode In configurationDocument.SelectNodes("//self::setting")

                        If nodeItem.Attributes("name") IsNot Nothing Then

                            If nodeItem.Attributes("name").InnerText.ToLowerInvariant.Contains("sqlserver") Then
                                If nodeItem.FirstChild IsNot Nothing AndAlso nodeItem.FirstChild.Name.ToLowerInvariant = "value" Then
                                    ' Writes the instance chosen for the install, for example
                                    ' ".\INST1".
                                    nodeItem.FirstChild.InnerText = MyStepsValues.SQLName
                                End If
                            ElseIf nodeItem.Attributes("name").InnerText.ToLowerInvariant.Contains("sqluseintegrated") Then
                                If nodeItem.FirstChild IsNot Nothing AndAlso nodeItem.FirstChild.Name.ToLowerInvariant = "value" Then
                                    If MyStepsValues.IsSetupDatabase Then
                                        ' The Boolean is written as text, "True" or "False".
                                        nodeItem.FirstChild.InnerText = String.Format("{0}", MyStepsValues.SQLTrustedConnectionOnly)
                                    Else
                                        nodeItem.FirstChild.InnerText = String.Format("{0}", False)
                                    End If
                                End If
                            ElseIf nodeItem.Attributes("name").InnerText.ToLowerInvariant.Contains("sqluser") Then
                                If nodeItem.FirstChild IsNot Nothing AndAlso nodeItem.FirstChild.Name.ToLowerInvariant = "value" Then
                                    Select Case componentName.Trim.ToUpper
                                        ' Each component gets its own fixed SQL login name.
                                        Case "CLN" : nodeItem.FirstChild.InnerText = "EMSUser"
                                        Case "SVC" : nodeItem.FirstChild.InnerText = "EMSService"
                                    End Select
                                End If
                            ElseIf nodeItem.Attributes("name").InnerText.ToLowerInvariant.Contains("sqlpassword") Then
                                If nodeItem.FirstChild IsNot Nothing AndAlso nodeItem.FirstChild.Name.ToLowerInvariant = "value" Then
                                    Select Case componentName.Trim.ToUpper
                                        Case "CLN" : nodeItem.FirstChild.InnerText = "<CLIENT_SQL_PASSWORD>"
                                        Case "SVC" : nodeItem.FirstChild.InnerText = "<SERVICE_SQL_PASSWORD>"
                                    End Select
                                End If
                            ElseIf nodeItem.Attributes("name").InnerText.ToLowerInvariant.Contains("sqldatabase") Then
                                If nodeItem.FirstChild IsNot Nothing AndAlso nodeItem.FirstChild.Name.ToLowerInvariant = "value" Then
                                    ' Database name from resources, the same one named in the
                                    ' summary.
                                    nodeItem.FirstChild.InnerText = My.Resources.SQLDatabaseName
                                End If
                            End If

                        End If

                    Next

                    ' Saved in place, overwriting the installed file.
                    configurationDocument.Save(file_configuration.FullName)

                End If

                StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine(String.Format("Конфигурация дистрибутива ""{0}"" выполнена", str_distributionFileName))

            End If

            StepCurrent += 1
            StepCurrentDescription = String.Format("Установка компонента {0}", str_componentName)
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine("Проверка необходимости перезагрузки")
            ' Same restart rule as the other installers; a restart request makes Install stop
            ' after this component.
            If installerExitCodeText.EndsWith("BC2") Or IsOSRestartPending() Then
                StepCurrentDescription = "Проверка перезагрузки"
                DownloadSizeTotal = 0
                DownloadSizeCurrent = 0
                DownloadDescription = String.Empty
                _AddJournalLine("Необходимо перезапустить систему")
                result.IsRestartRequired = True
            End If

            StepCurrentDescription = "Готово"
            DownloadSizeTotal = 0
            DownloadSizeCurrent = 0
            DownloadDescription = String.Empty
            _AddJournalLine(vbTab + "Завершено успешно")

        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try

        Return result

    End Function

#End Region

#Region "Запись строки описания событий журнала установки"

    ''' <summary>
    ''' Appends one timestamped line to JournalContent and passes the text to LogEventToFile;
    ''' Nothing or empty text adds no line. Example: "Готово" written at 14:05:09.123 becomes a new
    ''' line "&lt;14:05:09.123&gt; Готово".
    ''' </summary>
    Private Shared Sub _AddJournalLine(ByVal journalLine As String)

        If String.IsNullOrEmpty(journalLine) Then
            journalLine = StrDup(80, "*")
        Else
            JournalContent += vbCrLf + String.Format("<{0:HH:mm:ss.fff}> {1}", Now, journalLine)
            LogEventToFile(journalLine)
        End If

    End Sub

#End Region

#End Region

End Class
