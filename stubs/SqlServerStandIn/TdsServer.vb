' A stand-in for SQL Server, not SQL Server. It speaks the part of TDS 7.4 that System.Data.SqlClient
' uses for plain SQL batches (PRELOGIN without encryption, LOGIN7 accepting any login, SQL batch,
' attention) and hands each batch's text, untranslated, to an SQLite database.
Public Class TdsServer
    Private Const ServerName As String = "SqlServerStandIn"
    Private ReadOnly listener As TcpListener
    Private ReadOnly connectionString As String

    ''' <summary>
    ''' Listens on 127.0.0.1 at port (0 takes a free one) over the SQLite file databaseFile, which
    ''' is made anew from the script file when one is given.
    ''' </summary>
    Public Sub New(port As Integer, databaseFile As String, Optional script As String = Nothing)
        connectionString = New SqliteConnectionStringBuilder With {.DataSource = databaseFile}.ToString()
        If script IsNot Nothing Then
            File.Delete(databaseFile)
            Using db As New SqliteConnection(connectionString), command = db.CreateCommand()
                db.Open()
                command.CommandText = File.ReadAllText(script)
                command.ExecuteNonQuery()
            End Using
        End If
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Task.Run(AddressOf Accept)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Async Function Accept() As Task
        Do
            Dim client = Await listener.AcceptTcpClientAsync()
            Dim session = Task.Run(Sub() Serve(client))
        Loop
    End Function

    Private Sub Serve(client As TcpClient)
        Try
            Using connection = client, stream = client.GetStream(), db As New SqliteConnection(connectionString)
                db.Open()
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Return
                    Select Case type
                        Case &H12 : Send(stream, PreloginAnswer)
                        Case &H10 : Send(stream, LoginAnswer())
                        Case &H1 : Send(stream, RunBatch(db, message))
                        Case &H6 : Send(stream, Tokens(Sub(w) WriteDone(w, &H20, 0, 0)))
                    End Select
                Loop
            End Using
        Catch ex As IOException
            ' The client went away.
        End Try
    End Sub

    ''' <summary>Reads the packets of one message; Nothing when the client has closed.</summary>
    Private Shared Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If stream.ReadAtLeast(header, 8, False) < 8 Then Return Nothing
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            If stream.ReadAtLeast(payload, payload.Length, False) < payload.Length Then Return Nothing
            message.Write(payload)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ''' <summary>Sends one answer in packets of at most 4096 bytes, the last marked end of message.</summary>
    Private Shared Sub Send(stream As Stream, payload As Byte())
        Dim offset = 0
        Dim packetId = 1
        Do
            Dim size = Math.Min(4088, payload.Length - offset)
            Dim last = offset + size = payload.Length
            stream.Write(New Byte() {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packetId And 255, 0})
            stream.Write(payload, offset, size)
            offset += size
            packetId += 1
        Loop Until offset = payload.Length
    End Sub

    ' Option table (token, offset, length), 0xFF, then VERSION 16.0, ENCRYPTION not supported,
    ' INSTOPT 0, THREADID empty, MARS off.
    Private Shared ReadOnly PreloginAnswer As Byte() = {
        0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
        16, 0, 0, 0, 0, 0, 2, 0, 0}

    ''' <summary>
    ''' Login is answered with LOGINACK and DONE alone; SQL Server also sends ENVCHANGE tokens, such
    ''' as database and packet size, and this stub sends none.
    ''' </summary>
    Private Shared Function LoginAnswer() As Byte()
        Return Tokens(Sub(w)
                          w.Write(CByte(&HAD))
                          w.Write(CUShort(1 + 4 + 1 + ServerName.Length * 2 + 4))
                          w.Write(New Byte() {1, &H74, 0, 0, 4})
                          WriteBVarChar(w, ServerName)
                          w.Write(New Byte() {16, 0, 0, 0})
                          WriteDone(w, 0, 0, 0)
                      End Sub)
    End Function

    ''' <summary>
    ''' Runs the batch's SQL text as SQLite reads it and answers every result set in order; an
    ''' SQLite error is answered as a TDS error.
    ''' </summary>
    Private Shared Function RunBatch(db As SqliteConnection, message As Byte()) As Byte()
        Dim headersLength = BitConverter.ToInt32(message, 0)
        Dim sql = Encoding.Unicode.GetString(message, headersLength, message.Length - headersLength)
        Try
            Return Tokens(Sub(w)
                              Using command = db.CreateCommand()
                                  command.CommandText = sql
                                  Using reader = command.ExecuteReader()
                                      Dim more = reader.FieldCount > 0
                                      If Not more Then WriteDone(w, &H10, 0, Math.Max(reader.RecordsAffected, 0))
                                      While more
                                          Dim kinds = WriteColumns(w, reader)
                                          Dim count = 0L
                                          While reader.Read()
                                              w.Write(CByte(&HD1))
                                              For i = 0 To kinds.Length - 1
                                                  WriteValue(w, kinds(i), reader.GetValue(i))
                                              Next
                                              count += 1
                                          End While
                                          more = reader.NextResult()
                                          WriteDone(w, If(more, &H11, &H10), &HC1, count)
                                      End While
                                  End Using
                              End Using
                          End Sub)
        Catch ex As SqliteException
            Return Tokens(Sub(w)
                              Dim text = Encoding.Unicode.GetBytes(ex.Message)
                              w.Write(CByte(&HAA))
                              w.Write(CUShort(4 + 1 + 1 + 2 + text.Length + 1 + ServerName.Length * 2 + 1 + 4))
                              ' Every SQLite error goes out as error number 50000 with state 1 and
                              ' class 16, whatever its cause; SQL Server gives each error its own
                              ' number, such as 208 for a missing object.
                              w.Write(50000)
                              w.Write(New Byte() {1, 16})
                              w.Write(CUShort(ex.Message.Length))
                              w.Write(text)
                              WriteBVarChar(w, ServerName)
                              w.Write(CByte(0))
                              w.Write(0)
                              WriteDone(w, 2, 0, 0)
                          End Sub)
        End Try
    End Function

    ''' <summary>
    ''' Writes COLMETADATA and gives each column's TDS type: from its declared type where SQLite
    ''' has one, else from the storage class of its first value.
    ''' </summary>
    Private Shared Function WriteColumns(w As BinaryWriter, reader As SqliteDataReader) As Byte()
        Dim kinds(reader.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(kinds.Length))
        For i = 0 To kinds.Length - 1
            Dim declared = reader.GetDataTypeName(i).ToLowerInvariant()
            ' All integer columns go out as 8-byte INTN, and decimal, numeric and money columns as
            ' 8-byte FLTN, so SqlClient reads Int64 and Double where SQL Server would give Int32
            ' for int and Decimal for decimal and money.
            kinds(i) = If(declared.Contains("uniqueidentifier"), &H24,
                       If(declared.StartsWith("bit"), &H68,
                       If(declared.Contains("date"), &H6F,
                       If(declared.Contains("int"), &H26,
                       If({"real", "float", "double", "decimal", "numeric", "money"}.Any(Function(n) declared.Contains(n)), &H6D, &HE7)))))
            w.Write(0UI)
            w.Write(CUShort(9))
            w.Write(kinds(i))
            If kinds(i) = &HE7 Then
                w.Write(CUShort(8000))
                w.Write(New Byte() {9, 4, &HD0, 0, &H34})
            Else
                w.Write(CByte(ValueSize(kinds(i))))
            End If
            WriteBVarChar(w, reader.GetName(i))
        Next
        Return kinds
    End Function

    Private Shared Function ValueSize(kind As Byte) As Integer
        Return If(kind = &H24, 16, If(kind = &H68, 1, 8))
    End Function

    Private Shared Sub WriteValue(w As BinaryWriter, kind As Byte, value As Object)
        Dim invariant = CultureInfo.InvariantCulture
        If kind = &HE7 Then
            If value Is DBNull.Value Then
                w.Write(UShort.MaxValue)
            Else
                Dim text = Encoding.Unicode.GetBytes(Convert.ToString(value, invariant))
                w.Write(CUShort(text.Length))
                w.Write(text)
            End If
            Return
        End If
        If value Is DBNull.Value Then
            w.Write(CByte(0))
            Return
        End If
        w.Write(CByte(ValueSize(kind)))
        Select Case kind
            Case &H24 : w.Write(If(TypeOf value Is Byte(), CType(value, Byte()), Guid.Parse(CStr(value)).ToByteArray()))
            Case &H68 : w.Write(Convert.ToBoolean(value, invariant))
            Case &H6F
                Dim at = Convert.ToDateTime(value, invariant)
                w.Write(CInt((at.Date - New Date(1900, 1, 1)).TotalDays))
                w.Write(CUInt(at.TimeOfDay.Ticks * 300 \ TimeSpan.TicksPerSecond))
            Case &H26 : w.Write(Convert.ToInt64(value, invariant))
            Case Else : w.Write(Convert.ToDouble(value, invariant))
        End Select
    End Sub

    Private Shared Sub WriteDone(w As BinaryWriter, status As Integer, command As Integer, count As Long)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    Private Shared Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Shared Function Tokens(write As Action(Of BinaryWriter)) As Byte()
        Using buffer As New MemoryStream(), w As New BinaryWriter(buffer)
            write(w)
            w.Flush()
            Return buffer.ToArray()
        End Using
    End Function
End Class
