' The server's side of Windows sign-in for the SQL Server stand-in: the NTLM CHALLENGE (MS-NLMP) in an
' SPNEGO NegTokenResp (RFC 4178). The client's AUTHENTICATE that follows is not verified.
Imports System.IO
Imports System.Text

''' <summary>
''' Builds an NTLM CHALLENGE from the client's NEGOTIATE flags and a target-info list, and wraps it
''' in DER as the SPNEGO reply. The domain that the challenge names is always WORKGROUP.
''' </summary>
Friend Module Spnego

    Private ReadOnly NtlmOid As Byte() = {&H2B, 6, 1, 4, 1, &H82, &H37, 2, 2, &HA}

    ''' <summary>Answers the NTLM NEGOTIATE that the client's SPNEGO NegTokenInit carries.</summary>
    Public Function ChallengeFor(negTokenInit As Byte()) As Byte()
        Dim signature = Encoding.ASCII.GetBytes("NTLMSSP" & ChrW(0))
        Dim at = 0
        While Not signature.SequenceEqual(negTokenInit.Skip(at).Take(8))
            at += 1
            If at + 16 > negTokenInit.Length Then Throw New IOException("No NTLM NEGOTIATE in the SSPI data")
        End While
        ' The client's flags without OEM, with TARGET_TYPE_DOMAIN and TARGET_INFO.
        Dim flags = (BitConverter.ToUInt32(negTokenInit, at + 12) And Not 2UI) Or &H10000UI Or &H800000UI

        Dim domain = Encoding.Unicode.GetBytes("WORKGROUP")
        Dim computer = Encoding.Unicode.GetBytes(Environment.MachineName.ToUpperInvariant())
        Dim info As New BinaryWriter(New MemoryStream())
        For Each pair In {Tuple.Create(2US, domain), Tuple.Create(1US, computer), Tuple.Create(4US, domain),
                          Tuple.Create(3US, computer), Tuple.Create(7US, BitConverter.GetBytes(DateTime.UtcNow.ToFileTimeUtc())),
                          Tuple.Create(0US, New Byte() {})}
            info.Write(pair.Item1)
            info.Write(CUShort(pair.Item2.Length))
            info.Write(pair.Item2)
        Next
        Dim targetInfo = DirectCast(info.BaseStream, MemoryStream).ToArray()

        Dim challenge As New BinaryWriter(New MemoryStream())
        challenge.Write(signature)
        challenge.Write(2)
        challenge.Write(CUShort(domain.Length)) : challenge.Write(CUShort(domain.Length)) : challenge.Write(56)
        challenge.Write(flags)
        Dim serverChallenge(7) As Byte
        Call New Random().NextBytes(serverChallenge)
        challenge.Write(serverChallenge)
        challenge.Write(0L)
        challenge.Write(CUShort(targetInfo.Length)) : challenge.Write(CUShort(targetInfo.Length)) : challenge.Write(56 + domain.Length)
        challenge.Write(New Byte() {6, 1, &HB1, &H1D, 0, 0, 0, 15})
        challenge.Write(domain)
        challenge.Write(targetInfo)
        Dim ntlm = DirectCast(challenge.BaseStream, MemoryStream).ToArray()

        ' NegTokenResp { negState accept-incomplete, supportedMech NTLM, responseToken }
        Return Der(&HA1, Der(&H30, Der(&HA0, Der(&HA, {1})), Der(&HA1, Der(6, NtlmOid)), Der(&HA2, Der(4, ntlm))))
    End Function

    Private Function Der(tag As Byte, ParamArray parts As Byte()()) As Byte()
        Dim content = parts.SelectMany(Function(p) p).ToArray()
        Dim length As Byte()
        If content.Length < &H80 Then
            length = {CByte(content.Length)}
        ElseIf content.Length < &H100 Then
            length = {&H81, CByte(content.Length)}
        Else
            length = {&H82, CByte(content.Length >> 8), CByte(content.Length And &HFF)}
        End If
        Return {tag}.Concat(length).Concat(content).ToArray()
    End Function

End Module
