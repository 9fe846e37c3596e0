' Looks up the user stored for a job and CR number pair, and posts one permit status as XML over
' HTTP while appending the exchange to a log file. Settings come from the registry reader: the
' database type and connection string for the lookup, and the endpoint, authorization value,
' on/off switch and data directory for the post. Exceptions that are caught never reach the
' caller. In those cases the lookup gives an empty string and the post gives False.
Partial Public Class NewTradeNetResponseXML

#Region "NEN164A Continuation"

    ''' <summary>
    ''' Returns User_ID of the first matching row. It returns an empty string when the database type
    ''' is neither SQLEXPRESS nor SQLite, when no row matches, or when a caught exception ends the
    ''' query.
    ''' </summary>
    Private Shared Function GetActualUserID(ByVal strJobNumber As String, _
                                       ByVal strCRNumber As String) As String

        Dim strUserID As String = String.Empty
        Dim dtTradeNetMessage As New DataSet
        Dim strDBType As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseType()

        ' The comparison is exact and case-sensitive, so any other value skips both branches and
        ' leaves the DataSet with no tables.
        Select Case strDBType
            Case "SQLEXPRESS"
                Dim strConnString As String = CalnoRix.Utilities.CalnoRixRegReader.getConnString(strDBType, "")
                Dim connApp As New SqlClient.SqlConnection(strConnString)
                Dim cmdTradeNetMessage As New SqlClient.SqlCommand
                Dim adapterTradeNetMessage As New SqlClient.SqlDataAdapter(cmdTradeNetMessage)

                ' Only SqlException is caught here, so any other exception type propagates to the
                ' caller after the Finally cleanup.
                Try
                    connApp.Open()

                    With cmdTradeNetMessage
                        .Connection = connApp
                        .CommandTimeout = 120
                        ' TOP 1 here and LIMIT 1 in the SQLite branch both return one row; with no
                        ' ORDER BY, the database decides which of several matches comes back.
                        .CommandText = "SELECT TOP 1 Job_Number,CR_Number,User_ID FROM TTEC_TED_TRADENET_MESSAGE WHERE Job_Number = @Job_Number AND CR_Number = @CR_Number"
                        .Parameters.AddWithValue("@Job_Number", strJobNumber)
                        .Parameters.AddWithValue("@CR_Number", strCRNumber)
                    End With
                    adapterTradeNetMessage.Fill(dtTradeNetMessage)
                Catch oSQLExcept As SqlClient.SqlException

                Finally
                    connApp.Close()
                    cmdTradeNetMessage.Dispose()
                    adapterTradeNetMessage.Dispose()
                End Try
            Case "SQLite"
                Dim strConnString As String = CalnoRix.Utilities.CalnoRixRegReader.getConnString(strDBType, "")
                Dim connApp As New SQLite.SQLiteConnection(strConnString)
                Dim cmdTradeNetMessage As New SQLite.SQLiteCommand
                Dim adapterTradeNetMessage As New SQLite.SQLiteDataAdapter(cmdTradeNetMessage)

                ' Unlike the SQL Server branch, this Try catches every exception, not only the
                ' provider's own.
                Try
                    connApp.Open()

                    With cmdTradeNetMessage
                        .Connection = connApp
                        .CommandTimeout = 120
                        .CommandText = "SELECT Job_Number,CR_Number,User_ID FROM TTEC_TED_TRADENET_MESSAGE WHERE Job_Number = @Job_Number AND CR_Number = @CR_Number LIMIT 1"
                        .Parameters.AddWithValue("@Job_Number", strJobNumber)
                        .Parameters.AddWithValue("@CR_Number", strCRNumber)
                    End With
                    adapterTradeNetMessage.Fill(dtTradeNetMessage)

                Catch oSQLExcept As SQLite.SQLiteException
                Catch oExcept As Exception
                Finally
                    connApp.Close()
                    cmdTradeNetMessage.Dispose()
                    adapterTradeNetMessage.Dispose()
                End Try
        End Select
        ' A DataSet with no table means no query ran or it failed, while a table with no rows
        ' means nothing matched. Convert.ToString turns a DBNull User_ID into an empty string.
        If (dtTradeNetMessage.Tables.Count > 0) Then
            If (dtTradeNetMessage.Tables(0).Rows.Count > 0) Then
                With dtTradeNetMessage.Tables(0).Rows(0)
                    strUserID = Convert.ToString(.Item("User_ID"))
                End With
            End If
        End If

        Return strUserID

    End Function


    ''' <summary>
    ''' Posts one permit status as XML to the Brilavia_UpdatePermitStatus link. Returns True only on
    ''' a 200 OK answer. Returns False when Brilavia_UpdatePermitStatusAPI is false, or when any
    ''' step throws, including a date that CDate cannot parse.
    ''' </summary>
    Private Shared Function UpdatetPermitStatus(ByVal PermitId As String, _
                                                ByVal StatusCode As String, _
                                                ByVal StatusDesc As String, _
                                                ByVal PermitNumber As String, _
                                                ByVal ApprovalDate As String, _
                                                ByVal ValidFrom As String, _
                                                ByVal ValidTo As String) As Boolean

        ' Starts False and only the 200 OK path sets it, so every early exit and swallowed
        ' exception returns False.
        Dim blnSuccess As Boolean
        Dim objStreamWriter As System.IO.StreamWriter = Nothing
        Try

            Dim encoding As System.Text.UTF8Encoding
            Dim byteData() As Byte
            Dim postReqStream As System.IO.Stream

            Dim webRequest As System.Net.HttpWebRequest
            Dim webResponse As System.Net.HttpWebResponse = Nothing

            Dim strXmlRequest As System.Text.StringBuilder
            Dim stReqFilePath As String
            Dim postResStream As System.IO.Stream
            Dim stResReader As System.IO.StreamReader
            Dim stRespone As String
            ' The inner Try swallows every exception. The outer one only makes sure the log writer
            ' is closed when a failure or non-OK status skips the close on the success path.
            Try
                Dim strBasicAuthentication As String
                strBasicAuthentication = CalnoRix.Utilities.CalnoRixRegReader.getUsefulLink("Brilavia_Authorization")

                Dim url As String
                url = CalnoRix.Utilities.CalnoRixRegReader.getUsefulLink("Brilavia_UpdatePermitStatus")

                Dim updatePermitStatusUsingAPI As Boolean
                ' CBool throws InvalidCastException for text that is neither a Boolean word nor a
                ' number, and the catch below turns that into False.
                updatePermitStatusUsingAPI = CBool(CalnoRix.Utilities.CalnoRixRegReader.getUsefulLink("Brilavia_UpdatePermitStatusAPI"))

                ' Exit Try leaves before anything is logged or sent, so the call returns False.
                If Not updatePermitStatusUsingAPI Then Exit Try

                strXmlRequest = New System.Text.StringBuilder
                strXmlRequest.Append("<PermitStatusList><PermitStatus>")
                strXmlRequest.Append("<PermitId>" & System.Security.SecurityElement.Escape(PermitId) & "</PermitId>")
                strXmlRequest.Append("<StatusCode>" & System.Security.SecurityElement.Escape(StatusCode) & "</StatusCode>")
                strXmlRequest.Append("<StatusDesc>" & System.Security.SecurityElement.Escape(StatusDesc) & "</StatusDesc>")
                strXmlRequest.Append("<PermitNumber>" & System.Security.SecurityElement.Escape(PermitNumber) & "</PermitNumber>")
                ' CDate parses with the current culture, and the value is rewritten as yyyy-MM-dd.
                ' ApprovalDate has no empty check, so an empty value throws and the call returns
                ' False.
                strXmlRequest.Append("<ApprovalDate>" & CDate(ApprovalDate).ToString("yyyy-MM-dd") & "</ApprovalDate>")

                If Not String.IsNullOrEmpty(ValidFrom) Then
                    strXmlRequest.Append("<ValidFrom>" & CDate(ValidFrom).ToString("yyyy-MM-dd") & "</ValidFrom>")
                Else
                    strXmlRequest.Append("<ValidFrom></ValidFrom>")
                End If

                If Not String.IsNullOrEmpty(ValidTo) Then
                    strXmlRequest.Append("<ValidTo>" & CDate(ValidTo).ToString("yyyy-MM-dd") & "</ValidTo>")
                Else
                    strXmlRequest.Append("<ValidTo></ValidTo>")
                End If

                strXmlRequest.Append("</PermitStatus></PermitStatusList>")

                ' The log file is opened in append mode. If the Brilavia folder does not exist,
                ' the StreamWriter throws and the request is never sent.
                stReqFilePath = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & "Brilavia\updatepermitstatus.txt"
                ' The request is logged before sending, so a failed post leaves its request in the
                ' file with no response after it.
                objStreamWriter = New System.IO.StreamWriter(stReqFilePath, True)
                objStreamWriter.WriteLine("TimeStamp:" & Date.Now)
                objStreamWriter.WriteLine("---------------------------------------------")
                objStreamWriter.Write("Request ->" & strXmlRequest.ToString)

                encoding = New System.Text.UTF8Encoding()
                ' ContentLength must be the UTF-8 byte count, not the character count: a
                ' three-character StatusDesc with one accented letter encodes to four bytes.
                byteData = encoding.GetBytes(strXmlRequest.ToString())

                webRequest = CType(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
                webRequest.Method = "POST"
                webRequest.ContentType = "application/xml"
                ' The header value is sent exactly as stored in Brilavia_Authorization.
                webRequest.Headers.Add("Authorization", strBasicAuthentication)
                webRequest.ContentLength = byteData.Length
                ' 30000 ms is 30 seconds; a timeout throws and the call returns False.
                webRequest.Timeout = 30000
                postReqStream = webRequest.GetRequestStream()

                Try
                    postReqStream.Write(byteData, 0, byteData.Length)
                Finally
                    If (postReqStream IsNot Nothing) Then DirectCast(postReqStream, IDisposable).Dispose()
                End Try

                ' GetResponse throws a WebException for error statuses, which lands in the catch.
                ' A non-OK success status falls through with False and no response logged.
                webResponse = CType(webRequest.GetResponse(), System.Net.HttpWebResponse)
                If (webResponse.StatusCode = Net.HttpStatusCode.OK) Then
                    postResStream = webResponse.GetResponseStream()
                    stResReader = New System.IO.StreamReader(postResStream, True)
                    stRespone = stResReader.ReadToEnd()
                    stResReader.Close()
                    postResStream.Close()

                    objStreamWriter.Write("Response ->" & stRespone)
                    objStreamWriter.WriteLine()
                    objStreamWriter.WriteLine("---------------------------------------------")
                    objStreamWriter.WriteLine()
                    ' Closing flushes the request and response to the file. The outer Finally
                    ' closes the writer again, which has no further effect.
                    objStreamWriter.Close()
                    objStreamWriter.Dispose()
                    blnSuccess = True
                End If

            Catch oXMLExcept As Exception

            Finally
                ' Runs on both success and failure, so the response is released either way.
                If (webResponse IsNot Nothing) Then webResponse.Close()
            End Try
        Finally
            If Not IsNothing(objStreamWriter) Then
                objStreamWriter.Close()
                objStreamWriter.Dispose()
            End If
        End Try
        Return blnSuccess
    End Function
#End Region

End Class
