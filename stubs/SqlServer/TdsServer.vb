' Stand-in for SQL Server, which can't be had on these machines: a small TDS server on loopback
' port 1433, the default instance ".". Each SQL Server database is one SQLite file in the data
' folder that the setting SQLSTUB_DATA names, and each statement goes to SQLite as it is. Master
' answers sys.databases with the databases in that folder. Any login is accepted at once.
' At start it sets up what the program looks for on a machine with SQL Server: the data folder,
' EACS_73 made from the schema script given as its argument when missing, the registry key of an
' installed SQL Server (under MONO_REGISTRY_PATH) and the NTLM user file that NTLM_USER_FILE
' names, which the client's Windows sign-in needs to build its token.
Module TdsServer

    Private DataFolder As String

    Sub Main(ByVal args() As String)
        DataFolder = Path.GetFullPath(If(Environment.GetEnvironmentVariable("SQLSTUB_DATA"), "data"))
        Directory.CreateDirectory(DataFolder)
        If args.Length > 0 AndAlso DatabaseFile("EACS_73") Is Nothing Then
            Using con As New SqliteConnection("Data Source=" & Path.Combine(DataFolder, "EACS_73.db"))
                con.Open()
                Using cmd As New SqliteCommand(File.ReadAllText(args(0)), con)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Microsoft SQL Server\MSSQL.1").Close()
        Dim userFile As String = Environment.GetEnvironmentVariable("NTLM_USER_FILE")
        If userFile <> "" AndAlso Not File.Exists(userFile) Then File.WriteAllText(userFile, "WORKGROUP:eacs:eacs" & vbLf)

        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:1433, databases in " & DataFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Threading.Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    Private Function IsMaster(ByVal database As String) As Boolean
        Return database.Equals("master", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The SQLite file of a database, whatever the case of its name; Nothing when there is none.
    ''' </summary>
    Private Function DatabaseFile(ByVal database As String) As String
        Return Directory.GetFiles(DataFolder, "*.db").FirstOrDefault(Function(f) Path.GetFileNameWithoutExtension(f).Equals(database, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Sub Serve(ByVal client As TcpClient)
        Dim database As String = "master"
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim payload As Byte() = Nothing
                    Dim reply As New BinaryWriter(New MemoryStream())
                    Select Case ReadMessage(stream, payload)
                        Case -1
                            Exit Do
                        Case &H12 ' PRELOGIN: version 11.0, encryption not supported
                            reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            Dim cchDatabase As Integer = BitConverter.ToUInt16(payload, 70)
                            If cchDatabase > 0 Then database = Encoding.Unicode.GetString(payload, BitConverter.ToUInt16(payload, 68), cchDatabase * 2)
                            If Not IsMaster(database) AndAlso DatabaseFile(database) Is Nothing Then
                                WriteError(reply, 4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
                                Send(stream, reply)
                                Exit Do
                            End If
                            WriteLoginAck(reply, database)
                        Case &H1 ' SQL batch
                            Dim headers As Integer = BitConverter.ToInt32(payload, 0)
                            Execute(reply, database, Encoding.Unicode.GetString(payload, headers, payload.Length - headers), Nothing)
                        Case &H3 ' RPC: sp_executesql
                            Dim statement As String = Nothing
                            Dim parameters As Dictionary(Of String, Object) = ReadRpc(payload, statement)
                            Execute(reply, database, statement, parameters)
                        Case &H6 ' attention
                            WriteDone(reply, &H20, 0, 0)
                    End Select
                    Send(stream, reply)
                Loop
            Catch ex As Exception When Not TypeOf ex Is IOException
                Console.WriteLine(ex)
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Reads one message, joining its packets. Returns its type, or -1 when the client has gone.
    ''' </summary>
    Private Function ReadMessage(ByVal stream As Stream, ByRef payload As Byte()) As Integer
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExactly(stream, header) Then Return -1
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExactly(stream, body) Then Return -1
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        payload = message.ToArray()
        Return header(0)
    End Function

    Private Function ReadExactly(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim done As Integer = 0
        Do While done < buffer.Length
            Dim count As Integer = stream.Read(buffer, done, buffer.Length - done)
            If count = 0 Then Return False
            done += count
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Sends the tokens written to reply as a tabular result, in packets of at most 4096 bytes.
    ''' </summary>
    Private Sub Send(ByVal stream As Stream, ByVal reply As BinaryWriter)
        Dim data As Byte() = CType(reply.BaseStream, MemoryStream).ToArray()
        If data.Length = 0 Then Return
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, packetId, 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And 255)
        Loop Until offset = data.Length
    End Sub

    Private Sub WriteBVarchar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub WriteToken(ByVal w As BinaryWriter, ByVal token As Byte, ByVal body As Action(Of BinaryWriter))
        Dim bodyWriter As New BinaryWriter(New MemoryStream())
        body(bodyWriter)
        Dim data As Byte() = CType(bodyWriter.BaseStream, MemoryStream).ToArray()
        w.Write(token)
        w.Write(CUShort(data.Length))
        w.Write(data)
    End Sub

    Private Sub WriteDone(ByVal w As BinaryWriter, ByVal status As UShort, ByVal command As UShort, ByVal count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(command)
        w.Write(count)
    End Sub

    Private Sub WriteError(ByVal w As BinaryWriter, ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        WriteToken(w, &HAA, Sub(b)
                                b.Write(number)
                                b.Write(CByte(1))
                                b.Write(severity)
                                b.Write(CUShort(message.Length))
                                b.Write(Encoding.Unicode.GetBytes(message))
                                WriteBVarchar(b, "EACS")
                                WriteBVarchar(b, "")
                                b.Write(1)
                            End Sub)
        WriteDone(w, 2, 0, 0)
    End Sub

    ''' <summary>
    ''' The database, collation and packet size changes, LOGINACK for TDS 7.4 and DONE.
    ''' </summary>
    Private Sub WriteLoginAck(ByVal w As BinaryWriter, ByVal database As String)
        WriteToken(w, &HE3, Sub(b)
                                b.Write(CByte(1))
                                WriteBVarchar(b, database)
                                WriteBVarchar(b, "master")
                            End Sub)
        WriteToken(w, &HE3, Sub(b) b.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0}))
        WriteToken(w, &HE3, Sub(b)
                                b.Write(CByte(4))
                                WriteBVarchar(b, "4096")
                                WriteBVarchar(b, "4096")
                            End Sub)
        WriteToken(w, &HAD, Sub(b)
                                b.Write(New Byte() {1, &H74, 0, 0, 4})
                                WriteBVarchar(b, "Microsoft SQL Server")
                                b.Write(New Byte() {11, 0, 0, 0})
                            End Sub)
        WriteDone(w, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Reads an RPC call of sp_executesql: the statement and, by name, the parameters after the
    ''' statement and its declarations.
    ''' </summary>
    Private Function ReadRpc(ByVal payload As Byte(), ByRef statement As String) As Dictionary(Of String, Object)
        Dim r As New BinaryReader(New MemoryStream(payload))
        r.ReadBytes(r.ReadInt32() - 4)
        Dim nameLength As UShort = r.ReadUInt16()
        r.ReadBytes(If(nameLength = &HFFFF, 2, nameLength * 2))
        r.ReadUInt16()
        Dim parameters As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim index As Integer = 0
        Do While r.BaseStream.Position < r.BaseStream.Length
            Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            Dim value As Object = ReadValue(r)
            If index = 0 Then statement = CStr(value)
            If index >= 2 Then parameters(name) = value
            index += 1
        Loop
        Return parameters
    End Function

    ''' <summary>
    ''' One parameter value of the types that the program sends: bigint and int (INTN), bit (BITN),
    ''' datetime and smalldatetime (DATETIMN), nvarchar (up to MAX, in PLP chunks) and ntext, which
    ''' Mono's client uses for a statement over 4000 characters.
    ''' </summary>
    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6F
                r.ReadByte()
                Dim length As Byte = r.ReadByte()
                If length = 0 Then Return DBNull.Value
                Dim data As Byte() = r.ReadBytes(length)
                If type = &H68 Then Return CLng(data(0))
                If type = &H26 Then Return If(length = 8, BitConverter.ToInt64(data, 0), If(length = 4, BitConverter.ToInt32(data, 0), If(length = 2, BitConverter.ToInt16(data, 0), CLng(data(0)))))
                Dim day As New DateTime(1900, 1, 1)
                If length = 4 Then
                    day = day.AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                Else
                    day = day.AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(BitConverter.ToUInt32(data, 4) * 10.0 / 3)
                End If
                Return day.ToString("yyyy-MM-dd HH:mm:ss.fff")
            Case &H63
                r.ReadBytes(9)
                Dim length As Integer = r.ReadInt32()
                Return If(length = -1, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(length))))
            Case &HE7
                Dim maxLength As UShort = r.ReadUInt16()
                r.ReadBytes(5)
                If maxLength <> &HFFFF Then
                    Dim length As UShort = r.ReadUInt16()
                    Return If(length = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(length))))
                End If
                If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                Dim chunks As New MemoryStream()
                Do
                    Dim chunk As Integer = r.ReadInt32()
                    If chunk = 0 Then Exit Do
                    chunks.Write(r.ReadBytes(chunk), 0, chunk)
                Loop
                Return Encoding.Unicode.GetString(chunks.ToArray())
            Case Else
                Throw New NotSupportedException("TDS type " & type)
        End Select
    End Function

    ''' <summary>
    ''' Runs one statement on the database's SQLite file, the parameters bound by name whatever
    ''' their case, and writes its rows or its row count; a failure goes back as an ERROR token.
    ''' </summary>
    Private Sub Execute(ByVal w As BinaryWriter, ByVal database As String, ByVal statement As String, ByVal parameters As Dictionary(Of String, Object))
        Try
            Using con As New SqliteConnection("Data Source=" & If(IsMaster(database), ":memory:", DatabaseFile(database)))
                con.Open()
                If IsMaster(database) Then ListDatabases(con)
                Using cmd As New SqliteCommand(statement, con)
                    If parameters IsNot Nothing Then
                        For Each name As String In Regex.Matches(statement, "@\w+").Cast(Of Match)().Select(Function(m) m.Value).Distinct()
                            If parameters.ContainsKey(name) Then cmd.Parameters.AddWithValue(name, parameters(name))
                        Next
                    End If
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        If reader.FieldCount = 0 Then
                            WriteDone(w, &H10, 0, reader.RecordsAffected)
                        Else
                            WriteRows(w, reader)
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            w.BaseStream.SetLength(0)
            WriteError(w, 50000, 16, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches the in-memory database sys, whose table databases names each database that exists.
    ''' </summary>
    Private Sub ListDatabases(ByVal con As SqliteConnection)
        Using cmd As New SqliteCommand("ATTACH ':memory:' AS sys; CREATE TABLE sys.databases (name nvarchar(128))", con)
            cmd.ExecuteNonQuery()
        End Using
        For Each database As String In {"master"}.Concat(Directory.GetFiles(DataFolder, "*.db").Select(Function(f) Path.GetFileNameWithoutExtension(f)))
            Using cmd As New SqliteCommand("INSERT INTO sys.databases (name) VALUES (@name)", con)
                cmd.Parameters.AddWithValue("@name", database)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' COLMETADATA, a ROW for each row and DONE with the row count. A column's type follows its
    ''' first value that is not null: bigint, bit, float, datetime, else nvarchar(max).
    ''' </summary>
    Private Sub WriteRows(ByVal w As BinaryWriter, ByVal reader As SqliteDataReader)
        Dim rows As New List(Of Object())
        Do While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        Loop
        Dim types(reader.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For column As Integer = 0 To reader.FieldCount - 1
            Dim index As Integer = column
            Dim first As Object = rows.Select(Function(row) row(index)).FirstOrDefault(Function(v) Not IsDBNull(v))
            types(column) = If(TypeOf first Is Boolean, &H68, If(TypeOf first Is DateTime, &H6F, If(TypeOf first Is Double OrElse TypeOf first Is Single OrElse TypeOf first Is Decimal, &H6D, If(first IsNot Nothing AndAlso first.GetType().IsPrimitive, &H26, &HE7))))
            w.Write(0UI)
            w.Write(CUShort(1))
            w.Write(types(column))
            If types(column) = &HE7 Then
                w.Write(&HFFFFUS)
                w.Write(New Byte() {9, 4, &HD0, 0, &H34})
            Else
                w.Write(CByte(If(types(column) = &H68, 1, 8)))
            End If
            WriteBVarchar(w, reader.GetName(column))
        Next
        For Each row As Object() In rows
            w.Write(CByte(&HD1))
            For column As Integer = 0 To row.Length - 1
                Dim value As Object = row(column)
                If types(column) = &HE7 Then
                    If IsDBNull(value) Then
                        w.Write(ULong.MaxValue)
                    Else
                        Dim data As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value))
                        w.Write(CULng(data.Length))
                        If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                        w.Write(0)
                    End If
                ElseIf IsDBNull(value) Then
                    w.Write(CByte(0))
                ElseIf types(column) = &H68 Then
                    w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(value), 1, 0)))
                ElseIf types(column) = &H6D Then
                    w.Write(CByte(8)) : w.Write(Convert.ToDouble(value))
                ElseIf types(column) = &H6F Then
                    Dim time As DateTime = Convert.ToDateTime(value)
                    w.Write(CByte(8)) : w.Write((time.Date - New DateTime(1900, 1, 1)).Days) : w.Write(CUInt(time.TimeOfDay.TotalMilliseconds * 3 / 10))
                Else
                    w.Write(CByte(8)) : w.Write(Convert.ToInt64(value))
                End If
            Next
        Next
        WriteDone(w, &H10, &HC1, rows.Count)
    End Sub

End Module
