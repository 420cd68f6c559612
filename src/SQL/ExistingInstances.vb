' Finds local SQL Server engine instances through WMI and tests each one for use by the installer.
' _GetCorrectWmiNameSpace locates the provider namespace, and Enumerate lists engine services
' there. For each service it reads version and edition with _GetWmiPropertyValueForEngineService,
' keeps major versions above 9 and connects with Windows authentication to run the permission,
' full-text and login-mode query that Common.CheckSQLServer also uses. IsExists reuses the
' namespace lookup and service-name parsing to test whether an instance name is already installed.
' When no provider namespace is found, Enumerate returns an empty list and IsExists returns False
' without querying.
Imports System.Data.SqlClient
Imports System.Management

Namespace SQL
Public Class ExistingInstances

    ''' <summary>
    ''' Describes one instance and the result of checking it; IsError and IsWarning carry the
    ''' outcome and the matching description holds the message.
    ''' </summary>
    Structure Instance
        Public Name As String
        Public Version As String
        Public Edition As String
        ''' <summary>
        ''' True when the server accepts SQL logins and not only Windows authentication; it stays
        ''' False if the check could not run.
        ''' </summary>
        Public SQLAuthorizationEnabled As Boolean
        Public IsError As Boolean
        Public IsWarning As Boolean
        Public ErrorDescription As String
        Public WarningDescription As String
    End Structure

    ''' <summary>
    ''' Возвращает List установленных инстансов SQL Server версии 10 и выше, найденных через WMI
    ''' </summary>
    Public Shared Function Enumerate() As List(Of Instance)
        Dim existingInstances As New List(Of Instance)
        Dim ns As String = _GetCorrectWmiNameSpace()

        ' An empty namespace means no usable SQL Server WMI provider, so nothing is listed.
        If (Equals(ns, String.Empty)) Then
            Return existingInstances
        End If

        Dim wmiQuery As String = String.Format("select * from SqlServiceAdvancedProperty where SQLServiceType = 1 and PropertyName = 'instanceID'")
        Dim query = New ManagementObjectSearcher(ns, wmiQuery)
        If query.Get().Count = 0 Then
            Return existingInstances
        End If


        For Each result As ManagementObject In query.Get()

            ' Only ServiceName is used from each row; version and edition are fetched per service
            ' by separate queries.
            Dim serviceName As String = result("ServiceName").ToString()
            Dim instanceName As String = _GetInstanceNameFromServiceName(serviceName)
            Dim version As String = _GetWmiPropertyValueForEngineService(serviceName, ns, "Version")
            Dim edition As String = _GetWmiPropertyValueForEngineService(serviceName, ns, "SKUNAME")

            ' Only the part before the first dot counts: a version starting with 10. is kept, one
            ' starting with 9. is skipped, and so is a version with no dot.
            If (Not String.IsNullOrEmpty(version) AndAlso version.Contains(".")) Then
                Dim versionPart1 As String = version.Split("."c)(0)

                If (IsNumeric(versionPart1) AndAlso Convert.ToInt32(versionPart1) > 9) Then
                    Dim foundInstance As New Instance()
                    foundInstance.Name = instanceName
                    foundInstance.Edition = edition
                    foundInstance.Version = version


                    ' A service name without $ gives the plain machine name as the data source;
                    ' one with $ gives machine\instance.
                    Dim instanceNameFull As String = My.Computer.Name
                    If (serviceName.Contains("$")) Then
                        instanceNameFull += "\" + instanceName
                    End If

                    Dim sqlBuilder As New SqlConnectionStringBuilder()
                    sqlBuilder.ConnectTimeout = 15
                    With sqlBuilder
                        .DataSource = instanceNameFull
                        .InitialCatalog = "master"
                        .IntegratedSecurity = True
                    End With

                    ' Unlike CheckSQLServer, this check uses the current Windows account and a
                    ' 15-second timeout and does not stop at the first failure; both checks can
                    ' set IsError, and the full-text message overwrites the permission one.
                    Using sqlConn = New SqlConnection(sqlBuilder.ToString())
                        Try
                            sqlConn.Open()

                            Using cmd = New SqlCommand("select convert(bit, PERMISSIONS() & 1), convert(bit, FULLTEXTSERVICEPROPERTY('IsFulltextInstalled')), ~convert(bit, SERVERPROPERTY('IsIntegratedSecurityOnly'))", sqlConn)
                                cmd.CommandTimeout = 15

                                Try
                                    Using r = cmd.ExecuteReader(CommandBehavior.SingleRow Or CommandBehavior.CloseConnection)
                                        While r.Read()
                                            If (Not r.IsDBNull(0) AndAlso Not r.GetBoolean(0)) Then
                                                foundInstance.IsError = True
                                                foundInstance.ErrorDescription = String.Format("У текущего пользователя отсутствуют права на создание базы данных")
                                            End If

                                            If (Not r.IsDBNull(1) AndAlso Not r.GetBoolean(1)) Then
                                                foundInstance.IsError = True
                                                foundInstance.ErrorDescription = String.Format("На сервере SQL не установлена служба полнотекстового поиска (Full-text search)")
                                            End If

                                            If (Not r.IsDBNull(2)) Then
                                                foundInstance.SQLAuthorizationEnabled = r.GetBoolean(2)
                                            End If
                                        End While
                                    End Using
                                Catch ex As Exception
                                    foundInstance.IsError = True
                                    foundInstance.ErrorDescription = String.Format("Ошибка выполнения запроса проверки: {0}", ex.Message)
                                End Try
                            End Using

                        Catch ex As Exception
                            foundInstance.IsError = True
                            foundInstance.ErrorDescription = String.Format("Ошибка подключения: {0}", ex.Message)
                        End Try
                    End Using

                    ' Instances are added even when IsError is set, so callers can show why an
                    ' instance is unusable.
                    existingInstances.Add(foundInstance)
                End If
            End If
        Next

        Return existingInstances
    End Function

    ''' <summary>
    ''' Compares trimmed, lower-cased text against the instance name derived from each engine
    ''' service.
    ''' </summary>
    Public Shared Function IsExists(instanceName As String) As Boolean
        Dim result As Boolean = False
        Dim ns As String = _GetCorrectWmiNameSpace()

        If (Equals(ns, String.Empty)) Then
            Return result
        End If

        Dim wmiQuery As String = String.Format("select * from SqlServiceAdvancedProperty where SQLServiceType = 1 and PropertyName = 'instanceID'")
        Dim query = New ManagementObjectSearcher(ns, wmiQuery)
        If query.Get().Count = 0 Then
            Return result
        End If

        ' Only the text after the last backslash is kept, so HOST\INST is matched as INST.
        If (Not String.IsNullOrEmpty(instanceName) AndAlso instanceName.Contains("\")) Then
            instanceName = (instanceName.Split({"\"}, StringSplitOptions.RemoveEmptyEntries)).ElementAt((instanceName.Split({"\"}, StringSplitOptions.RemoveEmptyEntries)).Length - 1)
        End If


        For Each ManObj As ManagementObject In query.Get()
            Dim serviceName As String = ManObj("ServiceName").ToString()
            Dim iname As String = _GetInstanceNameFromServiceName(serviceName)

            ' A null or empty name on either side never matches.
            If (Not String.IsNullOrEmpty(iname) And Not String.IsNullOrEmpty(instanceName)) Then
                If (iname.Trim().ToLowerInvariant() = instanceName.Trim().ToLowerInvariant()) Then
                    result = True
                    Exit For
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Lists the child namespaces of root\Microsoft\sqlserver and prefers ComputerManagement10 over
    ''' ComputerManagement. It returns an empty string when neither exists or the root cannot be
    ''' read, since a ManagementException leaves the list empty.
    ''' </summary>
    Private Shared Function _GetCorrectWmiNameSpace() As String
        Dim defaultNS As String = "root\Microsoft\sqlserver"
        Dim childNamespaces As New List(Of String)

        Try
            Dim namespaceClass = New Management.ManagementClass(New Management.ManagementScope(defaultNS), New ManagementPath("__namespace"), Nothing)
            For Each namespaceObject As ManagementObject In namespaceClass.GetInstances()
                childNamespaces.Add(namespaceObject("Name").ToString())
            Next
        Catch ex As Management.ManagementException
        End Try

        If (childNamespaces.Count > 0) Then
            If (childNamespaces.Contains("ComputerManagement10")) Then
                defaultNS += "\ComputerManagement10"
            ElseIf (childNamespaces.Contains("ComputerManagement")) Then
                defaultNS += "\ComputerManagement"
            Else
                defaultNS = String.Empty
            End If
        Else
            defaultNS = String.Empty
        End If

        Return defaultNS
    End Function


    ''' <summary>
    ''' MSSQL$INST gives INST; a name without $ comes back unchanged, a name with more than one $ is
    ''' returned whole, and null or empty gives an empty string.
    ''' </summary>
    Private Shared Function _GetInstanceNameFromServiceName(serviceName As String) As String
        If (Not String.IsNullOrEmpty(serviceName)) Then
            If Not serviceName.Contains("$") Then
                Return serviceName
            End If
            Dim instanceNameParts = serviceName.Split({"$"}, StringSplitOptions.RemoveEmptyEntries)
            If instanceNameParts.Length = 2 Then
                Return instanceNameParts(1)
            End If

            Return serviceName
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns the PropertyStrValue of the last matching row, or an empty string when the service
    ''' has no such property.
    ''' </summary>
    Private Shared Function _GetWmiPropertyValueForEngineService(serviceName As String, wmiNamespace As String, propertyName As String) As String
        Dim result As String = String.Empty

        Dim wmiQuery As String = String.Format("select * from SqlServiceAdvancedProperty where SQLServiceType = 1 and PropertyName = '{0}' and ServiceName = '{1}'", propertyName, serviceName)
        Dim query = New ManagementObjectSearcher(wmiNamespace, wmiQuery)

        For Each ManObj As ManagementObject In query.Get()
            result = ManObj("PropertyStrValue").ToString()
        Next

        Return result
    End Function
End Class
End Namespace
