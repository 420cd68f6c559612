' Keeps what the SQL Server stand-in's instances hold (their databases, procedures and OM.SystemPreferences
' rows) in one XML file between starts, as SQL Server keeps its databases when it or the machine restarts.
Imports System.IO

Friend Module Store

    Private _path As String
    Private _servers As List(Of ServerState)

    ''' <summary>Reads the file into the servers, if it exists; later changes are written to it.</summary>
    Public Sub Load(path As String, servers As List(Of ServerState))
        _path = path
        _servers = servers
        If Not File.Exists(path) Then Return
        For Each instance In XDocument.Load(path).Root.<instance>
            Dim server = servers.Find(Function(s) s.Info.Name.Equals(instance.@name, StringComparison.OrdinalIgnoreCase))
            If server Is Nothing Then Continue For
            For Each database In instance.<database>
                Dim db As New DatabaseState()
                For Each procedure In database.<procedure>
                    db.Procedures.Add(procedure.@name)
                Next
                For Each preferences In database.<preferences>
                    db.Preferences = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each row In preferences.<row>
                        db.Preferences(row.@key) = row.@value ' no value attribute: NULL
                    Next
                Next
                server.Databases(database.@name) = db
            Next
        Next
    End Sub

    ''' <summary>Writes what all instances hold, after a request has changed it.</summary>
    Public Sub Save()
        If _path Is Nothing Then Return
        SyncLock _servers
            Dim document = <instances>
                               <%= From s In _servers Select
                                   <instance name=<%= s.Info.Name %>>
                                       <%= From d In s.Databases Select
                                           <database name=<%= d.Key %>>
                                               <%= From p In d.Value.Procedures Select <procedure name=<%= p %>/> %>
                                               <%= If(d.Value.Preferences Is Nothing, Nothing,
                                                   <preferences>
                                                       <%= From r In d.Value.Preferences Select <row key=<%= r.Key %> value=<%= r.Value %>/> %>
                                                   </preferences>) %>
                                           </database> %>
                                   </instance> %>
                           </instances>
            document.Save(_path)
        End SyncLock
    End Sub

End Module
