' Provides the installer's SQL Server plumbing: a connection factory built from the values the
' user entered, a pre-install server check and the database creation run. SetupDatabase first
' calls CheckSQLServer, then executes the embedded creation script batch by batch on a new
' connection from the Connection property. ExpressInstanceName picks an instance name not yet
' taken, using FoundSQLServersTable. Every setting comes from MyStepsValues, so those values must
' be filled in before any member here is used.
Imports System.Data.SqlClient
Imports SetupAllComponents.SQL.ExistingInstances

Namespace SQL
    Friend Class Common
        ''' <summary>
        ''' Picks a name above every numeric suffix already found. For rows SyriRex and SyriRex2
        ''' the result is SyriRex3; with no rows it is plain SyriRex. Other numbers depend on row
        ''' order.
        ''' </summary>
        Public Shared Function ExpressInstanceName() As String
            ' The LIKE filter matches names that start with the prefix, so the suffix left after
            ' removing it can be empty, numeric or arbitrary text.
            Dim expressInstancesRows = MyStepsValues.FoundSQLServersTable.Select("[Экземпляр] like 'SyriRex%'")
            Dim ExpressNumber As Integer = 0

            For Each row In expressInstancesRows
                Dim ExpressNumberStr As String = CStr(row("Экземпляр")).Replace("SyriRex", String.Empty)
                ' A missing or non-numeric suffix only adds one to the counter, while a numeric
                ' one pushes the counter past that number.
                If (String.IsNullOrEmpty(ExpressNumberStr) OrElse Not IsNumeric(ExpressNumberStr)) Then
                    ExpressNumber += 1
                    Continue For
                End If

                Dim ExpressNumberParsed As Integer = CInt(ExpressNumberStr)

                If (ExpressNumberParsed >= ExpressNumber) Then
                    ExpressNumber = ExpressNumberParsed + 1
                End If
            Next

            Dim result As String = "SyriRex"
            If (ExpressNumber > 0) Then
                result += CStr(ExpressNumber)
            End If

            Return result
        End Function

        Public Shared ReadOnly Property Connection As SqlConnection
            Get
                ' Each read creates a new, unopened SqlConnection aimed at master with a 60-second
                ' connect timeout; callers open and dispose it.
                Dim SQLBuilder As New SqlConnectionStringBuilder()
                SQLBuilder.ConnectTimeout = 60
                SQLBuilder.InitialCatalog = "master"
                With SQLBuilder
                    .DataSource = MyStepsValues.SQLName
                    .IntegratedSecurity = MyStepsValues.SQLUseTrustedConnection
                    ' A user and password are set only for SQL authentication; with integrated
                    ' security the Windows account of the process is used.
                    If (Not MyStepsValues.SQLUseTrustedConnection) Then
                        .UserID = MyStepsValues.SQLUser
                        .Password = MyStepsValues.SQLPassword
                    End If
                End With

                Return New SqlConnection(SQLBuilder.ToString())
            End Get
        End Property

        ''' <summary>
        ''' Permission, full-text, connection and query failures set IsError with their
        ''' ErrorDescription; IsError is the flag that frmLongOperation and SetupDatabase check.
        ''' </summary>
        Public Shared Function CheckSQLServer() As Instance
            Dim instance As New Instance

            Using sqlConn = Connection
                Try
                    sqlConn.Open()

                    ' Reads one row of three bits: PERMISSIONS() bit 1 (CREATE DATABASE), whether
                    ' full-text search is installed, and whether SQL logins are allowed, as the
                    ' inverse of integrated-only security.
                    Using cmd = New SqlCommand("select convert(bit, PERMISSIONS() & 1), convert(bit, FULLTEXTSERVICEPROPERTY('IsFulltextInstalled')), ~convert(bit, SERVERPROPERTY('IsIntegratedSecurityOnly'))", sqlConn)
                        cmd.CommandTimeout = 60

                        Try
                            Using r = cmd.ExecuteReader(CommandBehavior.SingleRow)
                                While r.Read()
                                    ' A NULL in a column is not treated as a failure; only an
                                    ' explicit 0 stops the check.
                                    If (Not r.IsDBNull(0) AndAlso Not r.GetBoolean(0)) Then
                                        instance.IsError = True
                                        instance.ErrorDescription = String.Format("У пользователя отсутствуют права на создание базы данных")
                                        ' Returning from inside the Using blocks still disposes
                                        ' the reader, the command and the connection.
                                        Return instance
                                    End If

                                    If (Not r.IsDBNull(1) AndAlso Not r.GetBoolean(1)) Then
                                        instance.IsError = True
                                        instance.ErrorDescription = String.Format("На сервере SQL не установлена служба полнотекстового поиска (Full-text search)")
                                        Return instance
                                    End If

                                    If (Not r.IsDBNull(2)) Then
                                        instance.SQLAuthorizationEnabled = r.GetBoolean(2)
                                    End If
                                End While
                            End Using
                        Catch ex As Exception
                            instance.IsError = True
                            instance.ErrorDescription = String.Format("Ошибка выполнения запроса проверки сервера: {0}", ex.Message)
                            Return instance
                        End Try
                    End Using

                    ' Runs on the same open connection; CloseConnection makes closing the reader
                    ' close that connection too.
                    Using cmd = New SqlCommand("if exists(select * from sys.databases where name='" + My.Resources.SQLDatabaseName + "') select convert(bit, 1) else select convert(bit, 0)", sqlConn)
                        cmd.CommandTimeout = 60

                        Try
                            Using r = cmd.ExecuteReader(CommandBehavior.SingleResult Or CommandBehavior.CloseConnection)
                                While r.Read()

                                    ' An existing database is only a warning, not an error, so
                                    ' SetupDatabase still runs the script against it.
                                    If (Not r.IsDBNull(0) AndAlso r.GetBoolean(0)) Then
                                        instance.IsWarning = True
                                        instance.WarningDescription = String.Format("На выбранном сервере уже существует база даннных """ + My.Resources.SQLDatabaseName + """" + vbCrLf _
                                                                                    + " Если продолжить установку, то существующая база данных будет перезаписана!")
                                    End If
                                End While
                            End Using
                        Catch ex As Exception
                            instance.IsError = True
                            instance.ErrorDescription = String.Format("Ошибка выполнения запроса проверки наличия базы: {0}", ex.Message)
                            Return instance
                        End Try
                    End Using
                Catch ex As Exception
                    ' Reached mainly when Open fails, since both query steps catch their own
                    ' exceptions.
                    instance.IsError = True
                    instance.ErrorDescription = String.Format("Ошибка подключения: {0}", ex.Message)
                End Try
            End Using

            Return instance
        End Function

        Public Shared Function SetupDatabase() As SetupAllComponents.Common.OperationResult
            Dim result As New SetupAllComponents.Common.OperationResult

            Try
                ' Warnings from the check are ignored here; only IsError stops the installation.
                Dim instance = CheckSQLServer()
                If (instance.IsError) Then
                    Throw New Exception(String.Format("Ошибка проверки SQL сервера ""{0}"": {1}", MyStepsValues.SQLName, instance.ErrorDescription))
                End If

                Using conn = Connection
                    conn.Open()

                    Using cmd = New SqlClient.SqlCommand
                        ' No time limit, since the creation script may run long.
                        cmd.CommandTimeout = 0
                        cmd.Connection = conn

                        ' GO is a client-side batch separator, not T-SQL, so the script is split
                        ' on GO followed by CRLF and each batch is sent alone. Empty pieces are
                        ' dropped, and the first failing batch stops the run with its text in the
                        ' message.
                        For Each command As String In My.Resources.Создание_БД.Split(New String() {"GO" + vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                            cmd.CommandText = command
                            Try
                                cmd.ExecuteNonQuery()
                            Catch ex As SqlException
                                Throw New Exception(String.Format("Ошибка выполнения запроса <{0}>: {1}", command, ex.Message))
                            End Try
                        Next
                    End Using
                End Using

            Catch ex As Exception
                ' Every failure, including the check and batch errors thrown above, ends up here
                ' as ErrorDescription.
                result.ErrorDescription = ex.Message
            End Try

            Return result
        End Function
    End Class
End Namespace
