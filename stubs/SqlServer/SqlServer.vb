' Stand-in for SQL Server, where none can be had: a small TDS listener on 127.0.0.1 that the real
' System.Data.SqlClient logs into. It runs the T-SQL scripts it is given on an in-memory SQLite
' database and keeps each CREATE PROCEDURE as its parameter list and its one SELECT.
' - EXEC proc @a, @b (a batch, or through sp_executesql) runs that SELECT with the values bound
'   in order.
' - SqlBulkCopy's metadata batch, its insert bulk and its bulk rows put the rows into the table.
' - Any other SQL, with its named parameters, goes to SQLite.
' Errors come back as TDS errors, so the caller gets a SqlException with the message.
' Strings go over the wire as NVARCHAR, and every column it answers with is an NVARCHAR.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class SqlServerStandIn
    Implements IDisposable

    Private Const ReplySize As Integer = 4096
    Private Shared ReadOnly arrCollation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private lsnServer As TcpListener
    ''' <summary>
    ''' Tables and procedures live in this in-memory database only, so they are gone when the
    ''' process stops, unlike SQL Server, which keeps a database on disk.
    ''' </summary>
    Private cnSqlite As New SqliteConnection("Data Source=:memory:")
    Private colProcs As New Dictionary(Of String, Tuple(Of String(), String))(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property Port As Integer

    ''' <summary>Runs the scripts (batches split by GO lines), then listens on 127.0.0.1:intPort.</summary>
    Public Sub New(ByVal intPort As Integer, ByVal ParamArray arrScripts() As String)
        cnSqlite.Open()
        For Each strScript As String In arrScripts
            For Each strBatch As String In Regex.Split(IO.File.ReadAllText(strScript), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If strBatch.Trim() <> "" Then FnAnswer(strBatch, New List(Of KeyValuePair(Of String, Object)))
            Next
        Next
        lsnServer = New TcpListener(IPAddress.Loopback, intPort)
        lsnServer.Start()
        Port = CType(lsnServer.LocalEndpoint, IPEndPoint).Port
        Dim thAccept As New Threading.Thread(AddressOf SubAccept) With {.IsBackground = True}
        thAccept.Start()
    End Sub

    ''' <summary>SqlServer [port] script.sql …: the port is the argument made of digits, 1433 if none.</summary>
    Public Shared Sub Main(ByVal args() As String)
        Dim strPort As String = args.FirstOrDefault(Function(a) a.All(AddressOf Char.IsDigit))
        Dim objServer As New SqlServerStandIn(If(strPort Is Nothing, 1433, CInt(strPort)), args.Where(Function(a) a IsNot strPort).ToArray())
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & objServer.Port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        lsnServer.Stop()
    End Sub

    Private Sub SubAccept()
        Try
            Do
                Dim tcpClient As TcpClient = lsnServer.AcceptTcpClient()
                Dim thClient As New Threading.Thread(Sub() SubServe(tcpClient)) With {.IsBackground = True}
                thClient.Start()
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' The listener was stopped.
        End Try
    End Sub

    ''' <summary>Answers one client's messages until it goes away.</summary>
    Private Sub SubServe(ByVal tcpClient As TcpClient)
        Dim strBulkTable As String = Nothing
        Using tcpClient
            Dim stmClient As NetworkStream = tcpClient.GetStream()
            Try
                Do
                    Dim intType As Integer
                    Dim arrMsg() As Byte = FnReadMessage(stmClient, intType)
                    If arrMsg Is Nothing Then Exit Do
                    Dim arrReply() As Byte
                    Try
                        Select Case intType
                            Case &H12 ' PRELOGIN: no options, so no TLS
                                arrReply = {&HFF}
                            Case &H10 ' LOGIN7
                                ' The LOGIN7 message is not read, so any user name, password and
                                ' database are taken, unlike SQL Server, which checks the login
                                ' and refuses a wrong one.
                                arrReply = FnLoginAck()
                            Case &H1 ' SQL batch
                                Dim intText As Integer = FnSkipHeaders(arrMsg)
                                Dim strSql As String = Encoding.Unicode.GetString(arrMsg, intText, arrMsg.Length - intText)
                                Dim mtBulk As Match = Regex.Match(strSql, "^\s*insert\s+bulk\s+(\S+)", RegexOptions.IgnoreCase)
                                If mtBulk.Success Then
                                    strBulkTable = FnName(mtBulk.Groups(1).Value)
                                    ' Only the table name is kept; the column list and options
                                    ' such as TABLOCK or CHECK_CONSTRAINTS that follow it are
                                    ' ignored, where SQL Server applies them.
                                    arrReply = FnDone(-1, 0)
                                Else
                                    arrReply = FnAnswer(strSql, New List(Of KeyValuePair(Of String, Object)))
                                End If
                            Case &H3 ' RPC
                                arrReply = FnRpc(arrMsg)
                            Case &H7 ' bulk load
                                arrReply = FnBulkLoad(strBulkTable, arrMsg)
                            Case &H6 ' attention
                                ' Nothing is cancelled, since each batch is answered before the
                                ' next message is read; the reply is only a DONE with the
                                ' attention bit, where SQL Server would also stop a running batch.
                                arrReply = FnDone(-1, &H20)
                            Case Else
                                ' Any other message type, such as a transaction request, comes
                                ' back as an error, where SQL Server would carry it out.
                                Throw New NotSupportedException("The stand-in does not take TDS messages of type " & intType & ".")
                        End Select
                    Catch ex As Exception
                        arrReply = FnError(ex.Message)
                    End Try
                    SubSend(stmClient, arrReply)
                Loop
            Catch ex As IO.IOException
                ' The client closed the connection.
            End Try
        End Using
    End Sub

    ''' <summary>One whole message, its packets joined; Nothing when the client has gone.</summary>
    Private Function FnReadMessage(ByVal stmClient As IO.Stream, ByRef intType As Integer) As Byte()
        Dim msMsg As New IO.MemoryStream
        Dim arrHeader(7) As Byte
        Do
            If Not FnReadExactly(stmClient, arrHeader) Then Return Nothing
            intType = arrHeader(0)
            Dim arrBody(arrHeader(2) * 256 + arrHeader(3) - 9) As Byte
            If Not FnReadExactly(stmClient, arrBody) Then Return Nothing
            msMsg.Write(arrBody, 0, arrBody.Length)
        Loop Until (arrHeader(1) And 1) = 1
        Return msMsg.ToArray()
    End Function

    Private Function FnReadExactly(ByVal stmClient As IO.Stream, ByVal arrBuffer() As Byte) As Boolean
        Dim intRead As Integer = 0
        While intRead < arrBuffer.Length
            Dim intGot As Integer = stmClient.Read(arrBuffer, intRead, arrBuffer.Length - intRead)
            If intGot = 0 Then Return False
            intRead += intGot
        End While
        Return True
    End Function

    ''' <summary>Sends the tokens as reply packets of ReplySize bytes at most.</summary>
    Private Sub SubSend(ByVal stmClient As IO.Stream, ByVal arrTokens() As Byte)
        Dim intPos As Integer = 0
        Do
            Dim intLen As Integer = Math.Min(ReplySize - 8, arrTokens.Length - intPos)
            Dim blnLast As Boolean = intPos + intLen = arrTokens.Length
            Dim arrPacket(intLen + 7) As Byte
            arrPacket(0) = &H4
            arrPacket(1) = If(blnLast, 1, 0)
            arrPacket(2) = (intLen + 8) >> 8
            arrPacket(3) = (intLen + 8) And &HFF
            Array.Copy(arrTokens, intPos, arrPacket, 8, intLen)
            stmClient.Write(arrPacket, 0, arrPacket.Length)
            intPos += intLen
            If blnLast Then Exit Do
        Loop
    End Sub

    Private Function FnSkipHeaders(ByVal arrMsg() As Byte) As Integer
        Return BitConverter.ToInt32(arrMsg, 0)
    End Function

    Private Function FnLoginAck() As Byte()
        Dim msOut As New IO.MemoryStream
        Dim bw As New IO.BinaryWriter(msOut)
        bw.Write(New Byte() {&HE3, &H8, &H0, &H7, &H5})
        bw.Write(arrCollation)
        bw.Write(CByte(0))
        Dim arrName() As Byte = Encoding.Unicode.GetBytes("SQL Server stand-in")
        bw.Write(CByte(&HAD))
        bw.Write(CUShort(1 + 4 + 1 + arrName.Length + 4))
        bw.Write(New Byte() {&H1, &H74, &H0, &H0, &H4, CByte(arrName.Length \ 2)})
        bw.Write(arrName)
        bw.Write(New Byte() {&H10, &H0, &H0, &H0})
        bw.Write(FnDone(-1, 0))
        Return msOut.ToArray()
    End Function

    ''' <summary>A DONE token: DONE_COUNT with the count when it is not negative.</summary>
    Private Function FnDone(ByVal lngCount As Long, ByVal intStatus As Integer) As Byte()
        Dim msOut As New IO.MemoryStream
        Dim bw As New IO.BinaryWriter(msOut)
        bw.Write(CByte(&HFD))
        bw.Write(CUShort(intStatus Or If(lngCount >= 0, &H10, 0)))
        bw.Write(CUShort(0))
        bw.Write(CULng(Math.Max(lngCount, 0)))
        Return msOut.ToArray()
    End Function

    ''' <summary>An ERROR token of class 16 with the message, then a DONE with DONE_ERROR.</summary>
    Private Function FnError(ByVal strMessage As String) As Byte()
        Dim msOut As New IO.MemoryStream
        Dim bw As New IO.BinaryWriter(msOut)
        Dim arrServer() As Byte = Encoding.Unicode.GetBytes("stand-in")
        Dim arrText() As Byte = Encoding.Unicode.GetBytes(strMessage)
        bw.Write(CByte(&HAA))
        bw.Write(CUShort(4 + 1 + 1 + 2 + arrText.Length + 1 + arrServer.Length + 1 + 4))
        ' Every error goes out as number 50000, state 1, class 16, so SqlException.Number is
        ' always 50000, unlike SQL Server, which gives each kind of error its own number and
        ' severity.
        bw.Write(50000)
        bw.Write(New Byte() {1, 16})
        bw.Write(CUShort(arrText.Length \ 2))
        bw.Write(arrText)
        bw.Write(CByte(arrServer.Length \ 2))
        bw.Write(arrServer)
        bw.Write(CByte(0))
        bw.Write(0)
        bw.Write(FnDone(-1, &H2))
        Return msOut.ToArray()
    End Function

    ''' <summary>A table, schema or procedure name without brackets or owner.</summary>
    Private Function FnName(ByVal strName As String) As String
        Return strName.Split("."c).Last().Trim("["c, "]"c)
    End Function

    ''' <summary>
    ''' Runs one batch and gives back its tokens: result sets, then a DONE with the row count.
    ''' </summary>
    Private Function FnAnswer(ByVal strSql As String, ByVal lstParams As List(Of KeyValuePair(Of String, Object))) As Byte()
        Dim msOut As New IO.MemoryStream
        SyncLock cnSqlite
            Dim mtProc As Match = Regex.Match(strSql, "^\s*CREATE\s+PROC(?:EDURE)?\s+(\S+)(.*?)\bAS\b(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If mtProc.Success Then
                ' A second CREATE PROCEDURE with the same name replaces the first without error,
                ' unlike SQL Server, which refuses to create a procedure that already exists.
                colProcs(FnName(mtProc.Groups(1).Value)) = Tuple.Create(Regex.Matches(mtProc.Groups(2).Value, "@\w+").Select(Function(m) m.Value).ToArray(), mtProc.Groups(3).Value)
                Return FnDone(-1, 0)
            End If
            Dim mtMeta As Match = Regex.Match(strSql, "SET\s+FMTONLY\s+ON\s+select\s+\*\s+from\s+(\S+)\s+SET\s+FMTONLY\s+OFF", RegexOptions.IgnoreCase)
            If mtMeta.Success Then Return FnBulkMetadata(FnName(mtMeta.Groups(1).Value))
            Dim cmd As New SqliteCommand(strSql, cnSqlite)
            Dim mtExec As Match = Regex.Match(strSql, "^\s*EXEC(?:UTE)?\s+(\S+)\s*(.*?)[\s;]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If mtExec.Success Then
                Dim tplProc As Tuple(Of String(), String) = Nothing
                If Not colProcs.TryGetValue(FnName(mtExec.Groups(1).Value), tplProc) Then Throw New InvalidOperationException("Could not find stored procedure '" & mtExec.Groups(1).Value & "'.")
                Dim arrArgs() As String = Regex.Matches(mtExec.Groups(2).Value, "N?'(?:[^']|'')*'|[^,\s]+").Select(Function(m) m.Value).ToArray()
                ' The arguments must be exactly as many as the declared parameters and are bound
                ' by position, unlike SQL Server, which lets parameters with defaults be left out
                ' and takes @name = value arguments.
                If arrArgs.Length <> tplProc.Item1.Length Then Throw New InvalidOperationException("Procedure " & mtExec.Groups(1).Value & " takes " & tplProc.Item1.Length & " parameters; " & arrArgs.Length & " were given.")
                cmd.CommandText = tplProc.Item2
                For intArg As Integer = 0 To arrArgs.Length - 1
                    Dim strArg As String = arrArgs(intArg)
                    Dim objValue As Object
                    If strArg.StartsWith("@") Then
                        objValue = lstParams.First(Function(p) p.Key.Equals(strArg, StringComparison.OrdinalIgnoreCase)).Value
                    Else
                        objValue = New SqliteCommand("SELECT " & Regex.Replace(strArg, "^N'", "'"), cnSqlite).ExecuteScalar()
                    End If
                    cmd.Parameters.AddWithValue(tplProc.Item1(intArg), If(objValue, DBNull.Value))
                Next
            Else
                For Each kvParam In lstParams
                    cmd.Parameters.AddWithValue(kvParam.Key, If(kvParam.Value, DBNull.Value))
                Next
            End If
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                Do
                    If rd.FieldCount > 0 Then
                        Dim arrNames(rd.FieldCount - 1) As String
                        For intCol As Integer = 0 To rd.FieldCount - 1
                            arrNames(intCol) = rd.GetName(intCol)
                        Next
                        SubWriteColumns(msOut, arrNames, Nothing)
                        While rd.Read()
                            Dim arrValues(rd.FieldCount - 1) As Object
                            rd.GetValues(arrValues)
                            SubWriteRow(msOut, arrValues)
                        End While
                    End If
                Loop While rd.NextResult()
                Dim arrDone() As Byte = FnDone(rd.RecordsAffected, 0)
                msOut.Write(arrDone, 0, arrDone.Length)
            End Using
        End SyncLock
        Return msOut.ToArray()
    End Function

    ''' <summary>COLMETADATA of nullable NVARCHAR columns, of 4000 characters unless arrChars says.</summary>
    Private Sub SubWriteColumns(ByVal msOut As IO.MemoryStream, ByVal arrNames() As String, ByVal arrChars() As Integer)
        Dim bw As New IO.BinaryWriter(msOut)
        bw.Write(CByte(&H81))
        bw.Write(CUShort(arrNames.Length))
        For intCol As Integer = 0 To arrNames.Length - 1
            bw.Write(0)
            bw.Write(CUShort(1))
            bw.Write(CByte(&HE7))
            bw.Write(CUShort(2 * If(arrChars Is Nothing, 4000, arrChars(intCol))))
            bw.Write(arrCollation)
            bw.Write(CByte(arrNames(intCol).Length))
            bw.Write(Encoding.Unicode.GetBytes(arrNames(intCol)))
        Next
    End Sub

    ''' <summary>A ROW token: each value as an NVARCHAR in the invariant culture, or NULL.</summary>
    Private Sub SubWriteRow(ByVal msOut As IO.MemoryStream, ByVal arrValues() As Object)
        Dim bw As New IO.BinaryWriter(msOut)
        bw.Write(CByte(&HD1))
        For Each objValue As Object In arrValues
            If objValue Is Nothing OrElse objValue Is DBNull.Value Then
                bw.Write(CUShort(&HFFFF))
            Else
                Dim arrText() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(objValue, Globalization.CultureInfo.InvariantCulture))
                bw.Write(CUShort(arrText.Length))
                bw.Write(arrText)
            End If
        Next
    End Sub

    ''' <summary>
    ''' SqlBulkCopy's metadata batch: a one-column set, the table's columns with no rows, and one
    ''' row (colid, name, tds_collation, collation_name) per column.
    ''' </summary>
    Private Function FnBulkMetadata(ByVal strTable As String) As Byte()
        Dim lstNames As New List(Of String)
        Dim lstChars As New List(Of Integer)
        Dim cmd As New SqliteCommand("SELECT name, type FROM pragma_table_info(@table)", cnSqlite)
        cmd.Parameters.AddWithValue("@table", strTable)
        Using rd As SqliteDataReader = cmd.ExecuteReader()
            While rd.Read()
                lstNames.Add(rd.GetString(0))
                Dim mtLen As Match = Regex.Match(rd.GetString(1), "CHAR\s*\(\s*(\d+)\s*\)", RegexOptions.IgnoreCase)
                lstChars.Add(If(mtLen.Success, CInt(mtLen.Groups(1).Value), 4000))
            End While
        End Using
        If lstNames.Count = 0 Then Throw New InvalidOperationException("Invalid object name '" & strTable & "'.")
        Dim msOut As New IO.MemoryStream
        SubWriteColumns(msOut, {"trancount"}, Nothing)
        ' @@trancount is always answered as 0, since no transactions are kept, unlike SQL Server,
        ' which reports the open transaction count.
        SubWriteRow(msOut, {"0"})
        SubWriteColumns(msOut, lstNames.ToArray(), lstChars.ToArray())
        SubWriteColumns(msOut, {"colid", "name", "tds_collation", "collation_name"}, Nothing)
        For intCol As Integer = 0 To lstNames.Count - 1
            ' tds_collation and collation_name are NULL for every column, where SQL Server reports
            ' each character column's collation.
            SubWriteRow(msOut, {intCol + 1, lstNames(intCol), Nothing, Nothing})
        Next
        Dim arrDone() As Byte = FnDone(-1, 0)
        msOut.Write(arrDone, 0, arrDone.Length)
        Return msOut.ToArray()
    End Function

    ''' <summary>The bulk rows after insert bulk: COLMETADATA, ROW tokens, DONE; each row is inserted.</summary>
    Private Function FnBulkLoad(ByVal strTable As String, ByVal arrMsg() As Byte) As Byte()
        If strTable Is Nothing Then Throw New InvalidOperationException("Bulk rows came without insert bulk.")
        Dim intPos As Integer = 0
        Dim lstNames As New List(Of String)
        Dim lngRows As Long = 0
        SyncLock cnSqlite
            Dim cmd As SqliteCommand = Nothing
            Do While intPos < arrMsg.Length
                Dim intToken As Byte = arrMsg(intPos)
                intPos += 1
                If intToken = &H81 Then
                    Dim intCols As Integer = BitConverter.ToUInt16(arrMsg, intPos)
                    intPos += 2
                    For intCol As Integer = 1 To intCols
                        intPos += 6
                        If arrMsg(intPos) <> &HE7 Then Throw New NotSupportedException("The stand-in takes bulk columns of type NVARCHAR only.")
                        intPos += 8
                        lstNames.Add(Encoding.Unicode.GetString(arrMsg, intPos + 1, 2 * arrMsg(intPos)))
                        intPos += 1 + 2 * arrMsg(intPos)
                    Next
                    cmd = New SqliteCommand("INSERT INTO " & strTable & " (" & String.Join(", ", lstNames.Select(Function(n) """" & n & """")) & ") VALUES (" & String.Join(", ", lstNames.Select(Function(n, i) "@c" & i)) & ")", cnSqlite)
                ElseIf intToken = &HD1 Then
                    cmd.Parameters.Clear()
                    For intCol As Integer = 0 To lstNames.Count - 1
                        cmd.Parameters.AddWithValue("@c" & intCol, If(FnReadValue(arrMsg, intPos, &HE7, 0), DBNull.Value))
                    Next
                    cmd.ExecuteNonQuery()
                    lngRows += 1
                ElseIf intToken = &HFD Then
                    Exit Do
                Else
                    Throw New NotSupportedException("The stand-in does not take bulk token " & intToken & ".")
                End If
            Loop
        End SyncLock
        Return FnDone(lngRows, 0)
    End Function

    ''' <summary>
    ''' An RPC: sp_executesql (procedure id 10) with its statement, declarations and values. Other
    ''' procedures are not taken.
    ''' </summary>
    Private Function FnRpc(ByVal arrMsg() As Byte) As Byte()
        Dim intPos As Integer = FnSkipHeaders(arrMsg)
        Dim intNameLen As Integer = BitConverter.ToUInt16(arrMsg, intPos)
        If intNameLen <> &HFFFF OrElse BitConverter.ToUInt16(arrMsg, intPos + 2) <> 10 Then Throw New NotSupportedException("The stand-in takes only sp_executesql as an RPC.")
        intPos += 6
        Dim lstParams As New List(Of KeyValuePair(Of String, Object))
        While intPos < arrMsg.Length
            Dim strName As String = Encoding.Unicode.GetString(arrMsg, intPos + 1, 2 * arrMsg(intPos))
            intPos += 2 + 2 * arrMsg(intPos)
            Dim intType As Byte = arrMsg(intPos)
            Dim intMax As Integer
            If intType = &HE7 Then
                intMax = BitConverter.ToUInt16(arrMsg, intPos + 1)
                intPos += 8
            ElseIf intType = &H26 Then
                intMax = arrMsg(intPos + 1)
                intPos += 2
            Else
                Throw New NotSupportedException("The stand-in takes NVARCHAR and INT parameters only, not type " & intType & ".")
            End If
            lstParams.Add(New KeyValuePair(Of String, Object)(strName, FnReadValue(arrMsg, intPos, intType, intMax)))
        End While
        ' The statement, the declarations, then the values under their names.
        Return FnAnswer(CStr(lstParams(0).Value), lstParams.Skip(2).ToList())
    End Function

    ''' <summary>One NVARCHAR (plain or PLP) or INTN value at intPos; Nothing for NULL.</summary>
    Private Function FnReadValue(ByVal arrMsg() As Byte, ByRef intPos As Integer, ByVal intType As Integer, ByVal intMax As Integer) As Object
        If intType = &H26 Then
            Dim intLen As Integer = arrMsg(intPos)
            intPos += 1 + intLen
            Select Case intLen
                Case 0 : Return Nothing
                Case 1 : Return CLng(arrMsg(intPos - 1))
                Case 2 : Return CLng(BitConverter.ToInt16(arrMsg, intPos - 2))
                Case 4 : Return CLng(BitConverter.ToInt32(arrMsg, intPos - 4))
                Case Else : Return BitConverter.ToInt64(arrMsg, intPos - 8)
            End Select
        End If
        If intMax = &HFFFF Then
            Dim lngTotal As ULong = BitConverter.ToUInt64(arrMsg, intPos)
            intPos += 8
            If lngTotal = ULong.MaxValue Then Return Nothing
            Dim msText As New IO.MemoryStream
            Do
                Dim intChunk As Integer = BitConverter.ToInt32(arrMsg, intPos)
                msText.Write(arrMsg, intPos + 4, intChunk)
                intPos += 4 + intChunk
                If intChunk = 0 Then Exit Do
            Loop
            Return Encoding.Unicode.GetString(msText.ToArray())
        End If
        Dim intBytes As Integer = BitConverter.ToUInt16(arrMsg, intPos)
        intPos += 2
        If intBytes = &HFFFF Then Return Nothing
        intPos += intBytes
        Return Encoding.Unicode.GetString(arrMsg, intPos - intBytes, intBytes)
    End Function
End Class
