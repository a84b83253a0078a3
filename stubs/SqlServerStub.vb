' Stand-in for SQL Server, for running and testing Northwind Mobile where no SQL Server can be had.
' It speaks the part of TDS 7.4 that SqlClient uses for the program's queries (prelogin, login, SQL
' batches and sp_executesql calls) on 127.0.0.1:1433, and hands every statement with its parameters
' to an in-memory SQLite database built from the script named as its argument.
Module SqlServerStub
    Private ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}
    Private db As SqliteConnection

    Sub Main(ByVal args As String())
        db = New SqliteConnection("Data Source=:memory:")
        db.Open()
        Using cm As New SqliteCommand(File.ReadAllText(args(0)), db)
            cm.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim s = client.GetStream()
        Dim r As New BinaryReader(s)
        Dim msg As New MemoryStream
        Do
            Dim hdr = r.ReadBytes(8)
            If hdr.Length < 8 Then Exit Do
            Dim data = r.ReadBytes(hdr(2) * 256 + hdr(3) - 8)
            msg.Write(data, 0, data.Length)
            If (hdr(1) And 1) = 0 Then Continue Do
            Dim body = msg.ToArray()
            msg.SetLength(0)
            Select Case hdr(0)
                Case &H12 ' PRELOGIN: version 11.0, encryption not supported
                    Send(s, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
                Case &H10 ' LOGIN7: any user and password
                    Send(s, LoginAck())
                Case &H1 ' SQL batch: ALL_HEADERS, then the statement
                    Dim skip = BitConverter.ToInt32(body, 0)
                    Send(s, Execute(Encoding.Unicode.GetString(body, skip, body.Length - skip), New List(Of String), Nothing))
                Case &H3 ' RPC
                    Send(s, ExecuteSql(body))
            End Select
        Loop
        client.Close()
    End Sub

    Private Function LoginAck() As Byte()
        Dim w As New BinaryWriter(New MemoryStream)
        Dim name = Encoding.Unicode.GetBytes("Stub")
        w.Write(CByte(&HAD)) : w.Write(CShort(10 + name.Length)) : w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, 4}) : w.Write(CByte(4)) : w.Write(name) : w.Write(New Byte() {11, 0, 0, 0})
        w.Write(CByte(&HE3)) : w.Write(CShort(8)) : w.Write(New Byte() {7, 5}) : w.Write(Collation) : w.Write(CByte(0))
        Done(w, 0, 0)
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function

    ''' <summary>
    ''' sp_executesql (proc id 10): the statement, the parameter declarations, then the parameters,
    ''' each an NVARCHAR value named as in the statement.
    ''' </summary>
    Private Function ExecuteSql(ByVal body As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(body))
        r.ReadBytes(r.ReadInt32() - 4 + 6) ' ALL_HEADERS, proc id switch and id, option flags
        Dim names As New List(Of String), values As New List(Of String)
        Do While r.BaseStream.Position < body.Length
            names.Add(Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2)))
            r.ReadBytes(9) ' status flags, type, max length, collation
            Dim n = r.ReadUInt16()
            values.Add(If(n = &HFFFF, Nothing, Encoding.Unicode.GetString(r.ReadBytes(n))))
        Loop
        Return Execute(values(0), names, values)
    End Function

    ''' <summary>
    ''' Runs the statement with the parameters from index 2 on, and answers COLMETADATA, ROWs and DONE,
    ''' each column typed from its declared type, or an ERROR where SQLite rejects the statement.
    ''' </summary>
    Private Function Execute(ByVal sql As String, ByVal names As List(Of String), ByVal values As List(Of String)) As Byte()
        Dim w As New BinaryWriter(New MemoryStream)
        Dim rows = 0, status As Short = &H10
        SyncLock db
            Try
                Dim cm As New SqliteCommand(sql, db)
                For i = 2 To names.Count - 1
                    cm.Parameters.AddWithValue(names(i), values(i))
                Next
                Using dr = cm.ExecuteReader()
                    Dim types(dr.FieldCount - 1) As Byte
                    If dr.FieldCount > 0 Then w.Write(CByte(&H81)) : w.Write(CShort(dr.FieldCount))
                    For i = 0 To dr.FieldCount - 1
                        w.Write(0) : w.Write(CShort(1)) ' user type; nullable
                        Select Case dr.GetDataTypeName(i).ToLower().Split("("c)(0)
                            Case "int" : types(i) = 4 : w.Write(New Byte() {&H26, 4})
                            Case "smallint" : types(i) = 2 : w.Write(New Byte() {&H26, 2})
                            Case "money" : types(i) = &H6E : w.Write(New Byte() {&H6E, 8})
                            Case "real" : types(i) = &H6D : w.Write(New Byte() {&H6D, 4})
                            Case "datetime" : types(i) = &H6F : w.Write(New Byte() {&H6F, 8})
                            Case Else : types(i) = &HE7 : w.Write(CByte(&HE7)) : w.Write(CShort(8000)) : w.Write(Collation)
                        End Select
                        w.Write(CByte(dr.GetName(i).Length)) : w.Write(Encoding.Unicode.GetBytes(dr.GetName(i)))
                    Next
                    Do While dr.Read()
                        w.Write(CByte(&HD1))
                        For i = 0 To dr.FieldCount - 1
                            If dr.IsDBNull(i) Then
                                If types(i) = &HE7 Then w.Write(&HFFFFUS) Else w.Write(CByte(0))
                                Continue For
                            End If
                            Select Case types(i)
                                Case 4 : w.Write(CByte(4)) : w.Write(CInt(dr(i)))
                                Case 2 : w.Write(CByte(2)) : w.Write(CShort(dr(i)))
                                Case &H6D : w.Write(CByte(4)) : w.Write(CSng(dr(i)))
                                Case &H6E
                                    Dim v = CLng(CDec(dr(i)) * 10000)
                                    w.Write(CByte(8)) : w.Write(CInt(v >> 32)) : w.Write(CUInt(v And &HFFFFFFFFL))
                                Case &H6F
                                    Dim d = CDate(dr(i))
                                    w.Write(CByte(8)) : w.Write((d.Date - #1/1/1900#).Days) : w.Write(CInt(d.TimeOfDay.TotalMilliseconds * 0.3))
                                Case Else
                                    Dim text = Encoding.Unicode.GetBytes(CStr(dr(i)))
                                    w.Write(CUShort(text.Length)) : w.Write(text)
                            End Select
                        Next
                        rows += 1
                    Loop
                End Using
            Catch ex As SqliteException
                Dim text = Encoding.Unicode.GetBytes(ex.Message)
                w = New BinaryWriter(New MemoryStream)
                w.Write(CByte(&HAA)) : w.Write(CShort(14 + text.Length)) : w.Write(50000) : w.Write(New Byte() {1, 16})
                w.Write(CShort(ex.Message.Length)) : w.Write(text) : w.Write(CShort(0)) : w.Write(0)
                rows = 0 : status = 2
            End Try
        End SyncLock
        Done(w, status, rows)
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function

    Private Sub Done(ByVal w As BinaryWriter, ByVal status As Short, ByVal rows As Long)
        w.Write(CByte(&HFD)) : w.Write(status) : w.Write(CShort(&HC1)) : w.Write(rows)
    End Sub

    ''' <summary>Sends a reply as packets of type 4 of at most 4096 bytes, the last one marked end of message.</summary>
    Private Sub Send(ByVal s As Stream, ByVal data As Byte())
        Dim pos = 0, n = 0
        Do
            n = Math.Min(4088, data.Length - pos)
            s.Write(New Byte() {4, If(pos + n = data.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, 1, 0}, 0, 8)
            s.Write(data, pos, n)
            pos += n
        Loop Until pos = data.Length
    End Sub
End Module
