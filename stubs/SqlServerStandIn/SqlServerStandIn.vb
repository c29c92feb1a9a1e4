' SQL Server stand-in: a plain replacement for a SQL Server instance, not a database engine.
' It listens on 127.0.0.1 (port 1433, or the port given as the first argument), speaks the part of
' TDS that SqlClient uses (pre-login without encryption, Login7, SQL batch) and answers each batch
' with the stored rows of data\<database>.xml, one file per database; it computes no T-SQL.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Public Module SqlServerStandIn
    Private databases As Dictionary(Of String, DataSet)

    Sub Main(ByVal args As String())
        Dim port As Integer = Start(If(args.Length > 0, CInt(args(0)), 1433))
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Loads the data files and serves connections on a background thread; port 0 takes a free
    ''' port. Returns the port listened on.
    ''' </summary>
    Public Function Start(ByVal port As Integer) As Integer
        databases = New Dictionary(Of String, DataSet)(StringComparer.OrdinalIgnoreCase)
        For Each file As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), "*.xml")
            Dim ds As New DataSet()
            ds.ReadXml(file)
            databases.Add(Path.GetFileNameWithoutExtension(file), ds)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptLoop As New Threading.Thread(Sub()
                                                   Do
                                                       Dim session As New Threading.Thread(AddressOf Serve)
                                                       session.IsBackground = True
                                                       session.Start(listener.AcceptTcpClient())
                                                   Loop
                                               End Sub)
        acceptLoop.IsBackground = True
        acceptLoop.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub Serve(ByVal state As Object)
        Dim client As TcpClient = CType(state, TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim database As String = "master"
        Try
            Do
                Dim type As Byte
                Dim message As Byte() = ReadMessage(stream, type)
                If message Is Nothing Then Exit Do
                Dim reply As New BinaryWriter(New MemoryStream())
                Select Case type
                    Case &H12 ' pre-login
                        WritePreLogin(reply)
                    Case &H10 ' Login7
                        If Not Login(reply, message) Then
                            Send(stream, reply)
                            Exit Do
                        End If
                    Case &H1 ' SQL batch
                        Batch(reply, message, database)
                End Select
                Send(stream, reply)
            Loop
        Catch ex As IOException
        End Try
        client.Close()
    End Sub

    ''' <summary>
    ''' Joins the packets of one message, up to the one with the end-of-message bit. Returns
    ''' Nothing when the client has gone.
    ''' </summary>
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(stream, body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends the reply as tabular-result packets of at most 4096 bytes, the last one marked
    ''' end-of-message.
    ''' </summary>
    Private Sub Send(ByVal stream As Stream, ByVal reply As BinaryWriter)
        Dim payload As Byte() = CType(reply.BaseStream, MemoryStream).ToArray()
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(4088, payload.Length - offset)
            Dim last As Boolean = (offset + size = payload.Length)
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, CByte(packetId And 255), 0}
            stream.Write(header, 0, 8)
            stream.Write(payload, offset, size)
            offset += size
            packetId += 1
        Loop Until offset = payload.Length
    End Sub

    Private Sub WritePreLogin(ByVal w As BinaryWriter)
        ' Options VERSION, ENCRYPTION (not supported, so no TLS follows), INSTOPT and MARS: token,
        ' big-endian offset and length, then 0xFF and the option data.
        Dim data As Byte()() = {New Byte() {13, 0, 19, 136, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 4}
        Dim offset As Integer = tokens.Length * 5 + 1
        For i As Integer = 0 To tokens.Length - 1
            w.Write(New Byte() {tokens(i), 0, CByte(offset), 0, CByte(data(i).Length)})
            offset += data(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each d As Byte() In data
            w.Write(d)
        Next
    End Sub

    ''' <summary>
    ''' Checks Login7's user name and password against master's sys.sql_logins.
    ''' </summary>
    Private Function Login(ByVal w As BinaryWriter, ByVal message As Byte()) As Boolean
        Dim user As String = LoginField(message, 40, False)
        Dim password As String = LoginField(message, 44, True)
        For Each row As DataRow In MasterRows("sys.sql_logins", user)
            If row("password") = password Then
                WriteDatabaseChange(w, "master", "")
                Dim program As String = "Microsoft SQL Server"
                w.Write(CByte(&HAD))
                w.Write(CShort(10 + 2 * program.Length))
                w.Write(New Byte() {1, &H74, 0, 0, 4})
                WriteBVarChar(w, program)
                w.Write(New Byte() {13, 0, 19, 136})
                WriteDone(w, 0, 0)
                Return True
            End If
        Next
        WriteError(w, 18456, 14, "Login failed for user '" & user & "'.")
        Return False
    End Function

    ''' <summary>
    ''' Reads a Login7 text field from its offset/length pair at pos; a password byte is decoded by
    ''' XOR 0xA5, then swapping its two nibbles.
    ''' </summary>
    Private Function LoginField(ByVal message As Byte(), ByVal pos As Integer, ByVal isPassword As Boolean) As String
        Dim offset As Integer = BitConverter.ToUInt16(message, pos)
        Dim bytes(2 * BitConverter.ToUInt16(message, pos + 2) - 1) As Byte
        Array.Copy(message, offset, bytes, 0, bytes.Length)
        If isPassword Then
            For i As Integer = 0 To bytes.Length - 1
                Dim b As Integer = bytes(i) Xor &HA5
                bytes(i) = CByte(((b << 4) Or (b >> 4)) And 255)
            Next
        End If
        Return Encoding.Unicode.GetString(bytes)
    End Function

    ''' <summary>
    ''' Answers a batch: a leading use [name] switches the session's database; a SELECT with no FROM
    ''' gets the server properties it names; anything else gets the rows of the first table it names.
    ''' </summary>
    Private Sub Batch(ByVal w As BinaryWriter, ByVal message As Byte(), ByRef database As String)
        Dim headers As Integer = BitConverter.ToInt32(message, 0)
        Dim sql As String = Encoding.Unicode.GetString(message, headers, message.Length - headers)

        Dim use As Match = Regex.Match(sql, "^\s*use\s+\[((?:[^\]]|\]\])*)\]", RegexOptions.IgnoreCase)
        If use.Success Then
            Dim name As String = use.Groups(1).Value.Replace("]]", "]")
            Dim found As DataRow() = MasterRows("sys.databases", name)
            If found.Length = 0 Then
                WriteError(w, 911, 16, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
                Exit Sub
            End If
            If found(0)("state_desc") <> "ONLINE" Then
                WriteError(w, 942, 14, "Database '" & name & "' cannot be opened because it is offline.")
                Exit Sub
            End If
            WriteDatabaseChange(w, found(0)("name"), database)
            database = found(0)("name")
            sql = sql.Substring(use.Length)
            If sql.Trim() = "" Then
                WriteDone(w, 0, 0)
                Exit Sub
            End If
        End If

        Dim table As DataTable
        If Regex.IsMatch(sql, "^\s*select\b", RegexOptions.IgnoreCase) AndAlso Not Regex.IsMatch(sql, "\bfrom\b", RegexOptions.IgnoreCase) Then
            table = ServerProperties(sql)
        Else
            table = NamedTable(sql, database)
        End If
        If table Is Nothing Then
            WriteError(w, 208, 16, "Invalid object name.")
            Exit Sub
        End If
        WriteTable(w, table)
    End Sub

    ''' <summary>
    ''' One row of the @@name and SERVERPROPERTY('name') items, under their aliases, from master's
    ''' server_properties.
    ''' </summary>
    Private Function ServerProperties(ByVal sql As String) As DataTable
        Dim result As New DataTable()
        Dim values As New List(Of Object)
        For Each item As Match In Regex.Matches(sql, "(?:@@(\w+)|SERVERPROPERTY\s*\(\s*'([^']*)'\s*\))\s+as\s+\[?(\w+)\]?", RegexOptions.IgnoreCase)
            result.Columns.Add(item.Groups(3).Value)
            Dim found As DataRow() = MasterRows("server_properties", item.Groups(1).Value & item.Groups(2).Value)
            values.Add(If(found.Length = 0, DBNull.Value, found(0)("value")))
        Next
        result.Rows.Add(values.ToArray())
        Return result
    End Function

    ''' <summary>
    ''' The rows of a master table whose name column matches name, ignoring case.
    ''' </summary>
    Private Function MasterRows(ByVal table As String, ByVal name As String) As DataRow()
        Return databases("master").Tables(table).Select("name = '" & name.Replace("'", "''") & "'")
    End Function

    ''' <summary>
    ''' The table, of the session's database and then of master, whose name stands first in the
    ''' batch as a whole word; Nothing where the batch names none.
    ''' </summary>
    Private Function NamedTable(ByVal sql As String, ByVal database As String) As DataTable
        Dim best As DataTable = Nothing
        Dim bestAt As Integer = Integer.MaxValue
        For Each name As String In {database, "master"}
            If Not databases.ContainsKey(name) Then Continue For
            For Each t As DataTable In databases(name).Tables
                Dim m As Match = Regex.Match(sql, "\b" & Regex.Escape(t.TableName) & "\b", RegexOptions.IgnoreCase)
                If m.Success AndAlso m.Index < bestAt Then
                    best = t
                    bestAt = m.Index
                End If
            Next
        Next
        Return best
    End Function

    ''' <summary>
    ''' COLMETADATA with every column as a nullable NVARCHAR(4000), a ROW per row, then DONE with
    ''' the row count.
    ''' </summary>
    Private Sub WriteTable(ByVal w As BinaryWriter, ByVal table As DataTable)
        w.Write(CByte(&H81))
        w.Write(CShort(table.Columns.Count))
        For Each column As DataColumn In table.Columns
            w.Write(0)
            w.Write(CShort(1))
            w.Write(CByte(&HE7))
            w.Write(CShort(8000))
            w.Write(New Byte() {9, 4, &HD0, 0, &H34})
            WriteBVarChar(w, column.ColumnName)
        Next
        For Each row As DataRow In table.Rows
            w.Write(CByte(&HD1))
            For Each column As DataColumn In table.Columns
                If row.IsNull(column) Then
                    w.Write(&HFFFFUS)
                Else
                    Dim text As String = Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture)
                    If text.Length > 4000 Then text = text.Substring(0, 4000)
                    w.Write(CUShort(2 * text.Length))
                    w.Write(Encoding.Unicode.GetBytes(text))
                End If
            Next
        Next
        WriteDone(w, &H10, table.Rows.Count)
    End Sub

    Private Sub WriteDatabaseChange(ByVal w As BinaryWriter, ByVal newName As String, ByVal oldName As String)
        w.Write(CByte(&HE3))
        w.Write(CShort(3 + 2 * (newName.Length + oldName.Length)))
        w.Write(CByte(1))
        WriteBVarChar(w, newName)
        WriteBVarChar(w, oldName)
    End Sub

    ''' <summary>
    ''' An ERROR token, then DONE with the error bit.
    ''' </summary>
    Private Sub WriteError(ByVal w As BinaryWriter, ByVal number As Integer, ByVal severity As Byte, ByVal text As String)
        Dim server As String = "STANDIN"
        w.Write(CByte(&HAA))
        w.Write(CShort(15 + 2 * (text.Length + server.Length)))
        w.Write(number)
        w.Write(CByte(1))
        w.Write(severity)
        w.Write(CShort(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
        WriteBVarChar(w, server)
        WriteBVarChar(w, "")
        w.Write(1)
        WriteDone(w, 2, 0)
    End Sub

    Private Sub WriteDone(ByVal w As BinaryWriter, ByVal status As Short, ByVal rowCount As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CShort(&HC1))
        w.Write(rowCount)
    End Sub

    Private Sub WriteBVarChar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Module
