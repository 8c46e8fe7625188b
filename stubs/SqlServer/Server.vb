' Stand-in for Microsoft SQL Server, which can't be had here. It speaks enough TDS 7.4 for
' SqlClient (pre-login, login, batches, sp_executesql, result sets, row counts, errors) and hands
' each statement with its parameters on to an in-memory SQLite database built from the schema
' file at start. Declared BIT and INT columns go out as bit and int, the rest as nvarchar.
' Usage: SqlServer <web.config whose connection string names address and port> <schema.sql>
Module Server

    ''' <summary>
    ''' Every client connection shares this single database, and Execute takes the lock at 401
    ''' around each use. SQL Server, by contrast, gives each connection its own session.
    ''' </summary>
    ReadOnly Db As New SqliteConnection("Data Source=:memory:")
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, 0, &H34}

    Sub Main(args As String())
        Dim Source As Match = Regex.Match(File.ReadAllText(args(0)), "Data Source=([\d.]+),(\d+)")
        Db.Open()
        Db.CreateFunction("LEN", Function(s As String) s?.TrimEnd().Length)
        Execute(File.ReadAllText(args(1)), {})
        Dim Listener As New TcpListener(IPAddress.Parse(Source.Groups(1).Value), Source.Groups(2).Value)
        Listener.Start()
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Threading.Tasks.Task.Run(Sub() Serve(Client))
        Loop
    End Sub

    Sub Serve(Client As TcpClient)
        Using Stream As NetworkStream = Client.GetStream()
            Try
                Do
                    Dim Type As Byte, Message As Byte() = Receive(Stream, Type)
                    Select Case Type
                        Case &H12 ' pre-login: version, and encryption not supported
                            Send(Stream, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                        ' Any login is accepted without checking the account or password, unlike
                        ' SQL Server.
                        Case &H10 ' login
                            Dim M As New MemoryStream, W As New BinaryWriter(M)
                            Const Name As String = "SQL Server stand-in"
                            W.Write(CByte(&HE3)) : W.Write(CShort(8)) : W.Write(New Byte() {7, 5}) : W.Write(Collation) : W.Write(CByte(0))
                            W.Write(CByte(&HAD)) : W.Write(CShort(10 + Name.Length * 2))
                            W.Write(New Byte() {1, &H74, 0, 0, 4}) : WriteText(W, Name) : W.Write(New Byte() {16, 0, 0, 0})
                            Done(W, 0, 0)
                            Send(Stream, M.ToArray())
                        Case &H1 ' batch: SQL text after ALL_HEADERS
                            Dim Skip As Integer = BitConverter.ToInt32(Message, 0)
                            Send(Stream, Execute(Encoding.Unicode.GetString(Message, Skip, Message.Length - Skip), {}))
                        ' Every RPC request is treated as sp_executesql: the first value is taken
                        ' as the SQL and the first two values are skipped. SQL Server runs
                        ' whichever procedure the request names.
                        Case &H3
                            Send(Stream, Rpc(Message))
                    End Select
                Loop
            Catch ex As EndOfStreamException
            End Try
        End Using
    End Sub

    ''' <summary>Reads one message, which may span packets.</summary>
    Function Receive(Stream As Stream, ByRef Type As Byte) As Byte()
        Dim Message As New MemoryStream, Header(7) As Byte
        Do
            Stream.ReadExactly(Header)
            Type = Header(0)
            Dim Body(Header(2) * 256 + Header(3) - 9) As Byte
            Stream.ReadExactly(Body)
            Message.Write(Body)
        Loop Until (Header(1) And 1) = 1
        Return Message.ToArray()
    End Function

    ''' <summary>Sends an answer in packets of at most 4096 bytes.</summary>
    Sub Send(Stream As Stream, Message As Byte())
        For Start As Integer = 0 To Message.Length - 1 Step 4088
            Dim Size As Integer = Math.Min(4088, Message.Length - Start)
            Stream.Write(New Byte() {4, If(Start + Size = Message.Length, 1, 0), (Size + 8) >> 8, (Size + 8) And 255, 0, 0, 1, 0})
            Stream.Write(Message, Start, Size)
        Next
    End Sub

    Sub Done(W As BinaryWriter, Status As Short, Count As Long)
        W.Write(CByte(&HFD)) : W.Write(Status) : W.Write(CShort(0)) : W.Write(Count)
    End Sub

    Sub WriteText(W As BinaryWriter, Text As String)
        W.Write(CByte(Text.Length)) : W.Write(Encoding.Unicode.GetBytes(Text))
    End Sub

    ''' <summary>sp_executesql: the SQL text, the declarations, then one value a parameter.</summary>
    Function Rpc(Message As Byte()) As Byte()
        Dim R As New BinaryReader(New MemoryStream(Message))
        R.ReadBytes(R.ReadInt32() + 2) ' the rest of ALL_HEADERS, proc id and option flags
        Dim Names As New List(Of String), Values As New List(Of Object)
        While R.BaseStream.Position < Message.Length
            Names.Add(Encoding.Unicode.GetString(R.ReadBytes(R.ReadByte() * 2)))
            R.ReadByte()
            Dim Type As Byte = R.ReadByte(), Value As Object = DBNull.Value
            Select Case Type
                Case &HE7 ' nvarchar, and nvarchar(max) in chunks
                    Dim Max As UShort = R.ReadUInt16()
                    R.ReadBytes(5)
                    If Max < &HFFFF Then
                        Dim Size As UShort = R.ReadUInt16()
                        If Size < &HFFFF Then Value = Encoding.Unicode.GetString(R.ReadBytes(Size))
                    ElseIf R.ReadInt64() <> -1 Then
                        Dim Data As New MemoryStream, Chunk As Integer = R.ReadInt32()
                        While Chunk > 0
                            Data.Write(R.ReadBytes(Chunk))
                            Chunk = R.ReadInt32()
                        End While
                        Value = Encoding.Unicode.GetString(Data.ToArray())
                    End If
                Case &H63 ' ntext
                    R.ReadBytes(9)
                    Value = Encoding.Unicode.GetString(R.ReadBytes(R.ReadInt32()))
                Case Else ' intn and bitn
                    R.ReadByte()
                    Select Case R.ReadByte()
                        Case 1 : Value = R.ReadByte()
                        Case 2 : Value = R.ReadInt16()
                        Case 4 : Value = R.ReadInt32()
                        Case 8 : Value = R.ReadInt64()
                    End Select
            End Select
            Values.Add(Value)
        End While
        Return Execute(Values(0), Names.Skip(2).Select(Function(N, I) New SqliteParameter(N, Values(I + 2))).ToArray())
    End Function

    ''' <summary>Runs SQL on SQLite and answers with its result sets and row count, or its error.</summary>
    Function Execute(Sql As String, Parameters As SqliteParameter()) As Byte()
        Dim M As New MemoryStream, W As New BinaryWriter(M)
        SyncLock Db
            Try
                Using Cmd As SqliteCommand = Db.CreateCommand()
                    Cmd.CommandText = Sql
                    Cmd.Parameters.AddRange(CType(Parameters, IEnumerable(Of SqliteParameter)))
                    Using Reader As SqliteDataReader = Cmd.ExecuteReader()
                        Do
                            If Reader.FieldCount > 0 Then WriteResult(W, Reader)
                        Loop While Reader.NextResult()
                        Done(W, If(Reader.RecordsAffected < 0, 0, &H10), Math.Max(Reader.RecordsAffected, 0))
                    End Using
                End Using
            Catch ex As SqliteException
                Dim Text As Byte() = Encoding.Unicode.GetBytes(ex.Message)
                W.Write(CByte(&HAA)) : W.Write(CShort(14 + Text.Length))
                ' Every SQLite failure is reported with the same fixed error number, state and
                ' severity, whereas SQL Server reports each error's own values.
                W.Write(50000) : W.Write(New Byte() {1, 16}) : W.Write(CShort(Text.Length \ 2)) : W.Write(Text)
                W.Write(New Byte() {0, 0}) : W.Write(0)
                Done(W, 2, 0)
            End Try
        End SyncLock
        Return M.ToArray()
    End Function

    Sub WriteResult(W As BinaryWriter, Reader As SqliteDataReader)
        Dim Types(Reader.FieldCount - 1) As Byte
        W.Write(CByte(&H81)) : W.Write(CShort(Reader.FieldCount))
        For I As Integer = 0 To Reader.FieldCount - 1
            Dim Declared As String = Reader.GetDataTypeName(I).ToUpperInvariant()
            Types(I) = If(Declared.StartsWith("BIT"), &H68, If(Declared.StartsWith("INT"), &H26, &HE7))
            W.Write(0) : W.Write(CShort(1)) : W.Write(Types(I))
            If Types(I) = &HE7 Then
                W.Write(CShort(8000)) : W.Write(Collation)
            Else
                W.Write(CByte(If(Types(I) = &H26, 4, 1)))
            End If
            WriteText(W, Reader.GetName(I))
        Next
        While Reader.Read()
            W.Write(CByte(&HD1))
            For I As Integer = 0 To Reader.FieldCount - 1
                If Reader.IsDBNull(I) Then
                    If Types(I) = &HE7 Then W.Write(CShort(-1)) Else W.Write(CByte(0))
                ElseIf Types(I) = &H26 Then
                    W.Write(CByte(4)) : W.Write(Reader.GetInt32(I))
                ElseIf Types(I) = &H68 Then
                    W.Write(CByte(1)) : W.Write(Reader.GetBoolean(I))
                Else
                    Dim Text As Byte() = Encoding.Unicode.GetBytes(Reader.GetString(I))
                    W.Write(CShort(Text.Length)) : W.Write(Text)
                End If
            Next
        End While
        Done(W, 1, 0)
    End Sub

End Module
