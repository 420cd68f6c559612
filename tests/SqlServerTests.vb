Imports SetupAllComponents
Imports Resources = SetupAllComponents.My.Resources.Resources

''' <summary>Step 3's instance list and connection check, database creation and registration, against the stand-ins.</summary>
<Collection("Stand-ins")>
Public Class SqlServerTests

    Private ReadOnly _standIns As StandIns

    Public Sub New(standIns As StandIns)
        _standIns = standIns
    End Sub

    ''' <summary>
    ''' A missing user selects Windows sign-in; CheckSQLServer, SetupDatabase and WriteToDatabase
    ''' take no arguments and read these shared values, so each call uses the most recent Choose.
    ''' </summary>
    Private Shared Sub Choose(server As String, Optional user As String = Nothing, Optional password As String = Nothing)
        MyStepsValues.CurrentStep = 3
        MyStepsValues.SQLName = server
        MyStepsValues.SQLUseTrustedConnection = user Is Nothing
        MyStepsValues.SQLUser = user
        MyStepsValues.SQLPassword = password
    End Sub

    <Fact>
    Public Sub EnumerateListsTheLocalInstancesOfVersion10AndLater()
        Dim found = SQL.ExistingInstances.Enumerate()

        ' The order matters here: found(1) is SQLEXPRESS and found(2) is NOFULLTEXT in the checks
        ' that follow.
        Assert.Equal({"MSSQLSERVER", "SQLEXPRESS", "NOFULLTEXT"}, found.Select(Function(i) i.Name))
        Assert.Equal("10.50.1600.1", found(1).Version)
        Assert.Equal("Express Edition", found(1).Edition)
        ' The description is passed as the failure message, so a wrong answer shows why.
        Assert.False(found(1).IsError, found(1).ErrorDescription)
        Assert.True(found(2).IsError)
        Assert.Contains("Full-text", found(2).ErrorDescription)
        ' An instance in error also reports SQL Server sign-in as disabled.
        Assert.False(found(2).SQLAuthorizationEnabled)

        Assert.True(SQL.ExistingInstances.IsExists(".\SQLEXPRESS"))
        ' IsExists accepts the machine's own name in place of "." and matches the instance name
        ' regardless of case.
        Assert.True(SQL.ExistingInstances.IsExists(My.Computer.Name & "\sqlexpress"))
        Assert.False(SQL.ExistingInstances.IsExists(".\LEGACY2"))
    End Sub

    <Fact>
    Public Sub CheckOfANetworkServerWithSqlSignIn()
        ' Three sign-ins go to the same server: the right password, a wrong one, and a user that
        ' may sign in but lacks the right to create a database.
        Choose("127.0.0.1", "setup", "Setup2008")
        Dim passed = SQL.Common.CheckSQLServer()
        Assert.False(passed.IsError, passed.ErrorDescription)
        Assert.True(passed.SQLAuthorizationEnabled)

        Choose("127.0.0.1", "setup", "wrong")
        Dim refused = SQL.Common.CheckSQLServer()
        Assert.True(refused.IsError)
        Assert.Contains("Login failed for user 'setup'", refused.ErrorDescription)

        Choose("127.0.0.1", "reader", "Reader2008")
        Dim withoutRight = SQL.Common.CheckSQLServer()
        Assert.True(withoutRight.IsError)
        ' This description is the wizard's own text, compared exactly, not the server's message.
        Assert.Equal("У пользователя отсутствуют права на создание базы данных", withoutRight.ErrorDescription)
    End Sub

    <Fact>
    Public Sub CheckOfALocalInstanceWithWindowsSignIn()
        ' Windows sign-in to local instances: SQLEXPRESS passes, while NOFULLTEXT fails with a
        ' description naming Full-text.
        Choose(".\SQLEXPRESS")
        Dim passed = SQL.Common.CheckSQLServer()
        Assert.False(passed.IsError, passed.ErrorDescription)

        Choose(".\NOFULLTEXT")
        Dim withoutFullText = SQL.Common.CheckSQLServer()
        Assert.True(withoutFullText.IsError)
        Assert.Contains("Full-text", withoutFullText.ErrorDescription)
    End Sub

    <Fact>
    Public Sub SetupDatabaseCreatesTheProductDatabase()
        ' A bare machine name addresses this machine's default instance.
        Choose(My.Computer.Name, "setup", "Setup2008")

        Dim result = SQL.Common.SetupDatabase()

        Assert.Equal(Common.OperationResult.ResultType.Success, result.Result)
        Dim check = SQL.Common.CheckSQLServer()
        ' Once the database exists, the check turns into a warning that quotes the database name.
        Assert.True(check.IsWarning)
        Assert.Contains("""" & Resources.SQLDatabaseName & """", check.WarningDescription)
    End Sub

    <Fact>
    Public Sub RegistrationWritesTheTrialCodeAndReportsTheRefusal()
        Choose(".\SQLEXPRESS")
        ' Databases created here last for the rest of the collection, because StandIns deletes
        ' databases.xml only when it starts.
        Assert.Equal(Common.OperationResult.ResultType.Success, SQL.Common.SetupDatabase().Result)
        Dim code = RegistrationCodes.GetTrial(30, Now)
        MyStepsValues.RegistrationTrialCode = code
        MyStepsValues.RegistrationFullName = ""
        MyStepsValues.RegistrationFullCode = ""

        Dim result = RegistrationCodes.WriteToDatabase()

        ' The result is an Error even though the log below shows that the LicenseValue update
        ' reached the database, carrying the trial code in LicenseInfo XML.
        Assert.Equal(Common.OperationResult.ResultType.Error, result.Result)
        Assert.StartsWith("Регистрация отклонена", result.Description)
        Assert.Contains(Resources.SQLDatabaseName & ": [OM].[SystemPreferences] LicenseValue = <LicenseInfo><RegistrationCode>" & code & "</RegistrationCode></LicenseInfo>", _standIns.SqlServerLog())
    End Sub

    <Fact>
    Public Sub RegistrationWithoutTheDatabaseFails()
        ' No test here creates the product database on NOFULLTEXT, so the server's "does not
        ' exist" error reaches the result's description.
        Choose(".\NOFULLTEXT")
        MyStepsValues.RegistrationTrialCode = ""
        MyStepsValues.RegistrationFullName = "Name"
        MyStepsValues.RegistrationFullCode = "ABCDE-12345"

        Dim result = RegistrationCodes.WriteToDatabase()

        Assert.Equal(Common.OperationResult.ResultType.Error, result.Result)
        Assert.Contains("Database '" & Resources.SQLDatabaseName & "' does not exist", result.Description)
    End Sub

End Class
