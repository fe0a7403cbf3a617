' Stand-in for SQL Server, which these machines lack: listens on 127.0.0.1:1433, answers the part of TDS
' that Mono's SqlClient speaks (PRELOGIN, LOGIN7, SQL batch) and runs each batch on a SQLite database.
' Usage: mono SqlServer.exe <database file> [file.sql ...]   (the .sql files run when it creates the database)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Public Module SqlServer
    Private database As String

    Public Sub Main(args As String())
        Start(args)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Start(args As String())
        database = "Data Source=" & args(0)
        Dim scripts = args.Skip(If(File.Exists(args(0)), args.Length, 1))
        Using cn As New SqliteConnection(database)
            cn.Open()
            For Each f In scripts
                Using cmd As New SqliteCommand(File.ReadAllText(f), cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Dim accept As New Thread(Sub()
                                     Do
                                         Dim client = listener.AcceptTcpClient()
                                         Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                                         t.Start()
                                     Loop
                                 End Sub) With {.IsBackground = True}
        accept.Start()
    End Sub

    Private Sub Serve(client As TcpClient)
        Try
            Using s = client.GetStream(), reader As New BinaryReader(s), cn As New SqliteConnection(database)
                cn.Open()
                Do
                    Dim type As Integer
                    Dim data = Receive(reader, type)
                    If data Is Nothing Then Exit Do
                    Dim m As New MemoryStream, w As New BinaryWriter(m)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION, ENCRYPTION = not supported
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                        ' Any LOGIN7 is accepted without checking the user or password, unlike SQL
                        ' Server, which rejects wrong credentials.
                        Case &H10 ' LOGIN7
                            Dim name = Encoding.Unicode.GetBytes("SqlServer")
                            w.Write(CByte(&HAD)) : w.Write(CShort(10 + name.Length)) : w.Write(New Byte() {1, &H74, 0, 0, 4})
                            w.Write(CByte(name.Length \ 2)) : w.Write(name) : w.Write(New Byte() {15, 0, 0, 0})
                            Done(w, 0, 0)
                        Case 1 ' SQL batch, after ALL_HEADERS
                            Dim skip = BitConverter.ToInt32(data, 0)
                            Run(cn, Encoding.Unicode.GetString(data, skip, data.Length - skip), m, w)
                        ' Other packet types, such as RPC requests, get no reply here, whereas SQL
                        ' Server answers them.
                        Case Else
                            Continue Do
                    End Select
                    Send(s, m.ToArray())
                Loop
            End Using
        Catch
        End Try
    End Sub

    Private Sub Run(cn As SqliteConnection, sql As String, m As MemoryStream, w As BinaryWriter)
        Try
            ' The batch runs as SQLite SQL, so T-SQL-only syntax fails here even where SQL Server
            ' would accept it.
            Using cmd As New SqliteCommand(sql, cn), r = cmd.ExecuteReader()
                If r.FieldCount > 0 Then
                    w.Write(CByte(&H81)) : w.Write(CShort(r.FieldCount))
                    For i = 0 To r.FieldCount - 1
                        w.Write(0) : w.Write(CShort(1)) : w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                        w.Write(CByte(r.GetName(i).Length)) : w.Write(Encoding.Unicode.GetBytes(r.GetName(i)))
                    Next
                End If
                Dim rows = 0
                While r.Read()
                    w.Write(CByte(&HD1))
                    For i = 0 To r.FieldCount - 1
                        If r.IsDBNull(i) Then
                            w.Write(CShort(-1))
                        Else
                            ' Each value is sent as invariant-culture text, whatever the column's
                            ' type, unlike SQL Server, which sends each value in its own type.
                            Dim value = Encoding.Unicode.GetBytes(Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture))
                            w.Write(CShort(value.Length)) : w.Write(value)
                        End If
                    Next
                    rows += 1
                End While
                Done(w, &H10, If(r.FieldCount > 0, rows, r.RecordsAffected))
            End Using
        Catch ex As Exception
            m.SetLength(0)
            Dim text = Encoding.Unicode.GetBytes(ex.Message)
            w.Write(CByte(&HAA)) : w.Write(CShort(14 + text.Length)) : w.Write(50000) : w.Write(New Byte() {1, 16})
            w.Write(CShort(text.Length \ 2)) : w.Write(text) : w.Write(CShort(0)) : w.Write(0)
            Done(w, 2, 0)
        End Try
    End Sub

    Private Sub Done(w As BinaryWriter, status As Short, rows As Long)
        w.Write(CByte(&HFD)) : w.Write(status) : w.Write(CShort(0)) : w.Write(rows)
    End Sub

    Private Function Receive(s As BinaryReader, ByRef type As Integer) As Byte()
        Dim body As New MemoryStream, header As Byte()
        Do
            header = s.ReadBytes(8)
            If header.Length < 8 Then Return Nothing
            type = header(0)
            Dim part = s.ReadBytes(header(2) * 256 + header(3) - 8)
            body.Write(part, 0, part.Length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Sub Send(s As Stream, data As Byte())
        Dim i = 0
        Do
            Dim n = Math.Min(4088, data.Length - i)
            s.Write(New Byte() {4, If(i + n = data.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, 1, 0}, 0, 8)
            s.Write(data, i, n)
            i += n
        Loop Until i = data.Length
    End Sub
End Module
