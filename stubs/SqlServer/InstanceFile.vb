' Reads the instance file of the SQL Server stand-in (stubs/instances.txt), which the TDS server and
' the WMI stand-in share.
Imports System.Collections.Generic
Imports System.IO

''' <summary>
''' Reads the instance file into one instance per line, skipping blank lines and lines starting with
''' "#", and splits each line on "|" and its logins on ",".
''' </summary>
Friend Class SqlInstanceInfo
    Public Name As String
    Public Port As Integer
    Public Version As String
    Public Edition As String
    Public FullTextInstalled As Boolean
    Public WindowsSignInOnly As Boolean
    ''' <summary>SQL login name (any case) to its password and its create-database right.</summary>
    Public Logins As New Dictionary(Of String, KeyValuePair(Of String, Boolean))(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property IsDefault As Boolean
        Get
            Return Name.Equals("MSSQLSERVER", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property ServiceName As String
        Get
            Return If(IsDefault, "MSSQLSERVER", "MSSQL$" & Name)
        End Get
    End Property

    Public Shared Function Load(path As String) As List(Of SqlInstanceInfo)
        Dim result As New List(Of SqlInstanceInfo)
        For Each line In File.ReadAllLines(path)
            If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
            Dim f = Array.ConvertAll(line.Split("|"c), Function(s) s.Trim())
            Dim i As New SqlInstanceInfo With {
                .Name = f(0), .Port = Integer.Parse(f(1)), .Version = f(2), .Edition = f(3),
                .FullTextInstalled = f(4) = "yes", .WindowsSignInOnly = f(5) = "yes"}
            For Each login In f(6).Split(","c)
                Dim p = login.Trim().Split(":"c)
                If p.Length = 3 Then i.Logins(p(0)) = New KeyValuePair(Of String, Boolean)(p(1), p(2) = "yes")
            Next
            result.Add(i)
        Next
        Return result
    End Function
End Class
