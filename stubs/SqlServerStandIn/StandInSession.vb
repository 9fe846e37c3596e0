' A stand-in for SQL Server for the tests and the example, not a server: one connection, answered in
' the part of the TDS protocol that Mono's SqlClient uses, each statement run on the SQLite database
' of the settings (CalnoRixRegReader.getConnString("SQLite", "")).
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports CalnoRix.Utilities

''' <summary>
''' One connection to the stand-in for SQL Server: reads the client's TDS messages and answers them.
''' </summary>
Friend Class StandInSession
    ' SQL_Latin1_General_CP1_CI_AS, sent at login and with each text column.
    Private Shared ReadOnly mbytCollation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    ' Pre-login answer: version 11.0.2100, encryption not supported, no instance, no MARS.
    Private Shared ReadOnly mbytPreLogin() As Byte = {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 11, 0, 8, &H34, 0, 0, 2, 0, 0}

    Private ReadOnly mobjClient As TcpClient
    Private ReadOnly mobjStream As NetworkStream
    Private mobjDatabase As SQLiteConnection

    ''' <summary>
    ''' A session on a connection just taken.
    ''' </summary>
    Friend Sub New(ByVal objClient As TcpClient)
        mobjClient = objClient
        mobjStream = objClient.GetStream()
    End Sub

    ''' <summary>
    ''' Answers the client's messages until it closes the connection; a failed one is answered
    ''' with an error token, which SqlClient raises as SqlException.
    ''' </summary>
    Friend Sub Run()
        Try
            Dim intType As Integer
            Dim bytMessage() As Byte = readMessage(intType)
            Do While bytMessage IsNot Nothing
                Dim objOut As New BinaryWriter(New MemoryStream)
                Try
                    Select Case intType
                        Case &H12
                            objOut.Write(mbytPreLogin)
                        Case &H10
                            login(objOut, bytMessage)
                        Case 1
                            Dim intHeaders As Integer = BitConverter.ToInt32(bytMessage, 0)
                            execute(objOut, Encoding.Unicode.GetString(bytMessage, intHeaders, bytMessage.Length - intHeaders), New List(Of String), New List(Of Object), False)
                        Case 3
                            rpc(objOut, bytMessage)
                        Case 6
                            ' Attention: the statement was answered in full already; acknowledge it.
                            writeDone(objOut, &HFD, &H20, 0, 0)
                        Case Else
                            Throw New NotSupportedException("The stand-in does not take messages of type " & intType & ".")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    objOut = New BinaryWriter(New MemoryStream)
                    writeError(objOut, ex.Message)
                    writeDone(objOut, &HFD, 2, 0, 0)
                End Try
                send(CType(objOut.BaseStream, MemoryStream).ToArray())
                bytMessage = readMessage(intType)
            Loop
        Catch ex As IOException
            ' The client went away.
        Finally
            If mobjDatabase IsNot Nothing Then mobjDatabase.Dispose()
            mobjClient.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the packets of one message and returns their data, or Nothing when the client closed.
    ''' </summary>
    Private Function readMessage(ByRef intType As Integer) As Byte()
        Dim objMessage As New MemoryStream
        Dim bytHeader(7) As Byte
        Do
            If Not readFully(bytHeader) Then Return Nothing
            intType = bytHeader(0)
            Dim bytData(bytHeader(2) * 256 + bytHeader(3) - 9) As Byte
            If Not readFully(bytData) Then Return Nothing
            objMessage.Write(bytData, 0, bytData.Length)
        Loop Until (bytHeader(1) And 1) = 1
        Return objMessage.ToArray()
    End Function

    ''' <summary>
    ''' Fills the buffer from the connection; False when it closed first.
    ''' </summary>
    Private Function readFully(ByVal bytBuffer() As Byte) As Boolean
        Dim intRead As Integer = 0
        Do While intRead < bytBuffer.Length
            Dim intCount As Integer = mobjStream.Read(bytBuffer, intRead, bytBuffer.Length - intRead)
            If intCount = 0 Then Return False
            intRead += intCount
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Sends an answer as tabular-result packets of at most 4096 bytes.
    ''' </summary>
    Private Sub send(ByVal bytData() As Byte)
        Dim intOffset As Integer = 0
        Dim intPacket As Integer = 1
        Do
            Dim intSize As Integer = Math.Min(4088, bytData.Length - intOffset)
            Dim bytPacket(intSize + 7) As Byte
            bytPacket(0) = 4
            bytPacket(1) = CByte(If(intOffset + intSize = bytData.Length, 1, 0))
            bytPacket(2) = CByte((intSize + 8) >> 8)
            bytPacket(3) = CByte((intSize + 8) And &HFF)
            bytPacket(5) = 51
            bytPacket(6) = CByte(intPacket And &HFF)
            Array.Copy(bytData, intOffset, bytPacket, 8, intSize)
            mobjStream.Write(bytPacket, 0, bytPacket.Length)
            intOffset += intSize
            intPacket += 1
        Loop While intOffset < bytData.Length
    End Sub

    ''' <summary>
    ''' Takes any login: opens the SQLite database and answers with the database, collation and
    ''' packet size the client asked for, and the TDS version it asked for.
    ''' </summary>
    Private Sub login(ByVal objOut As BinaryWriter, ByVal bytLogin() As Byte)
        mobjDatabase = New SQLiteConnection(CalnoRixRegReader.getConnString("SQLite", ""))
        mobjDatabase.Open()
        Dim intDatabase As Integer = BitConverter.ToUInt16(bytLogin, 70)
        writeEnvChange(objOut, 1, Encoding.Unicode.GetBytes(Encoding.Unicode.GetString(bytLogin, BitConverter.ToUInt16(bytLogin, 68), intDatabase * 2)), intDatabase)
        writeEnvChange(objOut, 7, mbytCollation, 5)
        Dim strPacketSize As String = BitConverter.ToInt32(bytLogin, 8).ToString()
        writeEnvChange(objOut, 4, Encoding.Unicode.GetBytes(strPacketSize), strPacketSize.Length)
        Dim bytName() As Byte = Encoding.Unicode.GetBytes("StandIn")
        objOut.Write(CByte(&HAD))
        objOut.Write(CShort(10 + bytName.Length))
        objOut.Write(CByte(1))
        objOut.Write(New Byte() {bytLogin(7), bytLogin(6), bytLogin(5), bytLogin(4)})
        objOut.Write(CByte(bytName.Length \ 2))
        objOut.Write(bytName)
        objOut.Write(New Byte() {11, 0, 8, &H34})
        writeDone(objOut, &HFD, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Runs an sp_executesql call: its statement, its parameter list (unused) and its parameters.
    ''' </summary>
    Private Sub rpc(ByVal objOut As BinaryWriter, ByVal bytRpc() As Byte)
        Dim intPos As Integer = BitConverter.ToInt32(bytRpc, 0)
        Dim intNameLength As Integer = BitConverter.ToUInt16(bytRpc, intPos)
        Dim strProcedure As String = "10"
        If intNameLength = &HFFFF Then
            strProcedure = BitConverter.ToUInt16(bytRpc, intPos + 2).ToString()
            intPos += 4
        Else
            strProcedure = Encoding.Unicode.GetString(bytRpc, intPos + 2, intNameLength * 2)
            intPos += 2 + intNameLength * 2
        End If
        If strProcedure <> "10" AndAlso strProcedure.ToLowerInvariant() <> "sp_executesql" Then
            Throw New NotSupportedException("The stand-in runs no procedure but sp_executesql, not " & strProcedure & ".")
        End If
        intPos += 2
        Dim lstNames As New List(Of String)
        Dim lstValues As New List(Of Object)
        Do While intPos < bytRpc.Length
            intNameLength = bytRpc(intPos)
            lstNames.Add(Encoding.Unicode.GetString(bytRpc, intPos + 1, intNameLength * 2))
            intPos += 2 + intNameLength * 2
            lstValues.Add(readValue(bytRpc, intPos))
        Loop
        Dim strSQL As String = CStr(lstValues(0))
        lstNames.RemoveRange(0, 2)
        lstValues.RemoveRange(0, 2)
        execute(objOut, strSQL, lstNames, lstValues, True)
    End Sub

    ''' <summary>
    ''' Reads one RPC parameter's type and value.
    ''' </summary>
    Private Shared Function readValue(ByVal bytData() As Byte, ByRef intPos As Integer) As Object
        Dim intType As Integer = bytData(intPos)
        Dim intLength As Integer
        Select Case intType
            Case &HE7, &HEF
                ' NVARCHAR, NCHAR (with a collation)
                Dim intMax As Integer = BitConverter.ToUInt16(bytData, intPos + 1)
                intPos += 8
                Dim objValue As New MemoryStream
                If intMax = &HFFFF Then
                    If BitConverter.ToInt64(bytData, intPos) = -1 Then intPos += 8 : Return DBNull.Value
                    intPos += 8
                    intLength = BitConverter.ToInt32(bytData, intPos)
                    Do While intLength > 0
                        objValue.Write(bytData, intPos + 4, intLength)
                        intPos += 4 + intLength
                        intLength = BitConverter.ToInt32(bytData, intPos)
                    Loop
                    intPos += 4
                Else
                    intLength = BitConverter.ToUInt16(bytData, intPos)
                    intPos += 2
                    If intLength = &HFFFF Then Return DBNull.Value
                    objValue.Write(bytData, intPos, intLength)
                    intPos += intLength
                End If
                Return Encoding.Unicode.GetString(objValue.ToArray())
            Case &H26, &H68, &H6D, &H6F, &H6A, &H6C
                ' INTN, BITN, FLTN, DATETIMN, DECIMALN, NUMERICN: a byte of length
                Dim intScale As Integer = 0
                If intType = &H6A OrElse intType = &H6C Then
                    intScale = bytData(intPos + 3)
                    intPos += 2
                End If
                intLength = bytData(intPos + 2)
                intPos += 3 + intLength
                If intLength = 0 Then Return DBNull.Value
                Dim intStart As Integer = intPos - intLength
                Select Case intType
                    Case &H6A, &H6C
                        Return New Decimal(BitConverter.ToInt32(bytData, intStart + 1), BitConverter.ToInt32(bytData, intStart + 5), BitConverter.ToInt32(bytData, intStart + 9), bytData(intStart) = 0, CByte(intScale))
                    Case &H68
                        Return bytData(intStart) <> 0
                    Case &H6D
                        If intLength = 4 Then Return BitConverter.ToSingle(bytData, intStart)
                        Return BitConverter.ToDouble(bytData, intStart)
                    Case &H6F
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(bytData, intStart)).AddMilliseconds(Math.Floor(BitConverter.ToUInt32(bytData, intStart + 4) / 0.3 + 0.5))
                End Select
                Select Case intLength
                    Case 1 : Return bytData(intStart)
                    Case 2 : Return BitConverter.ToInt16(bytData, intStart)
                    Case 4 : Return BitConverter.ToInt32(bytData, intStart)
                End Select
                Return BitConverter.ToInt64(bytData, intStart)
        End Select
        Throw New NotSupportedException("The stand-in does not take parameters of TDS type " & intType & ".")
    End Function

    ''' <summary>
    ''' The statement as SQLite takes it: SqlClient's own SET options (SET FMTONLY ON;) dropped, and
    ''' SELECT TOP n ... made SELECT ... LIMIT n.
    ''' </summary>
    Private Shared Function translate(ByVal strSQL As String) As String
        strSQL = Regex.Replace(strSQL, "(?<=^|;)\s*SET\s+\w+(\s*,\s*\w+)*\s+(ON|OFF)\s*(;|$)", "", RegexOptions.IgnoreCase).Trim()
        Return Regex.Replace(strSQL, "^SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+(.*?)\s*;?$", "SELECT $2 LIMIT $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    ''' <summary>
    ''' Runs a statement on SQLite and writes its result sets, or the rows it changed.
    ''' </summary>
    Private Sub execute(ByVal objOut As BinaryWriter, ByVal strSQL As String, ByVal lstNames As List(Of String), ByVal lstValues As List(Of Object), ByVal blnRpc As Boolean)
        Dim intDone As Integer = If(blnRpc, &HFF, &HFD)
        strSQL = translate(strSQL)
        If strSQL <> "" Then
            Using objCommand As New SQLiteCommand(strSQL, mobjDatabase)
                For intIndex As Integer = 0 To lstNames.Count - 1
                    objCommand.Parameters.AddWithValue(lstNames(intIndex), lstValues(intIndex))
                Next
                Using objReader As SQLiteDataReader = objCommand.ExecuteReader()
                    Dim blnRows As Boolean = False
                    Do
                        If objReader.FieldCount > 0 Then
                            writeRows(objOut, objReader, intDone)
                            blnRows = True
                        End If
                    Loop While objReader.NextResult()
                    If Not blnRows AndAlso objReader.RecordsAffected >= 0 Then writeDone(objOut, intDone, &H11, &HC3, objReader.RecordsAffected)
                End Using
            End Using
        End If
        writeDone(objOut, If(blnRpc, &HFE, &HFD), 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Writes one result set: column metadata, rows and a done token with the row count. Text
    ''' columns go as NVARCHAR(MAX), dates as DATETIME, decimals as DECIMAL(38, the largest scale
    ''' of the values), whole numbers as BIGINT and reals as FLOAT.
    ''' </summary>
    Private Shared Sub writeRows(ByVal objOut As BinaryWriter, ByVal objReader As SQLiteDataReader, ByVal intDone As Integer)
        Dim intCount As Integer = objReader.FieldCount
        Dim lstRows As New List(Of Object())
        Do While objReader.Read()
            Dim objRow(intCount - 1) As Object
            objReader.GetValues(objRow)
            lstRows.Add(objRow)
        Loop
        Dim intKinds(intCount - 1) As Integer
        Dim intScales(intCount - 1) As Integer
        objOut.Write(CByte(&H81))
        objOut.Write(CShort(intCount))
        For intColumn As Integer = 0 To intCount - 1
            Dim objType As Type = objReader.GetFieldType(intColumn)
            For Each objRow As Object() In lstRows
                If objType Is GetType(Object) AndAlso Not IsDBNull(objRow(intColumn)) Then objType = objRow(intColumn).GetType()
                If objType Is GetType(Decimal) AndAlso Not IsDBNull(objRow(intColumn)) Then
                    intScales(intColumn) = Math.Max(intScales(intColumn), (Decimal.GetBits(Convert.ToDecimal(objRow(intColumn), CultureInfo.InvariantCulture))(3) >> 16) And &HFF)
                End If
            Next
            objOut.Write(0I)
            objOut.Write(CShort(9))
            Select Case Type.GetTypeCode(objType)
                Case TypeCode.DateTime
                    intKinds(intColumn) = &H6F
                    objOut.Write(New Byte() {&H6F, 8})
                Case TypeCode.Decimal
                    intKinds(intColumn) = &H6A
                    objOut.Write(New Byte() {&H6A, 17, 38, CByte(intScales(intColumn))})
                Case TypeCode.Boolean, TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64
                    intKinds(intColumn) = &H26
                    objOut.Write(New Byte() {&H26, 8})
                Case TypeCode.Single, TypeCode.Double
                    intKinds(intColumn) = &H6D
                    objOut.Write(New Byte() {&H6D, 8})
                Case Else
                    intKinds(intColumn) = &HE7
                    objOut.Write(New Byte() {&HE7, &HFF, &HFF})
                    objOut.Write(mbytCollation)
            End Select
            objOut.Write(CByte(objReader.GetName(intColumn).Length))
            objOut.Write(Encoding.Unicode.GetBytes(objReader.GetName(intColumn)))
        Next
        For Each objRow As Object() In lstRows
            objOut.Write(CByte(&HD1))
            For intColumn As Integer = 0 To intCount - 1
                writeValue(objOut, intKinds(intColumn), intScales(intColumn), objRow(intColumn))
            Next
        Next
        writeDone(objOut, intDone, &H11, &HC1, lstRows.Count)
    End Sub

    ''' <summary>
    ''' Writes one value of a row in the TDS type of its column.
    ''' </summary>
    Private Shared Sub writeValue(ByVal objOut As BinaryWriter, ByVal intKind As Integer, ByVal intScale As Integer, ByVal objValue As Object)
        If IsDBNull(objValue) OrElse objValue Is Nothing Then
            If intKind = &HE7 Then objOut.Write(-1L) Else objOut.Write(CByte(0))
            Return
        End If
        Select Case intKind
            Case &H6F
                Dim dteValue As Date = Convert.ToDateTime(objValue, CultureInfo.InvariantCulture)
                objOut.Write(CByte(8))
                objOut.Write(CInt((dteValue.Date - New Date(1900, 1, 1)).TotalDays))
                objOut.Write(CInt(Math.Round(dteValue.TimeOfDay.TotalMilliseconds * 0.3)))
            Case &H6A
                Dim intBits() As Integer = Decimal.GetBits(Convert.ToDecimal(objValue, CultureInfo.InvariantCulture) + New Decimal(0, 0, 0, False, CByte(intScale)))
                objOut.Write(CByte(17))
                objOut.Write(CByte(If(intBits(3) < 0, 0, 1)))
                objOut.Write(intBits(0))
                objOut.Write(intBits(1))
                objOut.Write(intBits(2))
                objOut.Write(0I)
            Case &H26
                objOut.Write(CByte(8))
                objOut.Write(Convert.ToInt64(objValue, CultureInfo.InvariantCulture))
            Case &H6D
                objOut.Write(CByte(8))
                objOut.Write(Convert.ToDouble(objValue, CultureInfo.InvariantCulture))
            Case Else
                Dim bytText() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(objValue, CultureInfo.InvariantCulture))
                objOut.Write(CLng(bytText.Length))
                If bytText.Length > 0 Then
                    objOut.Write(bytText.Length)
                    objOut.Write(bytText)
                End If
                objOut.Write(0I)
        End Select
    End Sub

    ''' <summary>
    ''' Writes an ENVCHANGE token with a new value (its length in characters or bytes) and no old one.
    ''' </summary>
    Private Shared Sub writeEnvChange(ByVal objOut As BinaryWriter, ByVal intType As Integer, ByVal bytNew() As Byte, ByVal intNewLength As Integer)
        objOut.Write(CByte(&HE3))
        objOut.Write(CShort(bytNew.Length + 3))
        objOut.Write(CByte(intType))
        objOut.Write(CByte(intNewLength))
        objOut.Write(bytNew)
        objOut.Write(CByte(0))
    End Sub

    ''' <summary>
    ''' Writes a DONE, DONEPROC or DONEINPROC token.
    ''' </summary>
    Private Shared Sub writeDone(ByVal objOut As BinaryWriter, ByVal intToken As Integer, ByVal intStatus As Integer, ByVal intCommand As Integer, ByVal lngCount As Long)
        objOut.Write(CByte(intToken))
        objOut.Write(CShort(intStatus))
        objOut.Write(CShort(intCommand))
        objOut.Write(lngCount)
    End Sub

    ''' <summary>
    ''' Writes an ERROR token of severity 16 with the message.
    ''' </summary>
    Private Shared Sub writeError(ByVal objOut As BinaryWriter, ByVal strMessage As String)
        Dim bytText() As Byte = Encoding.Unicode.GetBytes(strMessage)
        Dim bytServer() As Byte = Encoding.Unicode.GetBytes("StandIn")
        objOut.Write(CByte(&HAA))
        objOut.Write(CShort(14 + bytText.Length + bytServer.Length))
        objOut.Write(50000)
        objOut.Write(CByte(1))
        objOut.Write(CByte(16))
        objOut.Write(CShort(strMessage.Length))
        objOut.Write(bytText)
        objOut.Write(CByte(bytServer.Length \ 2))
        objOut.Write(bytServer)
        objOut.Write(CByte(0))
        objOut.Write(1)
    End Sub
End Class
