' Stand-in for WMI (System.Management), which only Windows has; Mono's own assembly throws
' NotImplementedException. It holds only the members the wizard calls, and answers from the SQL Server
' stand-in's instance file, named by the environment variable SQLSERVER_STANDIN_INSTANCES: the
' namespace root\Microsoft\sqlserver\ComputerManagement10 with one SqlServiceAdvancedProperty row per
' instance and property. Without instances there is no SQL Server namespace, as on a machine without
' SQL Server.
Imports System.Text.RegularExpressions

Public Class ManagementException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class ManagementScope
    Friend ReadOnly Path As String

    Public Sub New(path As String)
        Me.Path = path
    End Sub
End Class

Public Class ManagementPath
    Friend ReadOnly Path As String

    Public Sub New(path As String)
        Me.Path = path
    End Sub
End Class

Public Class ObjectGetOptions
End Class

Public Class ManagementObject
    Private ReadOnly _properties As Dictionary(Of String, Object)

    Friend Sub New(properties As Dictionary(Of String, Object))
        _properties = properties
    End Sub

    Default Public ReadOnly Property Item(propertyName As String) As Object
        Get
            ' An unknown property name throws the dictionary's KeyNotFoundException here, where
            ' WMI throws ManagementException.
            Return _properties(propertyName)
        End Get
    End Property
End Class

Public Class ManagementObjectCollection
    Implements IEnumerable

    Private ReadOnly _objects As List(Of ManagementObject)

    Friend Sub New(objects As List(Of ManagementObject))
        _objects = objects
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _objects.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _objects.GetEnumerator()
    End Function
End Class

''' <summary>A WMI class; here only __namespace, whose instances are the child namespaces.</summary>
Public Class ManagementClass
    Private ReadOnly _scope As ManagementScope
    Private ReadOnly _path As ManagementPath

    Public Sub New(scope As ManagementScope, path As ManagementPath, options As ObjectGetOptions)
        _scope = scope
        _path = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim children = Repository.Namespaces().
            Where(Function(n) n.StartsWith(_scope.Path & "\", StringComparison.OrdinalIgnoreCase)).
            Select(Function(n) n.Substring(_scope.Path.Length + 1)).
            Where(Function(n) Not n.Contains("\")).ToList()
        ' A namespace without child namespaces, or any class other than __namespace, throws
        ' "Invalid namespace" here, where WMI would return an empty collection or that class's
        ' instances.
        If children.Count = 0 OrElse Not _path.Path.Equals("__namespace", StringComparison.OrdinalIgnoreCase) Then
            Throw New ManagementException("Invalid namespace")
        End If
        Return New ManagementObjectCollection(children.Select(
            Function(n) New ManagementObject(New Dictionary(Of String, Object) From {{"Name", n}})).ToList())
    End Function
End Class

''' <summary>Runs "select * from Class where Property = value and ..." over the repository's rows.</summary>
Public Class ManagementObjectSearcher
    Private ReadOnly _namespace As String
    Private ReadOnly _query As String

    Public Sub New(scope As String, queryString As String)
        _namespace = scope
        _query = queryString
    End Sub

    Public Function [Get]() As ManagementObjectCollection
        If Not Repository.Namespaces().Contains(_namespace, StringComparer.OrdinalIgnoreCase) Then
            Throw New ManagementException("Invalid namespace")
        End If
        Dim m = Regex.Match(_query, "^\s*select\s+\*\s+from\s+(\w+)(\s+where\s+(.*))?$", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New ManagementException("Invalid query")
        Dim conditions = New List(Of KeyValuePair(Of String, String))
        If m.Groups(3).Success Then
            For Each condition In Regex.Split(m.Groups(3).Value, "\s+and\s+", RegexOptions.IgnoreCase)
                Dim c = Regex.Match(condition, "^\s*(\w+)\s*=\s*(?:'([^']*)'|(\S+))\s*$")
                If Not c.Success Then Throw New ManagementException("Invalid query")
                conditions.Add(New KeyValuePair(Of String, String)(c.Groups(1).Value, c.Groups(2).Value & c.Groups(3).Value))
            Next
        End If
        ' Every class but SqlServiceAdvancedProperty yields an empty collection here, where WMI
        ' would list that class's instances or throw for a class it does not know.
        Dim rows = If(m.Groups(1).Value.Equals("SqlServiceAdvancedProperty", StringComparison.OrdinalIgnoreCase),
                      Repository.AdvancedProperties(), New List(Of Dictionary(Of String, Object)))
        Return New ManagementObjectCollection(rows.
            Where(Function(r) conditions.All(Function(c) r.ContainsKey(c.Key) AndAlso
                      String.Equals(CStr(r(c.Key)), c.Value, StringComparison.OrdinalIgnoreCase))).
            Select(Function(r) New ManagementObject(r)).ToList())
    End Function
End Class

Friend Module Repository

    Private Const SqlServerNamespace As String = "root\Microsoft\sqlserver"

    Private Function Instances() As List(Of SqlInstanceInfo)
        Dim file = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_INSTANCES")
        If String.IsNullOrEmpty(file) OrElse Not IO.File.Exists(file) Then Return New List(Of SqlInstanceInfo)
        Return SqlInstanceInfo.Load(file)
    End Function

    Public Function Namespaces() As List(Of String)
        If Instances().Count = 0 Then Return New List(Of String)
        Return New List(Of String) From {SqlServerNamespace, SqlServerNamespace & "\ComputerManagement10"}
    End Function

    ''' <summary>Per database engine service (SQLServiceType 1): instanceID, Version and SKUNAME.</summary>
    Public Function AdvancedProperties() As List(Of Dictionary(Of String, Object))
        Dim rows As New List(Of Dictionary(Of String, Object))
        For Each i In Instances()
            For Each p In {New KeyValuePair(Of String, String)("instanceID", "MSSQL10_50." & i.Name),
                           New KeyValuePair(Of String, String)("Version", i.Version),
                           New KeyValuePair(Of String, String)("SKUNAME", i.Edition)}
                rows.Add(New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"ServiceName", i.ServiceName}, {"SQLServiceType", 1},
                    {"PropertyName", p.Key}, {"PropertyStrValue", p.Value}})
            Next
        Next
        Return rows
    End Function

End Module
