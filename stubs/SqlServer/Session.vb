' One client connection of the SQL Server stand-in: TDS 7.4 messages in, token streams out. Facts on
' the protocol: MS-TDS; for Windows sign-in, SPNEGO (RFC 4178) around NTLM (MS-NLMP).
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Friend Class Session

    Private Const RefusalText As String = "Регистрация отклонена: сервер лицензий не подтвердил код регистрации"

    Private ReadOnly _server As ServerState
    Private ReadOnly _stream As Stream
    Private _canCreateDatabase As Boolean
    Private _loginDatabase As String = "master"
    Private _database As String = "master"

    Public Sub New(server As ServerState, stream As Stream)
        _server = server
        _stream = stream
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim data = ReadMessage(type, status)
                If data Is Nothing Then Exit Do
                ' RESETCONNECTION: a pooled connection starts again in its login database.
                If (status And &H18) <> 0 Then _database = _loginDatabase
                Select Case type
                    Case &H12 : SendPreLogin()
                    Case &H10 : OnLogin(data)
                    Case &H11 : SendLoginReply() ' the NTLM AUTHENTICATE, taken without verifying it
                    Case &H1 : OnBatch(Encoding.Unicode.GetString(data, BitConverter.ToInt32(data, 0), data.Length - BitConverter.ToInt32(data, 0)))
                    Case &H3 : OnRpc(data)
                    ' Any other message type, an attention among them, gets a plain DONE here,
                    ' unlike SQL Server, which acts on it and acknowledges an attention with the
                    ' DONE_ATTN status bit.
                    Case Else : Send(Done(&HFD, 0, 0, 0))
                End Select
            Loop
        Catch ex As Exception
            ' A request the stand-in can't read ends its connection, not the server.
            If Not TypeOf ex Is IOException Then Console.Error.WriteLine(ex)
        Finally
            _stream.Close()
        End Try
    End Sub

#Region "Packets"

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        status = 0
        Do
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            status = status Or header(1)
            Dim part((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadExactly(part) Then Return Nothing
            body.Write(part, 0, part.Length)
        Loop While (header(1) And 1) = 0
        Return body.ToArray()
    End Function

    Private Function ReadExactly(buffer As Byte()) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim n = _stream.Read(buffer, read, buffer.Length - read)
            If n = 0 Then Return False
            read += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (packet type 04) in packets of at most 4096 bytes.</summary>
    Private Sub Send(ParamArray tokens As Byte()())
        Dim all As New MemoryStream
        For Each t In tokens
            all.Write(t, 0, t.Length)
        Next
        Dim data = all.ToArray()
        Dim offset = 0, packetId As Byte = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = offset + size = data.Length
            _stream.Write({4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, packetId, 0}, 0, 8)
            _stream.Write(data, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
        Loop Until offset = data.Length
        _stream.Flush()
    End Sub

#End Region

#Region "Pre-login and login"

    ''' <summary>
    ''' Encryption is answered as not supported, so the client sends its login unencrypted, unlike
    ''' SQL Server, which can offer TLS and otherwise still encrypts the login packet.
    ''' </summary>
    Private Sub SendPreLogin()
        ' VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS, terminator, then their data.
        Send(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                         10, 50, 6, &H40, 0, 0, 2, 0, 0})
    End Sub

    Private Sub OnLogin(data As Byte())
        Dim field = Function(index As Integer) As String
                        Dim offset = BitConverter.ToUInt16(data, 36 + index * 4)
                        Dim length = BitConverter.ToUInt16(data, 38 + index * 4)
                        Return Encoding.Unicode.GetString(data, offset, length * 2)
                    End Function
        Dim database = field(8)
        If database <> "" Then _loginDatabase = database : _database = database

        If (data(25) And &H80) <> 0 Then
            ' Windows sign-in: answer the NTLM NEGOTIATE inside SPNEGO with a CHALLENGE.
            Dim sspiOffset = BitConverter.ToUInt16(data, 78)
            Dim sspiLength = BitConverter.ToUInt16(data, 80)
            Dim sspi(sspiLength - 1) As Byte
            Array.Copy(data, sspiOffset, sspi, 0, sspiLength)
            Dim token = Spnego.ChallengeFor(sspi)
            Dim t As New TokenWriter(&HED)
            t.Write(CUShort(token.Length))
            t.Write(token)
            _canCreateDatabase = True ' the signed-in Windows user administers the instance
            Send(t.ToArray())
            Return
        End If

        Dim user = field(1)
        Dim passwordOffset = BitConverter.ToUInt16(data, 44)
        Dim passwordBytes(BitConverter.ToUInt16(data, 46) * 2 - 1) As Byte
        For i = 0 To passwordBytes.Length - 1
            Dim b = data(passwordOffset + i) Xor &HA5
            passwordBytes(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(passwordBytes)
        Dim login As KeyValuePair(Of String, Boolean) = Nothing
        If _server.Info.WindowsSignInOnly OrElse Not _server.Info.Logins.TryGetValue(user, login) OrElse login.Key <> password Then
            Send(ErrorToken(18456, 14, String.Format("Login failed for user '{0}'.", user)), Done(&HFD, 2, 0, 0))
            Return
        End If
        _canCreateDatabase = login.Value
        SendLoginReply()
    End Sub

    Private Sub SendLoginReply()
        If Not _server.Databases.ContainsKey(_database) Then
            Send(ErrorToken(4060, 11, String.Format("Cannot open database ""{0}"" requested by the login. The login failed.", _database)),
                 Done(&HFD, 2, 0, 0))
            Return
        End If
        Dim ack As New TokenWriter(&HAD)
        Dim program = Encoding.Unicode.GetBytes("Microsoft SQL Server")
        ack.Write(CUShort(1 + 4 + 1 + program.Length + 4))
        ack.Write(New Byte() {1, &H74, 0, 0, 4, CByte(program.Length \ 2)})
        ack.Write(program)
        ack.Write(New Byte() {10, 50, 6, &H40})
        Dim collation As New TokenWriter(&HE3)
        collation.Write(New Byte() {8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
        Send(DatabaseChange(_database, _database), collation.ToArray(), ack.ToArray(), Done(&HFD, 0, 0, 0))
    End Sub

#End Region

#Region "Batches"

    Private Sub OnBatch(text As String)
        Dim m As Match
        ' Any batch containing this text gets the same three bit columns whatever else it asks,
        ' unlike SQL Server, which runs the query as written.
        If text.Contains("PERMISSIONS()") Then
            ' The check query: create-database right, full-text installed, SQL logins allowed.
            SendBits(_canCreateDatabase, _server.Info.FullTextInstalled, Not _server.Info.WindowsSignInOnly)
            Return
        End If

        m = Regex.Match(text, "sys\.databases\s+where\s+name\s*=\s*'([^']*)'", RegexOptions.IgnoreCase)
        If m.Success Then
            SendBits(_server.Databases.ContainsKey(m.Groups(1).Value))
            Return
        End If

        m = Regex.Match(text, "^\s*use\s+\[?([^\]]+?)\]?\s*;?\s*$", RegexOptions.IgnoreCase)
        If m.Success Then
            Dim name = m.Groups(1).Value
            If Not _server.Databases.ContainsKey(name) Then
                SendError(911, 16, String.Format("Database '{0}' does not exist. Make sure that the name is entered correctly.", name))
                Return
            End If
            Dim old = _database
            _database = name
            Send(DatabaseChange(name, old), Done(&HFD, 0, 0, 0))
            Return
        End If

        ' A batch of the creation script: what it creates or drops is kept, the rest succeeds.
        For Each s As Match In Regex.Matches(text, "\b(DROP|CREATE)\s+DATABASE\s+\[?(\w+)\]?", RegexOptions.IgnoreCase)
            Dim name = s.Groups(2).Value
            If s.Groups(1).Value.ToUpperInvariant() = "DROP" Then
                ' Dropping a database that is not there passes without an error here, unlike SQL
                ' Server, which reports error 3701.
                _server.Databases.Remove(name)
            ElseIf Not _canCreateDatabase Then
                SendError(262, 14, "CREATE DATABASE permission denied in database 'master'.")
                Return
            ElseIf _server.Databases.ContainsKey(name) Then
                SendError(1801, 16, String.Format("Database '{0}' already exists. Choose a different database name.", name))
                Return
            Else
                _server.Databases(name) = New DatabaseState()
            End If
        Next
        Dim db = _server.Databases(_database)
        m = Regex.Match(text, "CREATE\s+PROC(EDURE)?\s+(\[?\w+\]?\.)?\[?(\w+)\]?", RegexOptions.IgnoreCase)
        If m.Success Then db.Procedures.Add(m.Groups(3).Value)
        If Regex.IsMatch(text, "CREATE\s+TABLE\s+\[?OM\]?\.\[?SystemPreferences\]?", RegexOptions.IgnoreCase) Then
            db.Preferences = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        End If
        m = Regex.Match(text, "INSERT\s+INTO\s+\[?OM\]?\.\[?SystemPreferences\]?.*?VALUES\s*\(\s*N?'([^']*)'", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        ' Only the key of the first row that an INSERT names is kept, with a NULL value, unlike
        ' SQL Server, which stores every row with the values given.
        If m.Success AndAlso db.Preferences IsNot Nothing Then db.Preferences(m.Groups(1).Value) = Nothing
        Store.Save()
        Send(Done(&HFD, 0, 0, 0))
    End Sub

    Private Sub SendBits(ParamArray values As Boolean())
        Dim meta As New TokenWriter(&H81)
        meta.Write(CUShort(values.Length))
        Dim row As New TokenWriter(&HD1)
        For Each v In values
            meta.Write(New Byte() {0, 0, 0, 0, 1, 0, &H68, 1, 0})
            row.Write(New Byte() {1, CByte(If(v, 1, 0))})
        Next
        Send(meta.ToArray(), row.ToArray(), Done(&HFD, &H10, &HC1, 1))
    End Sub

#End Region

#Region "Procedure calls"

    Private Class Parameter
        Public Name As String
        Public IsOutput As Boolean
        Public TypeInfo As Byte()
        Public Value As Byte() ' Nothing for NULL
    End Class

    Private Sub OnRpc(data As Byte())
        Dim r As New BinaryReader(New MemoryStream(data))
        r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS
        Dim nameLength = r.ReadUInt16()
        Dim procedure As String
        If nameLength = &HFFFF Then
            ' Of the procedure IDs only 10 is known here; any other becomes "?", which no database
            ' holds, so the call fails with error 2812, unlike SQL Server, which runs each of its
            ' special procedures.
            procedure = If(r.ReadUInt16() = 10, "sp_executesql", "?")
        Else
            procedure = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16() ' option flags
        Dim parameters As New List(Of Parameter)
        While r.BaseStream.Position < r.BaseStream.Length
            parameters.Add(ReadParameter(r))
        End While

        If procedure = "sp_executesql" Then
            Dim statement = Encoding.Unicode.GetString(parameters(0).Value)
            Dim m = Regex.Match(statement, "update\s+\[?OM\]?\.\[?SystemPreferences\]?\s+set\s+\[?pref_value\]?\s*=\s*(@\w+)\s+where\s+\[?pref_key\]?\s*=\s*'([^']*)'", RegexOptions.IgnoreCase)
            Dim rows = 0
            If m.Success Then
                Dim prefs = _server.Databases(_database).Preferences
                If prefs Is Nothing Then
                    SendError(208, 16, "Invalid object name 'OM.SystemPreferences'.", True)
                    Return
                End If
                Dim value = parameters.Find(Function(p) p.Name.Equals(m.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
                If prefs.ContainsKey(m.Groups(2).Value) Then
                    prefs(m.Groups(2).Value) = If(value.Value Is Nothing, Nothing, Encoding.Unicode.GetString(value.Value))
                    rows = 1
                    Store.Save()
                    Console.WriteLine("{0}: [OM].[SystemPreferences] {1} = {2}", _database, m.Groups(2).Value, prefs(m.Groups(2).Value))
                End If
            End If
            ' An sp_executesql statement that is not this preference update is answered with
            ' success and no rows without being run, unlike SQL Server.
            Send(Done(&HFF, &H10, &HC5, rows), ReturnStatus(0), Done(&HFE, 0, &HE0, 0))
            Return
        End If

        Dim name = procedure.Split("."c).Last().Trim("["c, "]"c)
        ' Only the last part of the name is looked up, so a schema given in the call is ignored,
        ' unlike SQL Server, which resolves the procedure in that schema.
        If Not _server.Databases(_database).Procedures.Contains(name) Then
            SendError(2812, 16, String.Format("Could not find stored procedure '{0}'.", procedure), True)
            Return
        End If

        ' LicenseManager stands in for the licence server: it always refuses, returning no licence.
        Dim tokens As New List(Of Byte())
        For i = 0 To parameters.Count - 1
            Dim p = parameters(i)
            If Not p.IsOutput Then Continue For
            If name.Equals("LicenseManager", StringComparison.OrdinalIgnoreCase) Then
                p.Value = If(p.Name.Equals("@errorDescription", StringComparison.OrdinalIgnoreCase), Encoding.Unicode.GetBytes(RefusalText), Nothing)
            End If
            Dim t As New TokenWriter(&HAC)
            t.Write(CUShort(i))
            t.Write(CByte(p.Name.Length))
            t.Write(Encoding.Unicode.GetBytes(p.Name))
            t.Write(New Byte() {1, 0, 0, 0, 0, 9, 0})
            t.Write(p.TypeInfo)
            WriteValue(t, p)
            tokens.Add(t.ToArray())
        Next
        Console.WriteLine("{0}: {1} refused the registration", _database, name)
        tokens.Add(ReturnStatus(0))
        tokens.Add(Done(&HFE, 0, &HE0, 0))
        Send(tokens.ToArray())
    End Sub

    ''' <summary>Reads one RPC parameter: name, status, TYPE_INFO and value (length-prefixed or PLP).</summary>
    Private Shared Function ReadParameter(r As BinaryReader) As Parameter
        Dim p As New Parameter
        p.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
        p.IsOutput = (r.ReadByte() And 1) <> 0
        Dim type = r.ReadByte()
        Dim info As New MemoryStream
        info.WriteByte(type)
        Select Case type
            Case &HE7, &HA5 ' nvarchar, varbinary: what the wizard's commands send
                Dim maxLength = r.ReadUInt16()
                info.Write(BitConverter.GetBytes(maxLength), 0, 2)
                If type = &HE7 Then info.Write(r.ReadBytes(5), 0, 5) ' collation
                If maxLength = &HFFFF Then
                    Dim total = r.ReadUInt64()
                    If total <> UInt64.MaxValue Then
                        Dim value As New MemoryStream
                        Do
                            Dim chunk = r.ReadInt32()
                            If chunk = 0 Then Exit Do
                            value.Write(r.ReadBytes(chunk), 0, chunk)
                        Loop
                        p.Value = value.ToArray()
                    End If
                Else
                    Dim length = r.ReadUInt16()
                    If length <> &HFFFF Then p.Value = r.ReadBytes(length)
                End If
            Case Else
                ' Any other parameter type ends the connection here, unlike SQL Server, which
                ' accepts every TDS data type.
                Throw New IOException(String.Format("Parameter type {0:X2} is not supported by the stand-in", type))
        End Select
        p.TypeInfo = info.ToArray()
        Return p
    End Function

    Private Shared Sub WriteValue(t As TokenWriter, p As Parameter)
        If p.TypeInfo(1) = &HFF AndAlso p.TypeInfo(2) = &HFF Then ' PLP
            If p.Value Is Nothing Then
                t.Write(UInt64.MaxValue)
            Else
                t.Write(CULng(p.Value.Length))
                If p.Value.Length > 0 Then t.Write(p.Value.Length) : t.Write(p.Value)
                t.Write(0)
            End If
        Else
            t.Write(If(p.Value Is Nothing, &HFFFFUS, CUShort(p.Value.Length)))
            If p.Value IsNot Nothing Then t.Write(p.Value)
        End If
    End Sub

#End Region

#Region "Tokens"

    Private Class TokenWriter
        Inherits BinaryWriter
        Public Sub New(token As Byte)
            MyBase.New(New MemoryStream())
            Write(token)
        End Sub
        Public Function ToArray() As Byte()
            Flush()
            Return DirectCast(BaseStream, MemoryStream).ToArray()
        End Function
    End Class

    ''' <summary>DONE (FD), DONEINPROC (FF) or DONEPROC (FE).</summary>
    Private Shared Function Done(token As Byte, status As UShort, command As UShort, rows As Long) As Byte()
        Dim t As New TokenWriter(token)
        t.Write(status)
        t.Write(command)
        t.Write(rows)
        Return t.ToArray()
    End Function

    Private Shared Function ReturnStatus(value As Integer) As Byte()
        Dim t As New TokenWriter(&H79)
        t.Write(value)
        Return t.ToArray()
    End Function

    Private Shared Function DatabaseChange(newName As String, oldName As String) As Byte()
        Dim t As New TokenWriter(&HE3)
        t.Write(CUShort(3 + (newName.Length + oldName.Length) * 2))
        t.Write(CByte(1))
        t.Write(CByte(newName.Length))
        t.Write(Encoding.Unicode.GetBytes(newName))
        t.Write(CByte(oldName.Length))
        t.Write(Encoding.Unicode.GetBytes(oldName))
        Return t.ToArray()
    End Function

    Private Function ErrorToken(number As Integer, severity As Byte, message As String) As Byte()
        Dim server = Encoding.Unicode.GetBytes(_server.Info.Name)
        Dim t As New TokenWriter(&HAA)
        t.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length + 1 + 4))
        t.Write(number)
        t.Write(CByte(1))
        t.Write(severity)
        t.Write(CUShort(message.Length))
        t.Write(Encoding.Unicode.GetBytes(message))
        t.Write(CByte(server.Length \ 2))
        t.Write(server)
        t.Write(CByte(0))
        t.Write(1)
        Return t.ToArray()
    End Function

    Private Sub SendError(number As Integer, severity As Byte, message As String, Optional inProcedure As Boolean = False)
        Send(ErrorToken(number, severity, message), Done(If(inProcedure, &HFE, &HFD), 2, 0, 0))
    End Sub

#End Region

End Class
