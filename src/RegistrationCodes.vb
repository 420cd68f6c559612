''' <summary>
''' Registers the product's license in the target database and generates trial registration codes.
''' WriteToDatabase takes the name and codes collected in MyStepsValues and stores a trial code in
''' the LicenseValue system preference. It then calls the LicenseManager stored procedure, decodes
''' the license bytes it returns and, when a trial code was given, overwrites that preference with
''' the decoded text. GetTrial builds a 25-character code from date-derived hex parts, random filler
''' and a checksum from _StringHashRSA, and _IsTrial checks only the length of a cleaned code.
''' WriteToDatabase reports its failures through OperationResult.ErrorDescription instead of
''' throwing them.
''' </summary>
Public Class RegistrationCodes
    Public Shared Function WriteToDatabase() As Common.OperationResult
        ' Every error path below sets ErrorDescription and returns, so a result without it means
        ' the whole sequence ran.
        Dim result As New Common.OperationResult

        Try
            ' Connection builds a new connection aimed at master, so it must be opened and
            ' switched to the product database before any command runs.
            Dim conn As SqlClient.SqlConnection = SQL.Common.Connection
            conn.Open()
            conn.ChangeDatabase(My.Resources.SQLDatabaseName)

            Dim registrationName As String = MyStepsValues.RegistrationFullName
            ' Spaces and hyphens are stripped, so a code typed in groups such as ABC12-DEF34
            ' reaches the procedure as ABC12DEF34.
            Dim registrationFullCode As String = MyStepsValues.RegistrationFullCode.Replace(" ", "").Replace("-", "").Trim()
            Dim registrationTrialCode As String = MyStepsValues.RegistrationTrialCode.Replace(" ", "").Replace("-", "").Trim()

            'Запись в базу пробного ключа
            If Not String.IsNullOrEmpty(registrationTrialCode) Then
                ' This write happens before the procedure runs, so the trial code stays in the
                ' preference table even if registration later fails. SQL errors thrown by
                ' _UpdateSystemPreference end in the outer Catch.
                _UpdateSystemPreference(conn, "<LicenseInfo><RegistrationCode>" + registrationTrialCode + "</RegistrationCode></LicenseInfo>")
            End If

            'Регистрация и получение лицензии
            Using cmd As New SqlClient.SqlCommand("LicenseManager", conn)
                cmd.CommandType = CommandType.StoredProcedure
                ' A timeout of 0 lets the procedure run without a time limit.
                cmd.CommandTimeout = 0

                ' An empty name or code is sent as NULL rather than as an empty string.
                cmd.Parameters.Add("@registrationName", SqlDbType.NVarChar, -1).Value = IIf(String.IsNullOrEmpty(registrationName), DBNull.Value, registrationName)
                cmd.Parameters.Add("@registrationCode", SqlDbType.NVarChar, -1).Value = IIf(String.IsNullOrEmpty(registrationFullCode), DBNull.Value, registrationFullCode)
                ' Both outputs are InputOutput and seeded with DBNull, so the procedure receives
                ' NULL, and a NULL still there on return is read below as nothing returned.
                cmd.Parameters.Add("@licenseInfo", SqlDbType.VarBinary, -1).Direction = ParameterDirection.InputOutput
                cmd.Parameters("@licenseInfo").Value = DBNull.Value
                cmd.Parameters.Add("@errorDescription", SqlDbType.NVarChar, -1).Direction = ParameterDirection.InputOutput
                cmd.Parameters("@errorDescription").Value = DBNull.Value

                Try
                    cmd.ExecuteNonQuery()
                Catch ex As SqlClient.SqlException
                    result.ErrorDescription = "Ошибка выполнения процедуры регистрации: " + ex.Message
                    Return result
                End Try

                Dim licenseInfo() As Byte = Nothing
                With cmd.Parameters("@licenseInfo")
                    If .Value IsNot DBNull.Value Then
                        licenseInfo = DirectCast(.Value, Byte())
                    End If
                End With

                Dim errorDescription As String = String.Empty
                With cmd.Parameters("@errorDescription")
                    If .Value IsNot DBNull.Value Then
                        errorDescription = CStr(.Value)
                    End If
                End With

                ' A non-empty error text from the procedure wins over any license bytes it may
                ' also have returned.
                If Not String.IsNullOrEmpty(errorDescription) Then
                    result.ErrorDescription = errorDescription
                    Return result
                End If

                Dim licenseText As String = String.Empty

                Try
                    ' Any exception thrown while decoding the returned bytes is reported as a
                    ' license retrieval error.
                    licenseText = Common.DataDecode(licenseInfo)
                Catch ex As Exception
                    result.ErrorDescription = "Ошибка получения лицензии: " + ex.Message
                    Return result
                End Try

                ' With a trial code present, the decoded license text replaces the XML written
                ' earlier; without one, the preference is left untouched.
                If Not String.IsNullOrEmpty(registrationTrialCode) Then
                    _UpdateSystemPreference(conn, licenseText)
                End If
            End Using

        Catch ex As Exception
            result.ErrorDescription = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns five parts of three hex core digits, each followed by two filler characters; in
    ''' parts 2 to 5 the filler is later replaced by checksum digits. nowDate supplies the day,
    ''' month and year, while the validity span is measured from the system clock.
    ''' </summary>
    Public Shared Function GetTrial(numberTrialDays As Integer, nowDate As DateTime) As String
        Dim _resultString As String = String.Empty
        Dim rnd As New Random


        'Получаем пробную дату и валидируем
        Dim trialDate As DateTime = nowDate.AddDays(numberTrialDays)
        ' A random number of seconds, up to the end of the expiry day, is added, so codes issued
        ' together differ in their expiry second while keeping the same day.
        Dim fantomSecondsCount As Integer = rnd.Next(0, DateDiff(DateInterval.Second, trialDate, New DateTime(trialDate.Year, trialDate.Month, trialDate.Day, 23, 59, 59)))
        trialDate = trialDate.AddSeconds(fantomSecondsCount)
        ' Seconds from now to expiry, as at least six hex digits; 30 days is about 2,592,000
        ' seconds, 0x278D00, which parts 4 and 5 take as 278 and D00.
        Dim trialDateValidating As String = String.Format("{0:X6}", DateDiff(DateInterval.Second, Now, trialDate))
        Dim trialCodeCoreString As String = String.Empty

        For numberPart As Integer = 1 To 5
            Dim partCoreString As String = String.Empty

            Select Case numberPart
                Case 1
                    Do
                        ' Two random decimal digits and the two-digit day form a four-digit
                        ' number, retried until its hex form has exactly three digits (256 to
                        ' 4095); 15 with day 3 gives 1503, hex 5DF.
                        partCoreString = Hex(CInt(String.Format("{0:D2}{1:D2}", rnd.Next(0, 99), nowDate.Day)))
                    Loop While partCoreString.Length <> 3
                Case 2
                    Do
                        partCoreString = Hex(CInt(String.Format("{0:D2}{1:D2}", rnd.Next(0, 99), nowDate.Month)))
                    Loop While partCoreString.Length <> 3
                Case 3
                    ' Any year from 256 to 4095 gives exactly three hex digits.
                    partCoreString = Hex(nowDate.Year)
                Case 4
                    partCoreString = trialDateValidating.Substring(0, 3)
                Case 5
                    partCoreString = trialDateValidating.Substring(3, 3)
            End Select

            _resultString += partCoreString

            ' Each filler character is a digit 0-8 about a third of the time and a letter A-E
            ' otherwise, since Random.Next excludes its upper bound.
            For _partLen As Integer = 1 To 2
                If (rnd.Next(1, 100) <= 34) Then
                    _resultString += Chr(rnd.Next(48, 57))
                Else
                    _resultString += Chr(rnd.Next(65, 70))
                End If
            Next

            ' The core string holds only the 15 part digits, without filler, and is what the
            ' checksum is computed over.
            trialCodeCoreString += partCoreString
        Next

        ' The hash is padded to ten hex digits; only digits 2 to 9 are used below.
        Dim _validatingHash As String = String.Format("{0:X10}", _StringHashRSA(trialCodeCoreString))

        For numberPart As Integer = 2 To 5
            ' The filler of part n starts at (n-1)*5+3, for part 2 at index 8; both filler
            ' characters are removed and hash digits 2 and 3 go in their place. Part 1 keeps its
            ' random filler.
            _resultString = _resultString.Remove((numberPart - 1) * 5 + 3, 1)
            _resultString = _resultString.Remove((numberPart - 1) * 5 + 3, 1)

            _resultString = _resultString.Insert((numberPart - 1) * 5 + 3, _validatingHash.Substring((numberPart - 1) * 2, 1))
            _resultString = _resultString.Insert((numberPart - 1) * 5 + 4, _validatingHash.Substring((numberPart - 1) * 2 + 1, 1))
        Next

        Return _resultString
    End Function

    ''' <summary>
    ''' Drops every character other than digits, underscore and uppercase A-F, then accepts only the
    ''' 25-character length that GetTrial produces.
    ''' </summary>
    Private Shared Function _IsTrial(code As String) As Boolean
        Dim result As Boolean = False

        If (String.IsNullOrEmpty(code)) Then
            Return result
        End If

        Dim rgx = New System.Text.RegularExpressions.Regex("[^0-9_A-F]")
        code = rgx.Replace(code, String.Empty)

        If (Not String.IsNullOrEmpty(code)) Then
            result = (code.Length = 25)
        End If

        Return result
    End Function

    Private Shared Function _StringHashRSA(someString As String) As Integer
        Dim result As Integer = 0

        ' Sums the first and second halves of the 64-byte SHA-512 digest separately and multiplies
        ' them. Each half is at most 32 × 255 = 8160, so the product stays below 66,585,601 and
        ' fits in an Integer.
        Using sha512Managed As New Security.Cryptography.SHA512Managed()
            Dim hashArray = sha512Managed.ComputeHash(Text.Encoding.ASCII.GetBytes(someString))

            Dim part1 As Integer = 0
            Dim part2 As Integer = 0

            For grp As Integer = 0 To (hashArray.Length / 2 - 1)
                part1 += hashArray(grp)
            Next

            For grp As Integer = (hashArray.Length / 2) To (hashArray.Length - 1)
                part2 += hashArray(grp)
            Next

            result = part1 * part2
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Updates only an existing LicenseValue row; if that row is absent nothing is written. SQL
    ''' errors are rethrown as a plain Exception for the caller's handler.
    ''' </summary>
    Private Shared Sub _UpdateSystemPreference(conn As SqlClient.SqlConnection, value As String)
        Using setCmd As New SqlClient.SqlCommand("update [OM].[SystemPreferences] set [pref_value]=@pref_value where [pref_key]='LicenseValue'", conn)
            setCmd.CommandTimeout = 0

            setCmd.Parameters.Add("@pref_value", SqlDbType.NVarChar, -1).Value = value

            Try
                setCmd.ExecuteNonQuery()
            Catch ex As SqlClient.SqlException
                Throw New Exception("Ошибка выполнения команды регистрации: " + ex.Message)
            End Try
        End Using
    End Sub
End Class
