' Stand-in for SQL Server's network side: speaks the TDS protocol (MS-TDS, version 7.4) that
' System.Data.SqlClient uses, on the loopback address, for the Database it is given. It offers no
' encryption and accepts every login; each connection has its own thread.

Public Class TdsServer
    Private Const PreLogin As Byte = &H12
    Private Const Login7 As Byte = &H10
    Private Const SqlBatch As Byte = &H1
    Private Const PacketSize As Integer = 4096
    ''' <summary>Latin1_General, case-insensitive, as SQL Server's default collation.</summary>
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly Db As Database
    Private ReadOnly Listener As TcpListener
    Private ReadOnly Clients As New List(Of TcpClient)

    Public Sub New(ByVal Db As Database, ByVal Port As Integer)
        Me.Db = Db
        Listener = New TcpListener(IPAddress.Loopback, Port)
        Listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
    End Sub

    Public Sub Start()
        Listener.Start()
        Dim Acceptor As New Thread(AddressOf AcceptLoop)
        Acceptor.IsBackground = True
        Acceptor.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Stop()
        SyncLock Clients
            For Each Client As TcpClient In Clients
                Client.Close()
            Next
        End SyncLock
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim Client As TcpClient = Listener.AcceptTcpClient()
                SyncLock Clients
                    Clients.Add(Client)
                End SyncLock
                Dim Worker As New Thread(Sub() Serve(Client))
                Worker.IsBackground = True
                Worker.Start()
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(ByVal Client As TcpClient)
        Try
            Using Client
                Dim Stream As NetworkStream = Client.GetStream()
                Do
                    Dim Type As Byte
                    Dim Message() As Byte = ReadMessage(Stream, Type)
                    If Message Is Nothing Then Exit Do
                    Select Case Type
                        Case PreLogin : Send(Stream, PreLoginAnswer())
                        Case Login7 : Send(Stream, LoginAnswer())
                        Case SqlBatch : Send(Stream, BatchAnswer(Message))
                        ' Any other request gets only an empty DONE, whereas SQL Server runs it;
                        ' this includes the RPC request that SqlClient sends for a command with
                        ' parameters or a stored procedure call.
                        Case Else : Send(Stream, Done(0, 0))
                    End Select
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            ' The client went away, or the server was stopped.
        Finally
            SyncLock Clients
                Clients.Remove(Client)
            End SyncLock
        End Try
    End Sub

    ''' <summary>Reads the packets of one message up to the one marked end of message.</summary>
    Private Shared Function ReadMessage(ByVal Stream As Stream, ByRef Type As Byte) As Byte()
        Dim Body As New MemoryStream
        Dim Header(7) As Byte
        Do
            If Not ReadFully(Stream, Header) Then Return Nothing
            Type = Header(0)
            Dim Data(Header(2) * 256 + Header(3) - 9) As Byte
            If Not ReadFully(Stream, Data) Then Return Nothing
            Body.Write(Data, 0, Data.Length)
        Loop Until (Header(1) And 1) = 1
        Return Body.ToArray
    End Function

    Private Shared Function ReadFully(ByVal Stream As Stream, ByVal Buffer() As Byte) As Boolean
        Dim Done As Integer = 0
        While Done < Buffer.Length
            Dim Count As Integer = Stream.Read(Buffer, Done, Buffer.Length - Done)
            If Count = 0 Then Return False
            Done += Count
        End While
        Return True
    End Function

    ''' <summary>Sends a reply as a tabular result, in packets of at most PacketSize bytes.</summary>
    Private Shared Sub Send(ByVal Stream As Stream, ByVal Reply() As Byte)
        Dim Offset As Integer = 0
        Dim PacketId As Byte = 1
        Do
            Dim Count As Integer = Math.Min(PacketSize - 8, Reply.Length - Offset)
            Dim Last As Boolean = Offset + Count = Reply.Length
            Dim Packet(Count + 7) As Byte
            Packet(0) = &H4
            Packet(1) = If(Last, CByte(1), CByte(0))
            Packet(2) = CByte((Count + 8) \ 256)
            Packet(3) = CByte((Count + 8) Mod 256)
            Packet(6) = PacketId
            Buffer.BlockCopy(Reply, Offset, Packet, 8, Count)
            Stream.Write(Packet, 0, Packet.Length)
            Offset += Count
            PacketId = CByte((PacketId + 1) Mod 256)
            If Last Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION, ENCRYPTION (NOT_SUP, so the client uses no TLS), INSTOPT, THREADID, MARS.</summary>
    Private Shared Function PreLoginAnswer() As Byte()
        Dim Options()() As Byte = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim Head As New MemoryStream
        Dim Data As New MemoryStream
        Dim Offset As Integer = Options.Length * 5 + 1
        For Token As Integer = 0 To Options.Length - 1
            Head.Write(New Byte() {CByte(Token), CByte((Offset + Data.Length) \ 256), CByte((Offset + Data.Length) Mod 256), 0, CByte(Options(Token).Length)}, 0, 5)
            Data.Write(Options(Token), 0, Options(Token).Length)
        Next
        Head.WriteByte(&HFF)
        Data.WriteTo(Head)
        Return Head.ToArray
    End Function

    ''' <summary>Database, collation and packet size changes, LOGINACK for TDS 7.4, DONE.</summary>
    Private Shared Function LoginAnswer() As Byte()
        Dim Reply As New MemoryStream
        Dim W As New BinaryWriter(Reply)
        ' The LOGIN7 message is never read, so the database the client asks for is ignored and the
        ' session is always reported as moved to Bascule, whereas SQL Server uses the database the
        ' login names.
        EnvChange(W, 1, Varchar("Bascule"), Varchar("master"))
        EnvChange(W, 7, Varbyte(Collation), Varbyte(New Byte() {}))
        EnvChange(W, 4, Varchar(CStr(PacketSize)), Varchar(CStr(PacketSize)))
        Dim Name() As Byte = Varchar("Microsoft SQL Server")
        W.Write(CByte(&HAD))
        W.Write(CUShort(1 + 4 + Name.Length + 4))
        W.Write(CByte(1))
        W.Write(New Byte() {&H74, 0, 0, &H4})
        W.Write(Name)
        W.Write(New Byte() {11, 0, 0, 0})
        W.Write(Done(0, 0))
        Return Reply.ToArray
    End Function

    Private Shared Sub EnvChange(ByVal W As BinaryWriter, ByVal Type As Byte, ByVal NewValue() As Byte, ByVal OldValue() As Byte)
        W.Write(CByte(&HE3))
        W.Write(CUShort(1 + NewValue.Length + OldValue.Length))
        W.Write(Type)
        W.Write(NewValue)
        W.Write(OldValue)
    End Sub

    ''' <summary>Runs the batch's text (after ALL_HEADERS) and answers with its result or its error.</summary>
    Private Function BatchAnswer(ByVal Message() As Byte) As Byte()
        Dim HeadersLength As Integer = BitConverter.ToInt32(Message, 0)
        Dim Sql As String = Encoding.Unicode.GetString(Message, HeadersLength, Message.Length - HeadersLength)
        Dim Reply As New MemoryStream
        Dim W As New BinaryWriter(Reply)
        Try
            ' The whole batch is read as a single statement, whereas SQL Server runs each
            ' statement of a batch in turn.
            Dim Answer As Result = Db.Execute(Sql)
            If Answer.Columns IsNot Nothing Then
                WriteColumns(W, Answer.Columns)
                For Each Row As Object() In Answer.Rows
                    WriteRow(W, Answer.Columns, Row)
                Next
            End If
            W.Write(Done(&H10, Answer.Count))
        Catch ex As SqlError
            Dim Text() As Byte = Encoding.Unicode.GetBytes(ex.Message)
            Dim Server() As Byte = Varchar(Environment.MachineName)
            W.Write(CByte(&HAA))
            W.Write(CUShort(4 + 1 + 1 + 2 + Text.Length + Server.Length + 1 + 4))
            W.Write(ex.Number)
            W.Write(CByte(1))
            ' Class is always 16 and the line number always 1, whatever the statement, whereas SQL
            ' Server reports the real severity and line.
            W.Write(CByte(16))
            W.Write(CUShort(ex.Message.Length))
            W.Write(Text)
            W.Write(Server)
            W.Write(CByte(0))
            W.Write(1)
            W.Write(Done(&H2, 0))
        End Try
        Return Reply.ToArray
    End Function

    Private Shared Sub WriteColumns(ByVal W As BinaryWriter, ByVal Columns As List(Of Column))
        W.Write(CByte(&H81))
        W.Write(CUShort(Columns.Count))
        For Each c As Column In Columns
            W.Write(0UI)
            W.Write(CUShort(If(c.Nullable, 1, 0) Or If(c.Identity, &H10, 0)))
            Dim Numeric() As Byte = NumericType(c)
            If Numeric IsNot Nothing Then
                W.Write(Numeric)
            Else
                ' Every column that is not int, bigint, bit or float is described as NVARCHAR of
                ' 8000 bytes, so SqlClient returns a string for a date, decimal or varchar column,
                ' whereas SQL Server sends the declared type.
                W.Write(CByte(&HE7))
                W.Write(CUShort(8000))
                W.Write(Collation)
            End If
            W.Write(Varchar(c.Name))
        Next
    End Sub

    Private Shared Sub WriteRow(ByVal W As BinaryWriter, ByVal Columns As List(Of Column), ByVal Row() As Object)
        W.Write(CByte(&HD1))
        For i As Integer = 0 To Columns.Count - 1
            Dim Value As Object = Row(i)
            If NumericType(Columns(i)) Is Nothing Then
                If Value Is Nothing Then
                    W.Write(&HFFFFUS)
                Else
                    Dim Text() As Byte = Encoding.Unicode.GetBytes(CStr(Value))
                    W.Write(CUShort(Text.Length))
                    W.Write(Text)
                End If
            ElseIf Value Is Nothing Then
                W.Write(CByte(0))
            Else
                Dim Data() As Byte
                Select Case Columns(i).BaseType
                    Case "bit" : Data = New Byte() {If(CBool(Value), CByte(1), CByte(0))}
                    Case "bigint" : Data = BitConverter.GetBytes(CLng(Value))
                    Case "float" : Data = BitConverter.GetBytes(CDbl(Value))
                    Case Else : Data = BitConverter.GetBytes(CInt(Value))
                End Select
                ' A NOT NULL column has the fixed-length type, whose values carry no length.
                If Columns(i).Nullable Then W.Write(CByte(Data.Length))
                W.Write(Data)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The TDS type of a numeric column: the fixed-length one for NOT NULL, since SqlClient reads a
    ''' NOT NULL column so, else the nullable one with its length. Nothing for a text column.
    ''' </summary>
    Private Shared Function NumericType(ByVal c As Column) As Byte()
        Select Case c.BaseType
            Case "int" : Return If(c.Nullable, New Byte() {&H26, 4}, New Byte() {&H38})
            Case "bigint" : Return If(c.Nullable, New Byte() {&H26, 8}, New Byte() {&H7F})
            Case "bit" : Return If(c.Nullable, New Byte() {&H68, 1}, New Byte() {&H32})
            Case "float" : Return If(c.Nullable, New Byte() {&H6D, 8}, New Byte() {&H3E})
        End Select
        Return Nothing
    End Function

    ''' <summary>DONE: Status (0x10 count valid, 0x02 error), CurCmd, row count.</summary>
    Private Shared Function Done(ByVal Status As UShort, ByVal Count As Long) As Byte()
        Dim Reply As New MemoryStream
        Dim W As New BinaryWriter(Reply)
        W.Write(CByte(&HFD))
        W.Write(Status)
        W.Write(CUShort(0))
        W.Write(Count)
        Return Reply.ToArray
    End Function

    ''' <summary>B_VARCHAR: a length in characters, then UTF-16LE.</summary>
    Private Shared Function Varchar(ByVal Text As String) As Byte()
        Return Varbyte(Encoding.Unicode.GetBytes(Text), Text.Length)
    End Function

    Private Shared Function Varbyte(ByVal Data() As Byte, Optional ByVal Length As Integer = -1) As Byte()
        Dim Result(Data.Length) As Byte
        Result(0) = CByte(If(Length < 0, Data.Length, Length))
        Buffer.BlockCopy(Data, 0, Result, 1, Data.Length)
        Return Result
    End Function
End Class
