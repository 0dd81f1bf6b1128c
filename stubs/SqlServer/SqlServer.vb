' SQL Server stand-in: listens on 127.0.0.1:1433 and speaks the part of TDS 7.4 that SqlClient uses
' (PRELOGIN without encryption, LOGIN7 whose Kerberos token is accepted unchecked, SQL batches). SQLite
' does the work: one file a database in the data folder given as the first argument, master.db keeping
' sysdatabases. Beside plain SQL it knows only the T-SQL that the installer and its scripts send:
' master..sysdatabases, CREATE DATABASE, USE, IF [NOT] EXISTS (...) statement and sysobjects.
Module SqlServer

    ''' <summary>
    ''' Only LOGINACK and DONE answer a login, and only DONE answers USE; SQL Server also sends
    ''' ENVCHANGE tokens on login and on a change of database, for example for the current database
    ''' and the packet size.
    ''' </summary>
    Public DataFolder As String

    Sub Main(ByVal args() As String)
        DataFolder = args(0)
        Directory.CreateDirectory(DataFolder)
        Using master As SqliteConnection = Session.Open("master")
            Session.Command(master, "CREATE TABLE IF NOT EXISTS sysdatabases (name TEXT PRIMARY KEY COLLATE NOCASE)").ExecuteNonQuery()
            Session.Command(master, "INSERT OR IGNORE INTO sysdatabases (name) VALUES (@name)", "master").ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client As New Session(listener.AcceptTcpClient())
            Call New Thread(AddressOf client.Run).Start()
        Loop
    End Sub
End Module

''' <summary>
''' One client connection: reads TDS messages and answers each with a tabular result message.
''' </summary>
Public Class Session

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private database As SqliteConnection

    Public Sub New(ByVal client As TcpClient)
        Me.client = client
        Me.stream = client.GetStream()
    End Sub

    Public Shared Function Open(ByVal name As String) As SqliteConnection
        Dim connection As New SqliteConnection("Data Source=" + Path.Combine(DataFolder, name + ".db"))
        connection.Open()
        Command(connection, "ATTACH DATABASE @name AS master", Path.Combine(DataFolder, "master.db")).ExecuteNonQuery()
        ' The view lists only tables, each with xtype and type 'U'; SQL Server's sysobjects also
        ' lists views, procedures, keys and other objects, each with its own xtype.
        Command(connection, "CREATE VIEW IF NOT EXISTS sysobjects AS SELECT name, 'U' AS xtype, 'U' AS type FROM sqlite_master WHERE type = 'table'").ExecuteNonQuery()
        Return connection
    End Function

    Public Shared Function Command(ByVal connection As SqliteConnection, ByVal sql As String, Optional ByVal name As String = Nothing) As SqliteCommand
        Dim sqlCommand As New SqliteCommand(sql, connection)
        If name IsNot Nothing Then sqlCommand.Parameters.AddWithValue("@name", name)
        Return sqlCommand
    End Function

    Public Sub Run()
        Try
            database = Open("master")
            Do
                Dim type As Integer
                Dim message() As Byte = Receive(type)
                Dim reply As New BinaryWriter(New MemoryStream)
                Select Case type
                    Case &H12
                        ' PRELOGIN: VERSION 15.0 and ENCRYPTION not supported.
                        reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                    Case &H10
                        reply.Write(CByte(&HAD))
                        reply.Write(CShort(10 + 2 * "SQL Server".Length))
                        reply.Write(New Byte() {1, &H74, 0, 0, 4})
                        WriteName(reply, "SQL Server")
                        reply.Write(New Byte() {15, 0, 7, &HD0})
                        WriteDone(reply, 0, 0)
                    Case &H1
                        ' SQL batch: ALL_HEADERS, whose first four bytes give its length, then the text.
                        Dim skip As Integer = BitConverter.ToInt32(message, 0)
                        Batch(Encoding.Unicode.GetString(message, skip, message.Length - skip).Trim(), reply)
                    Case Else
                        WriteDone(reply, 0, 0)
                End Select
                Send(CType(reply.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As IOException
        Finally
            client.Close()
            If database IsNot Nothing Then database.Close()
        End Try
    End Sub

    Private Function Receive(ByRef type As Integer) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            ReadFully(header)
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            ReadFully(data)
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Sub ReadFully(ByVal buffer() As Byte)
        Dim done As Integer = 0
        While done < buffer.Length
            Dim count As Integer = stream.Read(buffer, done, buffer.Length - done)
            If count = 0 Then Throw New EndOfStreamException()
            done += count
        End While
    End Sub

    ''' <summary>
    ''' Sends a tabular result (type 4) in packets of at most 4096 bytes.
    ''' </summary>
    Private Sub Send(ByVal message() As Byte)
        Dim offset As Integer = 0
        Dim packet As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, message.Length - offset)
            Dim last As Boolean = offset + size = message.Length
            stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte((size + 8) \ 256), CByte((size + 8) Mod 256), 0, 0, packet, 0}, 0, 8)
            stream.Write(message, offset, size)
            offset += size
            packet = CByte((packet + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

    Private Sub Batch(ByVal sql As String, ByVal reply As BinaryWriter)
        Try
            Try
                Statement(Regex.Replace(sql, "(\w+)\.\.", "$1."), reply)
            Catch ex As SqliteException
                ' SQLite's message, on its last line, becomes SQL Server's error where one fits.
                Dim text As String = ex.Message.Split(ControlChars.Lf).Last()
                For Each known() As String In {New String() {"no such table: (?:\w+\.)?(\S+)", "208", "Invalid object name '$1'."},
                                               New String() {"no such column: (\S+)", "207", "Invalid column name '$1'."},
                                               New String() {"table (\S+) already exists", "2714", "There is already an object named '$1' in the database."},
                                               New String() {"near ""(.*)"": syntax error", "102", "Incorrect syntax near '$1'."}}
                    Dim match As Match = Regex.Match(text, known(0))
                    If match.Success Then Throw New ServerError(CInt(known(1)), match.Result(known(2)))
                Next
                ' An SQLite error that none of the patterns above matches goes back as number
                ' 50000 with SQLite's own text, where SQL Server would send its own number and
                ' message for the same fault.
                Throw New ServerError(50000, text)
            End Try
        Catch ex As ServerError
            ' ERROR: number, state 1, class 16, message, server, procedure, line.
            Dim token As New BinaryWriter(New MemoryStream)
            token.Write(ex.Number)
            ' Every error is sent with state 1 and class 16, while SQL Server sets both per error;
            ' its syntax error 102, for one, comes with class 15.
            token.Write(New Byte() {1, 16})
            token.Write(CShort(ex.Message.Length))
            token.Write(Encoding.Unicode.GetBytes(ex.Message))
            WriteName(token, Environment.MachineName)
            WriteName(token, "")
            ' The line number is always 1, whereas SQL Server reports the line of the batch where
            ' the error arose.
            token.Write(1)
            reply.Write(CByte(&HAA))
            reply.Write(CShort(token.BaseStream.Length))
            reply.Write(CType(token.BaseStream, MemoryStream).ToArray())
            WriteDone(reply, 2, 0)
        End Try
    End Sub

    Private Sub Statement(ByVal sql As String, ByVal reply As BinaryWriter)
        Dim match As Match = Regex.Match(sql, "^USE\s+\[?(\w+)\]?\s*;?$", RegexOptions.IgnoreCase)
        If match.Success Then
            Dim name As String = match.Groups(1).Value
            If Not Exists(name) Then Throw New ServerError(911, "Database '" + name + "' does not exist. Make sure that the name is entered correctly.")
            database.Close()
            database = Open(name)
            WriteDone(reply, 0, 0)
            Return
        End If

        match = Regex.Match(sql, "^CREATE\s+DATABASE\s+\[?(\w+)\]?\s*;?$", RegexOptions.IgnoreCase)
        If match.Success Then
            Dim name As String = match.Groups(1).Value
            If Exists(name) Then Throw New ServerError(1801, "Database '" + name + "' already exists. Choose a different database name.")
            Command(database, "INSERT INTO master.sysdatabases (name) VALUES (@name)", name).ExecuteNonQuery()
            Open(name).Close()
            WriteDone(reply, 0, 0)
            Return
        End If

        ' IF [NOT] EXISTS (query) statement: the query in balanced parentheses, then the statement.
        match = Regex.Match(sql, "^IF\s+(NOT\s+)?EXISTS\s*\(((?>[^()]+|\((?<d>)|\)(?<-d>))*)\)\s*(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If match.Success Then
            Dim found As Boolean
            Using reader As SqliteDataReader = Command(database, match.Groups(2).Value).ExecuteReader()
                found = reader.Read()
            End Using
            If found <> match.Groups(1).Success Then
                Statement(match.Groups(3).Value, reply)
            Else
                WriteDone(reply, 0, 0)
            End If
            Return
        End If

        Using reader As SqliteDataReader = Command(database, sql).ExecuteReader()
            Do
                If reader.FieldCount > 0 Then WriteRows(reader, reply)
            Loop While reader.NextResult()
            WriteDone(reply, If(reader.RecordsAffected >= 0, &H10, 0), Math.Max(reader.RecordsAffected, 0))
        End Using
    End Sub

    Private Function Exists(ByVal name As String) As Boolean
        Return Command(database, "SELECT name FROM master.sysdatabases WHERE name = @name", name).ExecuteScalar() IsNot Nothing
    End Function

    ''' <summary>
    ''' COLMETADATA, then a ROW a row: a column whose values are all whole numbers is sent as bigint,
    ''' any other as nvarchar(4000).
    ''' </summary>
    Private Sub WriteRows(ByVal reader As SqliteDataReader, ByVal reply As BinaryWriter)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim numbers(reader.FieldCount - 1) As Boolean
        reply.Write(CByte(&H81))
        reply.Write(CShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim column As Integer = i
            ' Integer columns are sent as bigint, so a SELECT COUNT(*) arrives here as a Long,
            ' while SQL Server sends COUNT(*) as int.
            numbers(i) = rows.All(Function(row) TypeOf row(column) Is Long OrElse TypeOf row(column) Is DBNull)
            reply.Write(0)
            reply.Write(CShort(1))
            reply.Write(If(numbers(i), New Byte() {&H26, 8}, New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}))
            WriteName(reply, reader.GetName(i))
        Next
        For Each row As Object() In rows
            reply.Write(CByte(&HD1))
            For i As Integer = 0 To row.Length - 1
                If TypeOf row(i) Is DBNull Then
                    reply.Write(If(numbers(i), New Byte() {0}, New Byte() {&HFF, &HFF}))
                ElseIf numbers(i) Then
                    reply.Write(CByte(8))
                    reply.Write(CLng(row(i)))
                Else
                    Dim text() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(row(i), Globalization.CultureInfo.InvariantCulture))
                    reply.Write(CShort(text.Length))
                    reply.Write(text)
                End If
            Next
        Next
        WriteDone(reply, &H11, rows.Count)
    End Sub

    Private Shared Sub WriteName(ByVal writer As BinaryWriter, ByVal name As String)
        writer.Write(CByte(name.Length))
        writer.Write(Encoding.Unicode.GetBytes(name))
    End Sub

    Private Shared Sub WriteDone(ByVal writer As BinaryWriter, ByVal status As Short, ByVal count As Long)
        writer.Write(CByte(&HFD))
        writer.Write(status)
        writer.Write(CShort(0))
        writer.Write(count)
    End Sub
End Class

Public Class ServerError
    Inherits Exception

    Public ReadOnly Number As Integer

    Public Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class
