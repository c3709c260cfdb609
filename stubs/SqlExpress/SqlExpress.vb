' Stand-in for SQL Server Express (instance SQLEXPRESS). It is not SQL Server.
' It lets clsSqlmdl and clsDbAccess (System.Data.SqlClient) run unchanged under Mono:
'   - SQL Server Browser on UDP 127.0.0.1:1434, answering with the TCP port of this process;
'   - TDS on that port: PRELOGIN without encryption, LOGIN7 with the Windows login (NTLM inside
'     SPNEGO, any credentials taken), then SQL batches run for real on SQLite (Mono.Data.Sqlite);
'   - rows as NVARCHAR, INTN(8), FLTN(8) and VARBINARY(MAX); SQLite errors as TDS errors.
' Usage: mono SqlExpress.exe <database file>. A missing file is made from 002's schema.sql.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Module SqlExpress

    Private sDbFile As String
    Private iTcpPort As Integer

    Sub Main(ByVal args() As String)
        sDbFile = Path.GetFullPath(args(0))
        If Not File.Exists(sDbFile) Then
            Using sr As New StreamReader(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("schema.sql"))
                RunSqlite(sr.ReadToEnd(), Nothing)
            End Using
        End If

        Dim udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Dim tcp As New TcpListener(IPAddress.Loopback, 0)
        tcp.Start()
        iTcpPort = CType(tcp.LocalEndpoint, IPEndPoint).Port
        Dim browser As New Thread(Sub() Browse(udp))
        browser.IsBackground = True
        browser.Start()
        Console.WriteLine("SQLEXPRESS stand-in: tcp 127.0.0.1:" & iTcpPort & ", database " & sDbFile)

        Do
            Dim client As TcpClient = tcp.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ' SQL Server Browser: any request gets the SQLEXPRESS instance and its TCP port.
    Private Sub Browse(ByVal udp As UdpClient)
        Dim remote As New IPEndPoint(IPAddress.Any, 0)
        Do
            udp.Receive(remote)
            ' The version string is fixed; SQL Server Browser answers only for instances that
            ' exist and reports each one's own version.
            Dim answer As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Dns.GetHostName() & _
                ";InstanceName;SQLEXPRESS;IsClustered;No;Version;15.0.2000.5;tcp;" & iTcpPort & ";;")
            Dim ms As New MemoryStream
            ms.WriteByte(5)
            ms.Write(BitConverter.GetBytes(CUShort(answer.Length)), 0, 2)
            ms.Write(answer, 0, answer.Length)
            udp.Send(ms.ToArray(), CInt(ms.Length), remote)
        Loop
    End Sub

    ' One TDS connection: each message from the client gets its reply.
    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim ns As NetworkStream = client.GetStream()
            Dim bType As Byte
            Do
                Dim body As Byte() = ReadMessage(ns, bType)
                If body Is Nothing Then Exit Do
                Select Case bType
                    Case &H12 : Send(ns, PreLogin())
                    Case &H10 : Send(ns, Challenge(body))
                    Case &H11 : Send(ns, LoginAck())
                    Case &H1 : Send(ns, Batch(body))
                    ' Every other message type, an attention (cancel) included, gets the same
                    ' plain DONE; SQL Server acknowledges an attention with a DONE that has its
                    ' attention bit set.
                    Case Else : Send(ns, Done(0, 0))
                End Select
            Loop
        End Using
    End Sub

    ' Reads the packets of one message (up to the end-of-message status bit); Nothing when closed.
    Private Function ReadMessage(ByVal ns As NetworkStream, ByRef bType As Byte) As Byte()
        Dim ms As New MemoryStream
        Do
            Dim header As Byte() = ReadExact(ns, 8)
            If header Is Nothing Then Return Nothing
            bType = header(0)
            Dim data As Byte() = ReadExact(ns, header(2) * 256 + header(3) - 8)
            If data Is Nothing Then Return Nothing
            ms.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadExact(ByVal ns As NetworkStream, ByVal iCount As Integer) As Byte()
        Dim buf(iCount - 1) As Byte
        Dim iRead As Integer = 0
        While iRead < iCount
            Dim n As Integer = ns.Read(buf, iRead, iCount - iRead)
            If n = 0 Then Return Nothing
            iRead += n
        End While
        Return buf
    End Function

    ' Sends a reply (packet type 4) in packets of at most 4096 bytes.
    Private Sub Send(ByVal ns As NetworkStream, ByVal data As Byte())
        Dim iPos As Integer = 0
        Dim bId As Byte = 1
        Do
            Dim iLen As Integer = Math.Min(4088, data.Length - iPos)
            Dim bLast As Boolean = (iPos + iLen = data.Length)
            Dim header As Byte() = {4, CByte(If(bLast, 1, 0)), CByte((iLen + 8) \ 256), CByte((iLen + 8) Mod 256), 0, 0, bId, 0}
            ns.Write(header, 0, 8)
            ns.Write(data, iPos, iLen)
            iPos += iLen
            bId = CByte((bId + 1) Mod 256)
            If bLast Then Exit Do
        Loop
    End Sub

    ' PRELOGIN answer: VERSION and ENCRYPTION = not supported.
    Private Function PreLogin() As Byte()
        Return {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2}
    End Function

    ' LOGIN7: answers the NTLM NEGOTIATE in its SSPI field with an SPNEGO NegTokenResp holding a CHALLENGE.
    Private Function Challenge(ByVal login As Byte()) As Byte()
        Dim iOffset As Integer = BitConverter.ToUInt16(login, 78)
        Dim iLength As Integer = BitConverter.ToUInt16(login, 80)
        Dim sspi As String = Encoding.GetEncoding(28591).GetString(login, iOffset, iLength)
        Dim iNtlm As Integer = sspi.IndexOf("NTLMSSP" & ChrW(0), StringComparison.Ordinal)
        Dim uFlags As UInteger = BitConverter.ToUInt32(login, iOffset + iNtlm + 12)
        uFlags = (uFlags And &HE2888235UI) Or &H810201UI

        Dim target As Byte() = Encoding.Unicode.GetBytes("WORKGROUP")
        Dim info As New MemoryStream
        AvPair(info, 2, target)
        AvPair(info, 1, Encoding.Unicode.GetBytes("LOCALHOST"))
        AvPair(info, 4, Encoding.Unicode.GetBytes("workgroup"))
        AvPair(info, 3, Encoding.Unicode.GetBytes("localhost"))
        AvPair(info, 7, BitConverter.GetBytes(DateTime.UtcNow.ToFileTimeUtc()))
        AvPair(info, 0, New Byte() {})

        Dim msg As New MemoryStream
        Dim challengeBytes(7) As Byte
        Dim rnd As New Random()
        rnd.NextBytes(challengeBytes)
        msg.Write(Encoding.ASCII.GetBytes("NTLMSSP" & ChrW(0)), 0, 8)
        Put(msg, 2UI)
        Fields(msg, target.Length, 56)
        Put(msg, uFlags)
        msg.Write(challengeBytes, 0, 8)
        msg.Write(New Byte(7) {}, 0, 8)
        Fields(msg, CInt(info.Length), 56 + target.Length)
        msg.Write(New Byte() {10, 0, &H61, &H4A, 0, 0, 0, 15}, 0, 8)
        msg.Write(target, 0, target.Length)
        info.WriteTo(msg)

        Dim mech As Byte() = {6, 10, &H2B, 6, 1, 4, 1, &H82, &H37, 2, 2, 10}
        Dim token As Byte() = Der(&HA1, Der(&H30, Join(Der(&HA0, New Byte() {10, 1, 1}), Der(&HA1, mech), _
                                                           Der(&HA2, Der(4, msg.ToArray())))))
        Dim reply As New MemoryStream
        reply.WriteByte(&HED)
        reply.Write(BitConverter.GetBytes(CUShort(token.Length)), 0, 2)
        reply.Write(token, 0, token.Length)
        Return reply.ToArray()
    End Function

    Private Sub AvPair(ByVal ms As MemoryStream, ByVal iId As Integer, ByVal value As Byte())
        ms.Write(BitConverter.GetBytes(CUShort(iId)), 0, 2)
        ms.Write(BitConverter.GetBytes(CUShort(value.Length)), 0, 2)
        ms.Write(value, 0, value.Length)
    End Sub

    Private Sub Fields(ByVal ms As MemoryStream, ByVal iLength As Integer, ByVal iOffset As Integer)
        ms.Write(BitConverter.GetBytes(CUShort(iLength)), 0, 2)
        ms.Write(BitConverter.GetBytes(CUShort(iLength)), 0, 2)
        Put(ms, CUInt(iOffset))
    End Sub

    Private Sub Put(ByVal ms As MemoryStream, ByVal uValue As UInteger)
        ms.Write(BitConverter.GetBytes(uValue), 0, 4)
    End Sub

    Private Function Join(ByVal ParamArray parts As Byte()()) As Byte()
        Dim ms As New MemoryStream
        For Each part As Byte() In parts
            ms.Write(part, 0, part.Length)
        Next
        Return ms.ToArray()
    End Function

    ' DER: tag, definite length, content.
    Private Function Der(ByVal bTag As Byte, ByVal content As Byte()) As Byte()
        Dim n As Integer = content.Length
        Dim len As Byte()
        If n < &H80 Then
            len = {CByte(n)}
        ElseIf n < &H100 Then
            len = {&H81, CByte(n)}
        Else
            len = {&H82, CByte(n \ 256), CByte(n Mod 256)}
        End If
        Return Join(New Byte() {bTag}, len, content)
    End Function

    ' After the NTLM AUTHENTICATE: LOGINACK (TDS 7.4) and DONE.
    Private Function LoginAck() As Byte()
        Dim ms As New MemoryStream
        Dim name As Byte() = Encoding.Unicode.GetBytes("Microsoft SQL Server")
        ms.WriteByte(&HAD)
        ms.Write(BitConverter.GetBytes(CUShort(1 + 4 + 1 + name.Length + 4)), 0, 2)
        ' The acknowledgement is the same whatever TDS version the client asked for, and the reply
        ' holds no ENVCHANGE tokens, whereas SQL Server negotiates the version and reports the
        ' database, language and packet size in such tokens after login.
        ms.Write(New Byte() {1, &H74, 0, 0, 4, CByte(name.Length \ 2)}, 0, 6)
        ms.Write(name, 0, name.Length)
        ms.Write(New Byte() {15, 0, 7, &HD0}, 0, 4)
        ms.Write(Done(0, 0), 0, 13)
        Return ms.ToArray()
    End Function

    Private Function Done(ByVal iStatus As Integer, ByVal lCount As Long) As Byte()
        Dim ms As New MemoryStream
        ms.WriteByte(&HFD)
        ms.Write(BitConverter.GetBytes(CUShort(iStatus)), 0, 2)
        ms.Write(New Byte() {0, 0}, 0, 2)
        ms.Write(BitConverter.GetBytes(lCount), 0, 8)
        Return ms.ToArray()
    End Function

    ' SQL batch: skips ALL_HEADERS, runs the text on SQLite and answers with its rows or count.
    Private Function Batch(ByVal body As Byte()) As Byte()
        Dim iSkip As Integer = BitConverter.ToInt32(body, 0)
        Dim sSQL As String = Encoding.Unicode.GetString(body, iSkip, body.Length - iSkip)
        Dim ms As New MemoryStream
        Try
            RunSqlite(sSQL, ms)
        Catch ex As Exception
            ms.SetLength(0)
            Dim text As Byte() = Encoding.Unicode.GetBytes(ex.Message)
            ms.WriteByte(&HAA)
            ms.Write(BitConverter.GetBytes(CUShort(4 + 1 + 1 + 2 + text.Length + 1 + 1 + 4)), 0, 2)
            ' Every SQLite error goes out under one fixed error number, severity and state, while
            ' SQL Server gives each error its own number.
            ms.Write(BitConverter.GetBytes(50000), 0, 4)
            ms.Write(New Byte() {1, 16}, 0, 2)
            ms.Write(BitConverter.GetBytes(CUShort(text.Length \ 2)), 0, 2)
            ms.Write(text, 0, text.Length)
            ms.Write(New Byte() {0, 0, 1, 0, 0, 0}, 0, 6)
            ms.Write(Done(2, 0), 0, 13)
        End Try
        Return ms.ToArray()
    End Function

    ' Runs sSQL on the database file; writes COLMETADATA, ROWs and DONE to ms (when given).
    Private Sub RunSqlite(ByVal sSQL As String, ByVal ms As MemoryStream)
        ' A new SQLite connection is opened and closed for each batch, so a transaction or
        ' temporary table begun in one batch does not survive into the next on the same TDS
        ' connection, unlike a SQL Server session.
        Using cn As New SqliteConnection("Data Source=" & sDbFile)
            cn.Open()
            Using cmd As New SqliteCommand(sSQL, cn)
                Using rd As SqliteDataReader = cmd.ExecuteReader()
                    If ms Is Nothing Then Return
                    If rd.FieldCount = 0 Then
                        rd.Close()
                        ms.Write(Done(&H10, Math.Max(rd.RecordsAffected, 0)), 0, 13)
                        Return
                    End If
                    Dim rows As New List(Of Object())
                    While rd.Read()
                        Dim values(rd.FieldCount - 1) As Object
                        rd.GetValues(values)
                        rows.Add(values)
                    End While
                    WriteRows(ms, rd, rows)
                End Using
            End Using
        End Using
    End Sub

    ' The TDS type of a column: that of its first non-NULL value.
    Private Function ColumnType(ByVal rows As List(Of Object()), ByVal iCol As Integer) As Byte
        ' A column that is NULL in every row, or a result with no rows, is described as text
        ' whatever its declared type, unlike SQL Server, which describes columns by their declared
        ' types.
        For Each values As Object() In rows
            Select Case True
                Case TypeOf values(iCol) Is DBNull
                Case TypeOf values(iCol) Is Byte() : Return &HA5
                Case TypeOf values(iCol) Is Double, TypeOf values(iCol) Is Single, TypeOf values(iCol) Is Decimal : Return &H6D
                Case TypeOf values(iCol) Is Long, TypeOf values(iCol) Is Integer, TypeOf values(iCol) Is Short, _
                     TypeOf values(iCol) Is Byte, TypeOf values(iCol) Is Boolean : Return &H26
                Case Else : Return &HE7
            End Select
        Next
        Return &HE7
    End Function

    Private Sub WriteRows(ByVal ms As MemoryStream, ByVal rd As SqliteDataReader, ByVal rows As List(Of Object()))
        Dim types(rd.FieldCount - 1) As Byte
        ms.WriteByte(&H81)
        ms.Write(BitConverter.GetBytes(CUShort(rd.FieldCount)), 0, 2)
        For iCol As Integer = 0 To rd.FieldCount - 1
            types(iCol) = ColumnType(rows, iCol)
            ms.Write(New Byte() {0, 0, 0, 0, 1, 0, types(iCol)}, 0, 7)       ' user type, flags (nullable), type
            Select Case types(iCol)
                ' Every text column is described with the same maximum length and collation, not
                ' those it was declared with.
                Case &HE7 : ms.Write(New Byte() {&H40, &H1F, 9, 4, &HD0, 0, &H34}, 0, 7)  ' 8000 bytes, collation
                Case &HA5 : ms.Write(New Byte() {&HFF, &HFF}, 0, 2)                        ' MAX
                Case Else : ms.WriteByte(8)
            End Select
            Dim name As Byte() = Encoding.Unicode.GetBytes(rd.GetName(iCol))
            ms.WriteByte(CByte(name.Length \ 2))
            ms.Write(name, 0, name.Length)
        Next

        For Each values As Object() In rows
            ms.WriteByte(&HD1)
            For iCol As Integer = 0 To values.Length - 1
                Dim value As Object = values(iCol)
                Dim bNull As Boolean = TypeOf value Is DBNull
                Select Case types(iCol)
                    Case &HE7
                        If bNull Then
                            ms.Write(New Byte() {&HFF, &HFF}, 0, 2)
                        Else
                            Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                            ms.Write(BitConverter.GetBytes(CUShort(text.Length)), 0, 2)
                            ms.Write(text, 0, text.Length)
                        End If
                    Case &HA5
                        If bNull Then
                            ms.Write(BitConverter.GetBytes(-1L), 0, 8)
                        Else
                            Dim data As Byte() = CType(value, Byte())
                            ms.Write(BitConverter.GetBytes(CLng(data.Length)), 0, 8)
                            If data.Length > 0 Then
                                ms.Write(BitConverter.GetBytes(data.Length), 0, 4)
                                ms.Write(data, 0, data.Length)
                            End If
                            ms.Write(BitConverter.GetBytes(0), 0, 4)
                        End If
                    Case &H6D
                        ms.WriteByte(CByte(If(bNull, 0, 8)))
                        If Not bNull Then ms.Write(BitConverter.GetBytes(Convert.ToDouble(value)), 0, 8)
                    Case Else
                        ms.WriteByte(CByte(If(bNull, 0, 8)))
                        If Not bNull Then ms.Write(BitConverter.GetBytes(Convert.ToInt64(value)), 0, 8)
                End Select
            Next
        Next
        ms.Write(Done(&H10, rows.Count), 0, 13)
    End Sub

End Module
