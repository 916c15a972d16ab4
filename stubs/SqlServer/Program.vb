' SQL Server stand-in for this project's runs and tests (not SQL Server): listens for TDS on 127.0.0.1 and hands the
' SQL to SQLite through Microsoft.Data.Sqlite (Engine.vb), for System.Data.SqlClient with a SQL login (any user and
' password) and no encryption. One thread and one SQLite connection per client connection.
' Start: dotnet SqlServer.dll <port> <data folder> <schema folder>; prints "listening on 127.0.0.1:<port>" when ready,
' stops on Ctrl+C or SIGTERM.
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: dotnet SqlServer.dll <port> <data folder> <schema folder>")
            Return 2
        End If
        Session.DataDir = Directory.CreateDirectory(args(1)).FullName
        Session.SchemaDir = Path.GetFullPath(args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Dim stopping = Sub(c As PosixSignalContext)
                           c.Cancel = True
                           listener.Stop()
                       End Sub
        Using sigInt = PosixSignalRegistration.Create(PosixSignal.SIGINT, stopping), sigTerm = PosixSignalRegistration.Create(PosixSignal.SIGTERM, stopping)
            Console.WriteLine($"listening on 127.0.0.1:{args(0)}")
            Console.Out.Flush()
            Try
                Do
                    Dim client = listener.AcceptTcpClient()
                    Dim t As New Thread(AddressOf New Session(client).Run) With {.IsBackground = True}
                    t.Start()
                Loop
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            End Try
        End Using
        Return 0
    End Function
End Module

Partial Class Session
    Shared LastSpid As Integer = 50
    ReadOnly Client As TcpClient, Net As NetworkStream
    Public Spid As Integer
    Dim PacketSize As Integer = 4096, TxId As Long

    Public Sub New()
    End Sub

    Public Sub New(c As TcpClient)
        Client = c : Net = c.GetStream() : c.NoDelay = True : Spid = Interlocked.Increment(LastSpid)
    End Sub

    ''' <summary>Answers requests until the client goes. Each reply is built whole, then sent; any error becomes an
    ''' ERROR token and a DONE with the error status instead of the reply.</summary>
    Public Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                Reply = New TdsOut
                Try
                    ' RESETCONNECTION / RESETCONNECTIONSKIPTRAN: a pooled connection is reused.
                    If (status And &H18) <> 0 Then
                        If (status And &H8) <> 0 AndAlso InTx Then Exec("ROLLBACK")
                        NoCount = False
                    End If
                    Handle(type, New TdsIn(msg))
                Catch ex As Exception
                    Console.Error.WriteLine($"spid {Spid}: {ex.Message}")
                    Reply = New TdsOut
                    Reply.ErrorToken(ex.Message)
                    Reply.Done(&HFD, 2, 0, 0)
                End Try
                Send(Reply.Buf.ToArray())
            Loop
        Catch ex As IOException
        Finally
            Client.Dispose()
            Db?.Dispose()
        End Try
    End Sub

    Sub Handle(type As Integer, r As TdsIn)
        Select Case type
            Case &H12 ' PRELOGIN: VERSION 15.0.2000, ENCRYPTION 2 (not supported, so no TLS)
                Reply.Bytes({0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
            Case &H10 : Login(r)
            Case &H1 ' SQLBatch
                r.SkipHeaders()
                RunBatch(r.Ucs(r.Left \ 2))
                Reply.Done(&HFD, 0, 0, 0)
            Case &H3 : Rpc(r)
            Case &HE : Transaction(r)
            Case &H7 : BulkLoad(r)
            Case &H6 : Reply.Done(&HFD, &H20, 0, 0) ' ATTENTION (SqlBulkCopy sends one after a copy)
            Case Else : Throw New NotSupportedException($"TDS packet type {type} is not supported by this stand-in.")
        End Select
    End Sub

    ''' <summary>LOGIN7: any user and password; the database name picks the catalog.</summary>
    Sub Login(r As TdsIn)
        Dim b = r.Take(r.Left)
        PacketSize = Math.Clamp(BitConverter.ToInt32(b, 8), 512, 32767)
        Dim catalog = Encoding.Unicode.GetString(b, BitConverter.ToUInt16(b, 68), BitConverter.ToUInt16(b, 70) * 2)
        If catalog = "" Then catalog = "master"
        Db = OpenCatalog(catalog)
        Reply.EnvChange(1, catalog, "master")
        Reply.EnvChange(7, TdsOut.Collation, {})
        Dim ack As New TdsOut
        ack.U8(1) : ack.Bytes({&H74, 0, 0, 4}) : ack.BVar("Microsoft SQL Server") : ack.Bytes({15, 0, 7, &HD0})
        Reply.Token(&HAD, ack)
        Reply.EnvChange(4, PacketSize.ToString(), "4096")
        Reply.Done(&HFD, 0, 0, 0)
    End Sub

    ''' <summary>RPC: a procedure by name, or ProcID 10 (sp_executesql), with its parameters.</summary>
    Sub Rpc(r As TdsIn)
        r.SkipHeaders()
        Dim n = r.U16()
        Dim name = If(n = &HFFFF, If(r.U16() = 10, "sp_executesql", "?"), r.Ucs(n))
        r.U16()
        Dim args As New List(Of (Name As String, Value As Object))
        Do While r.Left > 0
            Dim pn = r.BVar(), flags = r.U8(), value = r.Value(r.TypeInfo())
            args.Add((If(pn = "", Nothing, pn), If((flags And 2) <> 0, DefaultArg, value)))
        Loop
        CallProc(name, args, False)
    End Sub

    ''' <summary>TM requests: begin (5), commit (7), rollback (8), mapped to SQLite's.</summary>
    Sub Transaction(r As TdsIn)
        r.SkipHeaders()
        Dim request = r.U16(), id = BitConverter.GetBytes(TxId)
        Select Case request
            Case 5
                Exec("BEGIN IMMEDIATE")
                TxId += 1
                Reply.EnvChange(8, BitConverter.GetBytes(TxId), {})
            Case 7, 8
                If InTx Then Exec(If(request = 7, "COMMIT", "ROLLBACK"))
                Reply.EnvChange(If(request = 7, 9, 10), {}, id)
            Case Else : Throw New NotSupportedException($"Transaction request {request} is not supported by this stand-in.")
        End Select
        Reply.Done(&HFD, 0, 0, 0)
    End Sub

    Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream(), h(7) As Byte, first = True
        Do
            If Not Fill(h) Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim body(h(2) * 256 + h(3) - 9) As Byte
            If Not Fill(body) Then Return Nothing
            ms.Write(body)
        Loop Until (h(1) And 1) = 1
        Return ms.ToArray()
    End Function

    Function Fill(b As Byte()) As Boolean
        Try
            Net.ReadExactly(b)
            Return True
        Catch ex As EndOfStreamException
            Return False
        End Try
    End Function

    ''' <summary>Sends a reply in packets of the negotiated size (type 4, the last with status 1).</summary>
    Sub Send(data As Byte())
        Dim ms As New MemoryStream(), pos = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos), size = n + 8
            ms.Write({4, If(pos + n >= data.Length, 1, 0), size >> 8, size And 255, Spid >> 8, Spid And 255, id And 255, 0})
            ms.Write(data, pos, n)
            pos += n : id += 1
        Loop While pos < data.Length
        Net.Write(ms.ToArray())
    End Sub
End Class
