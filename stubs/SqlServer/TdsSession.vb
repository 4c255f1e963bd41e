' Part of the SQL Server stand-in (see Program.vb): one client connection, speaking the server side
' of TDS 7.4 in plain text - PRELOGIN, LOGIN7, SQL batches, RPC requests and attention.
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Serves one client connection in a loop. Run reads each client message, picks a handler by its
''' packet type, and the handler writes reply tokens into m_Out. Send then flushes m_Out as one
''' reply before the next read. The socket closes when the client disconnects or an I/O or socket
''' error occurs.
''' </summary>
Public Class TdsSession
    Private Const PacketSize As Integer = 4096
    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private ReadOnly m_Catalog As Catalog
    Private m_Database As String = "master"
    Private m_Out As New MemoryStream()

    Public Sub New(ByVal client As TcpClient, ByVal catalog As Catalog)
        m_Client = client
        m_Client.NoDelay = True
        m_Stream = client.GetStream()
        m_Catalog = catalog
    End Sub

    Public Sub Run()
        Try
            Dim type As Byte
            Dim message() As Byte = ReadMessage(type)
            While message IsNot Nothing
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(message)
                    Case &H1 : SqlBatch(message)
                    Case &H3 : Rpc(message)
                    Case &H6 : Done(&HFD, &H20, 0, 0)
                    ' Unhandled message types get error 40000 and a DONE with the error bit set,
                    ' whereas SQL Server also handles others, such as bulk load and transaction
                    ' manager requests.
                    Case Else : ErrorToken(40000, "The SQL Server stand-in does not support TDS message type " & type & ".") : Done(&HFD, 2, 0, 0)
                End Select
                Send()
                message = ReadMessage(type)
            End While
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            m_Client.Close()
        End Try
    End Sub

#Region "Packets"

    ''' <summary>Reads one whole message (all its packets); Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim header() As Byte = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length As Integer = (CInt(header(2)) << 8) Or header(3)
            Dim data() As Byte = ReadExactly(length - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = m_Stream.Read(buffer, got, count - got)
            If n <= 0 Then Return Nothing
            got += n
        End While
        Return buffer
    End Function

    ''' <summary>Sends what the tokens wrote as one reply (type 4), cut into packets.</summary>
    Private Sub Send()
        Dim data() As Byte = m_Out.ToArray()
        m_Out = New MemoryStream()
        Dim offset As Integer = 0
        Dim id As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            Dim total As Integer = size + 8
            Dim packet(total - 1) As Byte
            packet(0) = 4
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte(total >> 8)
            packet(3) = CByte(total And &HFF)
            ' The SPID in every reply header is fixed at 51, whereas SQL Server puts the session's
            ' own SPID there.
            packet(5) = 51
            packet(6) = id
            Array.Copy(data, offset, packet, 8, size)
            m_Stream.Write(packet, 0, total)
            offset += size
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    Private Sub Put(ByVal ParamArray bytes() As Byte)
        m_Out.Write(bytes, 0, bytes.Length)
    End Sub

    Private Sub PutUShort(ByVal v As Integer)
        Put(CByte(v And &HFF), CByte((v >> 8) And &HFF))
    End Sub

    Private Sub PutInt(ByVal v As Integer)
        Put(BitConverter.GetBytes(v))
    End Sub

    Private Sub PutUnicode(ByVal s As String)
        Put(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>B_VARCHAR: a one-byte character count, then UTF-16.</summary>
    Private Sub PutBVarChar(ByVal s As String)
        Put(CByte(s.Length))
        PutUnicode(s)
    End Sub

    ''' <summary>A token with a two-byte length before its body.</summary>
    Private Sub PutToken(ByVal token As Byte, ByVal body As Action)
        Dim saved As MemoryStream = m_Out
        m_Out = New MemoryStream()
        body()
        Dim inner() As Byte = m_Out.ToArray()
        m_Out = saved
        Put(token)
        PutUShort(inner.Length)
        Put(inner)
    End Sub

#End Region

#Region "Tokens"

    Private Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal rows As Long)
        Put(token)
        PutUShort(status)
        PutUShort(command)
        Put(BitConverter.GetBytes(rows))
    End Sub

    Private Sub ErrorToken(ByVal number As Integer, ByVal message As String)
        Console.WriteLine("error " & number & ": " & message)
        PutToken(&HAA, Sub()
                           PutInt(number)
                           Put(1, 16)
                           PutUShort(message.Length)
                           PutUnicode(message)
                           PutBVarChar("STANDIN")
                           PutBVarChar("")
                           PutInt(1)
                       End Sub)
    End Sub

    Private Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        PutToken(&HE3, Sub()
                           Put(type)
                           PutBVarChar(newValue)
                           PutBVarChar(oldValue)
                       End Sub)
    End Sub

    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Private Sub Results(ByVal rs As ResultSet)
        Put(&H81)
        PutUShort(rs.Names.Count)
        For i As Integer = 0 To rs.Names.Count - 1
            PutInt(0)
            PutUShort(1)
            Select Case rs.Kinds(i)
                Case "int" : Put(&H26, 4)
                Case "bit" : Put(&H68, 1)
                Case Else : Put(&HE7) : PutUShort(8000) : Put(Collation)
            End Select
            PutBVarChar(rs.Names(i))
        Next
        For Each row As Object() In rs.Rows
            Put(&HD1)
            For i As Integer = 0 To row.Length - 1
                Dim v As Object = row(i)
                Select Case rs.Kinds(i)
                    Case "int"
                        If v Is Nothing Then Put(0) Else Put(4) : PutInt(CInt(v))
                    Case "bit"
                        If v Is Nothing Then Put(0) Else Put(1, CByte(If(CBool(v), 1, 0)))
                    Case Else
                        If v Is Nothing Then
                            PutUShort(&HFFFF)
                        Else
                            PutUShort(CStr(v).Length * 2)
                            PutUnicode(CStr(v))
                        End If
                End Select
            Next
        Next
    End Sub

#End Region

#Region "Messages"

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (2 = not supported, so the client stays in plain text), INSTOPT, MARS.
        Dim options()() As Byte = {New Byte() {11, 0, 12, 56, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim tokens() As Byte = {0, 1, 2, 4}
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            Put(tokens(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length))
            offset += options(i).Length
        Next
        Put(&HFF)
        For Each o As Byte() In options
            Put(o)
        Next
    End Sub

    Private Shared Function LoginString(ByVal login() As Byte, ByVal at As Integer) As String
        Dim offset As Integer = BitConverter.ToUInt16(login, at)
        Dim count As Integer = BitConverter.ToUInt16(login, at + 2)
        Return Encoding.Unicode.GetString(login, offset, count * 2)
    End Function

    Private Sub Login(ByVal login() As Byte)
        ' Windows authentication, flagged by the high bit of OptionFlags2, is refused here, unlike
        ' SQL Server. SQL logins pass with no check of user name or password.
        If (login(25) And &H80) <> 0 Then
            ErrorToken(18452, "Login failed. The SQL Server stand-in does not offer Windows authentication; use a SQL Server login.")
            Done(&HFD, 2, 0, 0)
            Exit Sub
        End If
        ' The requested database becomes current without a check that it exists, unlike SQL
        ' Server, which fails such a login.
        Dim database As String = LoginString(login, 68)
        If database <> "" Then m_Database = database
        EnvChange(1, m_Database, "master")
        PutToken(&HE3, Sub()
                           Put(7)
                           Put(5)
                           Put(Collation)
                           Put(0)
                       End Sub)
        ' The packet size stays 4096 whatever the client requested, whereas SQL Server honours a
        ' requested size within its allowed range.
        EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        PutToken(&HAD, Sub()
                           Put(1, &H74, 0, 0, 4)
                           PutBVarChar("SQL Server stand-in")
                           Put(11, 0, 12, 56)
                       End Sub)
        Done(&HFD, 0, 0, 0)
    End Sub

    Private Shared Function SkipAllHeaders(ByVal message() As Byte) As Integer
        Return BitConverter.ToInt32(message, 0)
    End Function

    Private Sub SqlBatch(ByVal message() As Byte)
        Dim start As Integer = SkipAllHeaders(message)
        Dim text As String = Encoding.Unicode.GetString(message, start, message.Length - start)
        Try
            Dim rs As ResultSet = m_Catalog.Execute(text, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
            If rs Is Nothing Then
                Done(&HFD, 0, 0, 0)
            Else
                Results(rs)
                Done(&HFD, &H10, &HC1, rs.Rows.Count)
            End If
        Catch ex As SqlError
            ErrorToken(ex.Number, ex.Message)
            Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Private Sub Rpc(ByVal message() As Byte)
        Dim p As Integer = SkipAllHeaders(message)
        Dim name As String
        Dim nameLength As Integer = BitConverter.ToUInt16(message, p)
        p += 2
        If nameLength = &HFFFF Then
            Dim id As Integer = BitConverter.ToUInt16(message, p)
            p += 2
            name = If(id = 10, "sp_executesql", "procedure id " & id)
        Else
            name = Encoding.Unicode.GetString(message, p, nameLength * 2)
            p += nameLength * 2
        End If
        p += 2
        Dim args As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim unnamed As New List(Of String)
        Try
            While p < message.Length AndAlso message(p) <> &H80 AndAlso message(p) <> &HFF
                Dim pn As String = Encoding.Unicode.GetString(message, p + 1, message(p) * 2)
                p += 1 + message(p) * 2 + 1
                Dim value As String = ReadParameterValue(message, p)
                If pn = "" Then unnamed.Add(value) Else args(pn) = value
            End While
            name = name.Substring(name.LastIndexOf("."c) + 1).Trim("["c, "]"c)
            Dim rs As ResultSet
            If SameName(name, "sp_executesql") Then
                rs = m_Catalog.Execute(If(unnamed.Count > 0, unnamed(0), ""), args)
            Else
                rs = m_Catalog.CallProcedure(name, args, m_Database)
            End If
            If rs IsNot Nothing Then
                Results(rs)
                Done(&HFF, &H11, &HC1, rs.Rows.Count)
            End If
            Put(&H79)
            PutInt(0)
            Done(&HFE, 0, &HE0, 0)
        Catch ex As SqlError
            ErrorToken(ex.Number, ex.Message)
            Done(&HFE, 2, &HE0, 0)
        End Try
    End Sub

    ''' <summary>Reads a parameter's TYPE_INFO and value (character and integer types); Nothing for NULL.</summary>
    Private Shared Function ReadParameterValue(ByVal m() As Byte, ByRef p As Integer) As String
        Dim type As Byte = m(p)
        p += 1
        ' Non-Unicode text is always decoded as code page 1252, and the collation bytes are
        ' skipped, whereas SQL Server decodes by the parameter's collation.
        Dim enc As Encoding = If(type = &HE7 OrElse type = &HEF OrElse type = &H63, Encoding.Unicode, Encoding.GetEncoding(1252))
        Select Case type
            Case &HE7, &HA7, &HEF, &HAF
                Dim maxLength As Integer = BitConverter.ToUInt16(m, p)
                p += 2 + 5
                If maxLength = &HFFFF Then
                    Dim total As ULong = BitConverter.ToUInt64(m, p)
                    p += 8
                    If total = ULong.MaxValue Then Return Nothing
                    Dim sb As New StringBuilder()
                    Do
                        Dim chunk As Integer = BitConverter.ToInt32(m, p)
                        p += 4
                        If chunk = 0 Then Exit Do
                        sb.Append(enc.GetString(m, p, chunk))
                        p += chunk
                    Loop
                    Return sb.ToString()
                End If
                Dim length As Integer = BitConverter.ToUInt16(m, p)
                p += 2
                If length = &HFFFF Then Return Nothing
                p += length
                Return enc.GetString(m, p - length, length)
            Case &H63, &H23
                p += 4 + 5
                Dim length As Integer = BitConverter.ToInt32(m, p)
                p += 4
                If length < 0 Then Return Nothing
                p += length
                Return enc.GetString(m, p - length, length)
            Case &H26
                p += 1
                Dim length As Integer = m(p)
                p += 1 + length
                Select Case length
                    Case 0 : Return Nothing
                    Case 1 : Return m(p - 1).ToString()
                    Case 2 : Return BitConverter.ToInt16(m, p - 2).ToString()
                    Case 4 : Return BitConverter.ToInt32(m, p - 4).ToString()
                    Case Else : Return BitConverter.ToInt64(m, p - 8).ToString()
                End Select
        End Select
        Throw New SqlError(8016, "The SQL Server stand-in does not support parameters of TDS type 0x" & type.ToString("X2") & ".")
    End Function

#End Region

End Class
