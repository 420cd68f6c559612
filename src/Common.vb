Option Strict On
Option Explicit On

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO.Compression
Imports System.ServiceProcess
Imports System.Reflection
Imports SetupAllComponents.Installation
Imports Microsoft.Win32

Public Class Common

    ''' <summary>
    ''' Shared form reference visible to every caller; nothing in this class assigns or reads it, so
    ''' it stays Nothing until assigned from outside.
    ''' </summary>
    Public Shared mainForm As frmMain

    ''' <summary>
    ''' Created once when the class is first used and shared by every caller, so changes made
    ''' through it are seen program-wide.
    ''' </summary>
    Public Shared MyInstallationParameters As New Parameters


    Public Shared Function FileMeFullName() As String
        ' Location of the assembly holding this code. FileMeName, FileMePath, the log path, the
        ' autorun command and the cleanup step all derive from it, so they all point at the same
        ' executable.
        Return System.Reflection.Assembly.GetExecutingAssembly.Location
    End Function

    Public Shared Function FileMeName() As String
        ' File name with extension and no directory, e.g. "setup.exe" for "C:\temp\setup.exe"; the
        ' cleanup batch deletes the executable by this name relative to FileMePath.
        Return New FileInfo(FileMeFullName).Name
    End Function

    Public Shared Function FileMePath() As String
        ' Directory of the executable, without a trailing separator; the cleanup and
        ' client-installation folders are resolved against it.
        Return New FileInfo(FileMeFullName).DirectoryName
    End Function

    'Десериализация данных и раскодировка
    Public Shared Function DataDecode(ByVal dataToDecode As Byte()) As String

        ' Input layout: bytes 0-78 and the last 81 bytes together form 160 bytes of key material,
        ' and everything between them is TripleDES ciphertext. For a 1000-byte input, bytes 0-78
        ' and 919-999 give the key material and bytes 79-918 (840 bytes) are decrypted. Inputs
        ' shorter than 160 bytes make one of the Write calls throw, because an offset or count
        ' goes negative.
        Dim resultContent As String = String.Empty

        ' Only Nothing is rejected here; an empty or too-short array fails later inside
        ' MemoryStream.Write.
        If dataToDecode Is Nothing Then
            Throw New Exception("Пустые данные для снятия подписи")
        End If

        ' разделяем на составляющие

        Dim dataWithoutSignature() As Byte

        Using inputDataStream As New MemoryStream
            ' The 79 leading bytes are written first and the trailing 81 after them, so the key
            ' material keeps that order before DataGetKeyAndVector reverses it.
            inputDataStream.Write(dataToDecode, 0, 79)
            inputDataStream.Write(dataToDecode, dataToDecode.Length - 81, 81)
            dataWithoutSignature = inputDataStream.ToArray
        End Using

        Dim SecureContent() As Byte

        Using inputDataStream As New MemoryStream
            ' Starts at byte 79 and takes Length - 160 bytes, stopping exactly where the trailing
            ' 81 bytes begin.
            inputDataStream.Write(dataToDecode, 79, dataToDecode.Length - 160)
            SecureContent = inputDataStream.ToArray
        End Using

        ' расшифровываем ключ и вектор

        Dim privateKeyAndVector() As Byte
        ' Returns 32 bytes: the first 32 non-zero bytes of the reversed key material, zero-padded
        ' if fewer exist.
        privateKeyAndVector = DataGetKeyAndVector(dataWithoutSignature)

        ' расшифровываем содержимое

        Dim Key(23) As Byte
        Dim IV(7) As Byte

        ' The key must be copied before the reversal, because Array.Reverse rewrites
        ' privateKeyAndVector in place. The IV is then the last 8 bytes in reverse order, e.g.
        ' IV(0) = byte 31 and IV(7) = byte 24. The key uses bytes 0-23, so key and IV do not
        ' overlap.
        Array.Copy(privateKeyAndVector, Key, 24)
        Array.Reverse(privateKeyAndVector)
        Array.Copy(privateKeyAndVector, IV, 8)

        ' Mode and padding are left at the provider defaults (CBC with PKCS7), so the encrypting
        ' side must use the same settings.
        Dim service As New TripleDESCryptoServiceProvider

        Dim cryptoProvider As TripleDESCryptoServiceProvider
        cryptoProvider = service
        cryptoProvider.Key = Key
        cryptoProvider.IV = IV

        Using inputDataStream As New MemoryStream(SecureContent)
            Using inputCryptoStream As New CryptoStream(inputDataStream, cryptoProvider.CreateDecryptor, CryptoStreamMode.Read)
                ' Plaintext is read as Windows code page 1251. A wrong key or corrupted ciphertext
                ' surfaces as a CryptographicException during the read and propagates to the
                ' caller.
                Using outputStream As New StreamReader(inputCryptoStream, Encoding.GetEncoding(1251))
                    resultContent = outputStream.ReadToEnd
                End Using
            End Using
        End Using

        Return resultContent

    End Function

    Private Shared Function DataGetKeyAndVector(ByVal publicKey() As Byte) As Byte()
        ' Only the empty array is rejected; a Nothing argument fails with NullReferenceException
        ' on Length.
        If publicKey.Length = 0 Then
            Throw New Exception("Отсутствует ключ для подписи")
        End If
        ' Reverses the caller's array in place; DataDecode passes a local buffer that it does not
        ' reuse afterwards.
        Array.Reverse(publicKey)
        Dim key(31) As Byte
        Dim keyByte As Integer
        keyByte = 1
        ' Zero bytes are skipped and do not count toward the 32. Example: reversed input 00 05 00
        ' 07 gives a key starting 05 07. Once 32 bytes are collected, the loop exits.
        For Each b As Byte In publicKey
            If b <> 0 Then
                If keyByte <= 32 Then
                    key(keyByte - 1) = b
                    keyByte = keyByte + 1
                Else
                    Exit For
                End If
            End If
        Next
        Return key
    End Function


    ''' <summary>
    ''' Writes or removes a value under the machine-wide Run key, so the executable starts with
    ''' "/continue" at the next logon; the path is quoted so that spaces survive. Opening the key
    ''' for writing needs administrative rights, and any failure lands in ErrorDescription instead
    ''' of throwing. A missing Run key, or an absent value on removal, leaves the result as Success.
    ''' </summary>
    Public Shared Function AutostartMe(ByVal remove As Boolean) As OperationResult
        Dim result As New OperationResult

        'Добавляем / удаляем ключ autorun
        Try
            Using RegKey As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                If RegKey IsNot Nothing Then
                    If remove Then
                        RegKey.DeleteValue("Setup All Components restart", False)
                    Else
                        RegKey.SetValue("Setup All Components restart", ControlChars.Quote & FileMeFullName() & ControlChars.Quote & " /continue", RegistryValueKind.String)
                    End If
                End If
            End Using
        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try

        Return result
    End Function


    Public Shared Function RestartOS(ByVal description As String,
                                     ByVal timeout As Integer) As OperationResult
        Dim result As New OperationResult

        Try
            ' Negative timeouts fall back to 30 seconds; zero is passed through unchanged and
            ' restarts at once.
            If timeout < 0 Then timeout = 30
            ' A "No" answer leaves the Try early, so the caller gets a Success result even though
            ' no restart was scheduled.
            If MsgBox(description, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Запрос на перезапуск ОС") = MsgBoxResult.No Then Exit Try

            ' Runs before shutdown.exe is launched, so whatever it saves is in place before the
            ' system goes down.
            MyStepsValues.SaveSettings()

            Dim procInfo As New ProcessStartInfo
            With procInfo
                .WorkingDirectory = Environment.ExpandEnvironmentVariables("%SystemRoot%\system32")
                .FileName = "shutdown.exe"
                ' /r restarts, /f closes running applications without prompting, /c sets the
                ' displayed comment and /t sets the delay in seconds.
                .Arguments =
                    String.Format(
                    "/r /f /c ""{0}"" /d p:4:2 /t {1}",
                    String.Format("Перезапуск вызван программой установки продукта {0}",
                                  My.Resources.ProductName),
                    timeout)
            End With
            ' Process.Start returns as soon as shutdown.exe is launched; Success means only that
            ' the command started, not that the restart happened.
            Process.Start(procInfo)
        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Reports True when either PendingFileRenameOperations or SetupExecute under Session Manager
    ''' holds at least one non-empty string. Values of any other registry type are ignored, and any
    ''' exception yields False.
    ''' </summary>
    Public Shared Function IsOSRestartPending() As Boolean

        Dim result As Boolean = False

        Try
            Using regKey As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager", False)
                If regKey IsNot Nothing Then

                    Dim value As Object
                    value = regKey.GetValue("PendingFileRenameOperations")

                    If (value IsNot Nothing AndAlso TypeOf (value) Is String()) Then

                        Dim entries As String() = DirectCast(value, String())
                        For Each item In entries
                            If (Not String.IsNullOrEmpty(item)) Then
                                ' Exit Try skips the second registry check once a pending entry is
                                ' found.
                                result = True : Exit Try
                            End If
                        Next
                    End If
                End If
            End Using

            Using regKey As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Session Manager", False)
                If regKey IsNot Nothing Then
                    Dim value As Object
                    value = regKey.GetValue("SetupExecute")

                    If (value IsNot Nothing AndAlso TypeOf (value) Is String()) Then
                        Dim entries As String() = DirectCast(value, String())
                        For Each item In entries
                            If (Not String.IsNullOrEmpty(item)) Then
                                result = True : Exit Try
                            End If
                        Next
                    End If
                End If
            End Using

        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Divides by 1024 until the value drops below 1024, stopping at terabytes, and formats with
    ''' two decimals in the current culture. For example, 1536 gives "1.50 Kб" and 5,000,000 gives
    ''' "4.77 Мб" (with a comma separator under a Russian culture). The sign is dropped, and
    ''' Long.MinValue makes Math.Abs throw OverflowException.
    ''' </summary>
    Public Shared Function BytesToString(ByVal numberBytes As Long) As String
        Dim res As Double
        Dim resString As String = String.Empty

        res = Math.Abs(numberBytes)

        If res < 1024 Then
            resString = $"{res:F2} байт"
        Else
            res = res / 1024
            If res < 1024 Then
                resString = $"{res:F2} Kб"
            Else
                res = res / 1024
                If res < 1024 Then
                    resString = $"{res:F2} Мб"
                Else
                    res = res / 1024
                    If res < 1024 Then
                        resString = $"{res:F2} Гб"
                    Else
                        res = res / 1024
                        ' Values of 1024 TB and above stay in terabytes rather than moving to a
                        ' larger unit.
                        resString = $"{res:F2} Тб"
                    End If
                End If
            End If
        End If

        Return resString
    End Function


    ''' <summary>
    ''' Set on the first LogEventToFile call and reused afterwards. It is the full executable path
    ''' plus ".log.txt", the same file that ExecuteCleanUp deletes.
    ''' </summary>
    Private Shared LogFilePath As String

    Public Shared Sub LogEventToFile(ByVal content As String)

        ' Each entry starts with a line break, so the first entry sits below the header and every
        ' entry begins on its own line.
        content = vbCrLf &
            String.Format("{1:HH:mm:ss}:" & vbTab & "{0}", content, Now)

        ' The header banner is added only on the first call in a process, and only when the log
        ' file does not exist yet; later calls just append.
        If String.IsNullOrEmpty(LogFilePath) Then
            LogFilePath = Common.FileMeFullName & ".log.txt"

            Dim _logFileInfo As New FileInfo(LogFilePath)
            If Not _logFileInfo.Exists Then

                content =
                    StrDup(40, "-") &
                    String.Format(" Запуск программы установки {0:dd.MM.yyyy, в HH:mm:ss} ", Now) &
                    StrDup(40, "-") &
                    vbCrLf &
                    content
            End If
            _logFileInfo = Nothing
        Else
        End If

        ' Append mode; WriteAllText creates the file if it is absent.
        My.Computer.FileSystem.WriteAllText(LogFilePath, content, True)

    End Sub

    ''' <summary>
    ''' Removes every file and folder whose name starts with the base name of the given file. It
    ''' searches the company folder under both local and roaming application data, where user-scoped
    ''' settings such as My.Settings are stored by default. Errors on single entries are swallowed,
    ''' so one locked item does not stop the rest.
    ''' </summary>
    Public Shared Sub DeleteSettings(ByVal fileName As String)
        Dim settingsFileName As String
        With New FileInfo(fileName)
            ' Strips the extension by text replacement, e.g. "setup.exe" becomes "setup"; every
            ' occurrence of the extension text in the name is removed, not only the last.
            settingsFileName = .Name.Replace(.Extension, String.Empty)
        End With

        Dim strSettingFilesFolderPath2Delete As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), My.Application.Info.CompanyName)
        With New DirectoryInfo(strSettingFilesFolderPath2Delete)
            If .Exists Then
                ' The trailing * matches any entry starting with the base name, such as the hashed
                ' per-executable folders the settings system creates.
                For Each SettingFile2Delete In .EnumerateFileSystemInfos(String.Concat(settingsFileName, "*"))
                    Try
                        If SettingFile2Delete.Attributes.HasFlag(FileAttributes.Directory) Then
                            With New DirectoryInfo(SettingFile2Delete.FullName)
                                .Delete(True)
                            End With
                        Else
                            SettingFile2Delete.Delete()
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        End With

        ' The same deletion repeated for the roaming profile folder.
        strSettingFilesFolderPath2Delete = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName)
        With New DirectoryInfo(strSettingFilesFolderPath2Delete)
            If .Exists Then
                For Each SettingFile2Delete In .EnumerateFileSystemInfos(String.Concat(settingsFileName, "*"))
                    Try
                        If SettingFile2Delete.Attributes.HasFlag(FileAttributes.Directory) Then
                            With New DirectoryInfo(SettingFile2Delete.FullName)
                                .Delete(True)
                            End With
                        Else
                            SettingFile2Delete.Delete()
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        End With
    End Sub


    ''' <summary>
    ''' Deletes the installation folders, helper script, log and help file next to the executable.
    ''' It then writes and starts a hidden batch file that removes the executable itself once it is
    ''' unlocked. The caller has to exit afterwards for the batch loop to finish.
    ''' </summary>
    Public Shared Sub ExecuteCleanUp()

        Dim resourceSet =
            My.Resources.ResourceManager.GetResourceSet(My.Application.Culture, True, True)

        For Each res As DictionaryEntry In resourceSet
            ' Any resource whose key contains "insfoldername", in any case, names a folder
            ' relative to the executable's directory; that folder is deleted recursively.
            If CStr(res.Key).ToLower.Contains("insfoldername") Then
                Dim insFolder As New DirectoryInfo(Path.Combine(Common.FileMePath, CStr(res.Value)))
                If insFolder.Exists Then
                    insFolder.Delete(True)
                End If
            End If
        Next

        'удаляем дополнительные файлы - вспомогательные, лицензия, справка
        Dim fileInfo2Delete As New FileInfo(Path.Combine(Common.FileMePath, ("SACWrapper.vbs")))
        If fileInfo2Delete.Exists Then
            fileInfo2Delete.Delete()
        End If

        fileInfo2Delete = Nothing
        'удаляем дополнительные файлы - вспомогательные, лицензия, справка
        fileInfo2Delete = New FileInfo(Path.Combine(Common.FileMePath, (Common.FileMeFullName & ".log.txt")))
        If fileInfo2Delete.Exists Then
            fileInfo2Delete.Delete()
        End If

        fileInfo2Delete = Nothing
        fileInfo2Delete = New FileInfo(Path.Combine(Common.FileMePath, My.Resources.HelpFileName))
        If fileInfo2Delete.Exists Then
            fileInfo2Delete.Delete()
        End If

        fileInfo2Delete = Nothing
        ' An old cleanup.bat is removed first; the write below replaces it anyway, since append is
        ' False.
        fileInfo2Delete = New FileInfo(Path.Combine(Common.FileMePath, ("cleanup.bat")))
        If fileInfo2Delete.Exists Then
            fileInfo2Delete.Delete()
        End If
        fileInfo2Delete = Nothing

        ' The batch waits 2 seconds, tries to delete the executable, and loops until the file is
        ' gone, because the running executable stays locked until its process exits; it then
        ' deletes itself. Names are relative, which is why the working directory is set to the
        ' executable's folder.
        Dim stringScript = String.Format(
                ":begin" & vbCrLf &
                "@timeout /t 2 /nobreak" & vbCrLf &
                "@del /F /Q ""{0}""" & vbCrLf &
                "@if exist ""{0}"" goto begin" & vbCrLf &
                "@del /F /Q ""{1}""", Common.FileMeName, "cleanup.bat")
        My.Computer.FileSystem.WriteAllText(Path.Combine(Common.FileMePath, "cleanup.bat"), stringScript, False, Encoding.GetEncoding(1251))

        Dim procInfo As New ProcessStartInfo
        With procInfo

            .WorkingDirectory = Common.FileMePath
            .FileName = "cleanup.bat"
            .WindowStyle = ProcessWindowStyle.Hidden
        End With

        Dim proc As New Process
        With proc
            .StartInfo = procInfo
            .Start()
        End With
    End Sub

    ''' <summary>
    ''' Builds the client executable path by moving the Program Files folder onto the drive in
    ''' FixedDriveName; e.g. "C:\Program Files" with "D:\" becomes "D:\Program Files\...\Client\"
    ''' plus the UI file name. Does nothing if the file is absent, and launch errors are swallowed.
    ''' </summary>
    Public Shared Sub RunClient()

        Dim pf = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

        ' Splitting on ":\" gives e.g. {"C", "Program Files"}. The first element is the drive
        ' letter replaced below, and Join with ":\" puts the path back together.
        Dim pfSplited() As String = pf.Split({":\"}, StringSplitOptions.RemoveEmptyEntries)

        pfSplited(0) = MyStepsValues.FixedDriveName.Replace(":", String.Empty).Replace("\", String.Empty)

        pf = Path.Combine(Join(pfSplited, ":\"), "SyriRex\EMail Sender v1.0")
        pf = Path.Combine(pf, "Client", My.Resources.ComponentNameUI)

        Dim fileInfo2Run As New FileInfo(pf)

        If fileInfo2Run.Exists Then
            Try
                System.Diagnostics.Process.Start(fileInfo2Run.FullName)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Scans installed services for one whose display or service name contains the service
    ''' component name, ignoring case. Matches that are already running are skipped and the search
    ''' continues. The first non-running match is started, and the method returns without waiting
    ''' for it to reach Running. Start errors are swallowed.
    ''' </summary>
    Public Shared Sub RunService()
        For Each sd In ServiceController.GetServices
            If sd.DisplayName.ToLower.Contains(My.Resources.ComponentNameService.ToLower) _
            Or sd.ServiceName.ToLower.Contains(My.Resources.ComponentNameService.ToLower.ToLower) _
            Then
                If sd.Status <> ServiceControllerStatus.Running Then
                    Try
                        sd.Start()
                    Catch ex As Exception

                    End Try
                    Exit Sub
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Outcome object returned by the operations above. It starts as Success and switches to Error
    ''' or Warning only when a non-empty text is assigned through ErrorDescription or
    ''' WarningDescription.
    ''' </summary>
    Public Class OperationResult
        Public Result As ResultType = ResultType.Success
        Public Property IsRestartRequired As Boolean = False
        Public Property ExitCode As Integer = 0
        Private _description As String = String.Empty
        Public Property Description As String
            Get
                Return _description
            End Get
            Set(value As String)
                ' Setting Description directly changes only the text, never Result.
                _description = value
            End Set
        End Property

        Public WriteOnly Property ErrorDescription As String
            Set(value As String)
                ' An empty message is ignored, so assigning an empty ex.Message leaves the result
                ' as Success. When both error and warning setters are used, the last non-empty one
                ' wins for both Result and text.
                If Not String.IsNullOrEmpty(value) Then
                    Result = ResultType.Error
                    _description = value
                End If
            End Set
        End Property

        Public WriteOnly Property WarningDescription As String
            Set(value As String)
                If Not String.IsNullOrEmpty(value) Then
                    Result = ResultType.Warning
                    _description = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Error is the first member and therefore the enum's default value; the Result field is
        ''' initialized explicitly to Success to avoid that default.
        ''' </summary>
        Public Enum ResultType
            [Error]
            Success
            Warning
        End Enum

    End Class
End Class
