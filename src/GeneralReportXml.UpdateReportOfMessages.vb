Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CalnoRix.Reports
Imports System.Data.SQLite
Imports CalnoRix.Utilities
Imports TradEPermit.UC
Partial Public Class GeneralReportXml

    ''' <summary>
    ''' Writes UpdateReport.xml in the database directory for one company. It adds one UpdateReport
    ''' element for each handled update message and passes the rest over. Date filtering applies
    ''' only when both dtePermitApprovalDateFrom and dtePermitApprovalDateTo differ from
    ''' CalnoRixConstant.MinDate. Any exception is rethrown to the caller, and the open connection
    ''' is closed in Finally.
    ''' </summary>
    Public Overloads Shared Sub WriteUpdateXML(ByVal objTradeNetMessages As TradeNetMessages,
                                     ByVal strCompanyCRNumber As String,
                                     ByVal strUserID As String,
                                     ByVal strSelectedMessageType As String,
                                     ByVal dtePermitApprovalDateFrom As Date,
                                     ByVal dtePermitApprovalDateTo As Date,
                                     ByRef objProgressbar As ToolStripProgressBar)

        ' Holds the literal type code written into each row's MessageType element. Every branch
        ' assigns it just before the row is built, so a written row never shows the type of the
        ' message handled before it.
        Dim strMessageType As String = ""
        ' Raw document status code used only by the UPD branches. Each UPD case resets it to "",
        ' the STATUS lookup may replace it, and it can end up Nothing when that lookup finds no
        ' row. The permit branches never read it.
        Dim strDocumentStatus As String = ""
        ' Permit number for the current row. UPD rows take UpdatePermitNumber from the update part
        ' of the record, and UPT rows take HeaderPermitNumber from the permit header.
        Dim strPermitNo As String = ""
        ' Stays empty for every UPD row and is set from HeaderApprovalDate for every UPT row, so
        ' the ApprovalDate element is filled only on permit rows.
        Dim strApprovalDate As String = ""
        ' Starting value for the row status until a status mapping runs for a message.
        Dim strStatus As String = "Not Approved"
        ' These five totals and the three refund amounts below hold the text of each amount's
        ' ToString. They are turned back into numbers by Val only when the row is written. For
        ' example, an amount whose text is "1500.5" becomes 1500.5 through Val and is written as
        ' "1500.50".
        Dim strAmtPaid As String = ""
        Dim strTotGSTAmt As String = ""
        Dim strTotExciseDutyAmt As String = ""
        ' For UPD rows the customs, excise, GST, CIF/FOB and payable totals come from the
        ' declaration Summary. For UPT rows the same five come from the permit header members
        ' instead.
        Dim strTotCustomsDuty As String = ""
        Dim strTotCIFFOBAmt As String = ""
        ' Set either to the literal "20" followed by the TaskID of the update part, or to empty
        ' when that TaskID is blank after trimming.
        Dim strReferenceFrom As String = ""
        ' Copied from the loaded record's HeaderDeclarationType and appended to the row as it
        ' stands, with no character replacement.
        Dim strDeclarationType As String = ""

        ' Refund totals are always read from the declaration Summary, in UPD and UPT branches
        ' alike, even where the other totals come from the permit header.
        Dim strTOTCustomsDutyRefundAmt As String = ""
        Dim strTOTExciseDutyRefundAmt As String = ""
        ' Every branch assigns all three refund strings before it appends a row, so no refund
        ' value carries over from the previous message.
        Dim strTOTGSTRefundAmt As String = ""

        '' filter list
        Dim intCount As Integer = 0
        ' Holds the raw update code first and then its display text.
        Dim strUpdateIndicator As String = ""
        Dim sbFilter As New StringBuilder

        '' report parameters
        Dim strCompanyName1 As String = ""
        ' Holds the escaped user ID, so the caller's strUserID is never changed.
        Dim strUSERID_Field As String = ""

        ' Only one of the two connection/command pairs is ever created. The other pair stays
        ' Nothing for the whole call.
        Dim SqlExpressConnection As SqlClient.SqlConnection = Nothing
        ' Created only in the SQLEXPRESS branch. Every SQL Server query in this method runs on
        ' this one command, with CommandText and the parameter list replaced before each run.
        Dim SqlCommand As SqlClient.SqlCommand = Nothing

        ' SQLite counterpart of the pair above. It is created only when the database type is
        ' "SQLite", and its command is likewise reused for every query.
        Dim sqliteConn As SQLiteConnection = Nothing
        Dim sqliteCmd As SQLiteCommand = Nothing

        ' Only "SQLEXPRESS" and "SQLite" are handled, matched exactly as written. Every later
        ' query repeats this Select Case so it uses the command that was actually created.
        Dim strDatabaseType As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseType()
        ' Everything from opening the connection to writing the file runs inside this Try. The
        ' Finally block therefore closes the connection both when the report is written and when
        ' an exception stops the method partway.
        Try
            ' A database type other than the two listed opens no connection. Every later database
            ' Select Case then matches nothing, so the company name elements are written empty, no
            ' STATUS lookup runs, and the Finally block closes nothing.
            Select Case strDatabaseType
                Case "SQLEXPRESS"
                    ' The connection string is fetched for the same type string that chose this
                    ' branch, so the string and the provider class match.
                    Dim strConnString As String = CalnoRix.Utilities.CalnoRixRegReader.getConnString(strDatabaseType, "")
                    SqlExpressConnection = New SqlClient.SqlConnection(strConnString)
                    SqlCommand = New SqlClient.SqlCommand
                    ' The connection is opened once here and stays open for the three header
                    ' queries and every STATUS lookup in the loop. It is closed only in the
                    ' Finally block.
                    SqlExpressConnection.Open()
                    SqlCommand.Connection = SqlExpressConnection
                    ' CommandTimeout is in seconds, so each query may run for up to two minutes
                    ' before failing.
                    SqlCommand.CommandTimeout = 120
                ' SQLite branch. It uses the same arrangement as the SQL Server branch, with the
                ' connection opened once and one command reused, through the System.Data.SQLite
                ' classes.
                Case "SQLite"
                    Dim strConnString As String = CalnoRix.Utilities.CalnoRixRegReader.getConnString(strDatabaseType, "")
                    sqliteConn = New SQLiteConnection(strConnString)
                    sqliteCmd = New SQLiteCommand
                    ' If Open throws, the exception goes to Catch and is rethrown, and Finally
                    ' still calls Close on the connection object assigned two lines above.
                    sqliteConn.Open()
                    sqliteCmd.Connection = sqliteConn
                    ' Same two-minute limit as the SQL Server branch, so both back ends behave
                    ' alike on slow queries.
                    sqliteCmd.CommandTimeout = 120
            End Select

            '' format date
            Dim strPermitApprovalDateFrom As String = ""
            Dim strPermitApprovalDateTo As String = ""

            ' MinDate stands for "no bound", and it is written out as an empty
            ' PermitApprovalDateFrom element.
            If dtePermitApprovalDateFrom = CalnoRixConstant.MinDate Then
                strPermitApprovalDateFrom = ""
            Else

                ' Produces day/month/year with no zero padding. For example, day 5 of month 3
                ' becomes "5/3/" followed by the four-digit year. A MinDate bound leaves the
                ' header element empty.
                strPermitApprovalDateFrom = dtePermitApprovalDateFrom.Day.ToString + "/" +
                                     dtePermitApprovalDateFrom.Month.ToString + "/" +
                                     dtePermitApprovalDateFrom.Year.ToString

            End If


            ' A MinDate To bound also gives an empty header element, and it turns off filtering
            ' for every message in the loop.
            If dtePermitApprovalDateTo = CalnoRixConstant.MinDate Then
                strPermitApprovalDateTo = ""
            Else

                ' Uses the same unpadded day/month/year layout as the From date. For example, day
                ' 31 of month 12 gives "31/12/" followed by the year.
                strPermitApprovalDateTo = dtePermitApprovalDateTo.Day.ToString + "/" +
                                    dtePermitApprovalDateTo.Month.ToString + "/" +
                                    dtePermitApprovalDateTo.Year.ToString

            End If


            ''===============================================================================
            '' write xml
            ''===============================================================================

            Dim sbXML As New StringBuilder
            ' The root element wraps one ReportHeader followed by zero or more UpdateReport
            ' elements. An empty collection or a range that matches nothing still yields a valid
            ' file with just the header.
            sbXML.Append("<UpdateReports>")

            '' append header
            sbXML.Append("<ReportHeader>")
            '' company cr number
            sbXML.Append("<CompanyCRNumber>" + strCompanyCRNumber + "</CompanyCRNumber>")
            ''company name 1
            Select Case strDatabaseType

                ' Each header query reads one column of the ttec_party row whose Company_CR_Number
                ' equals the caller's CR number, so the three name lines all come from the same
                ' party row.
                Case "SQLEXPRESS"
                    ' The CR number is passed as a parameter value instead of being joined into
                    ' the SQL text, so a quote character inside it is compared as data rather than
                    ' read as part of the query.
                    SqlCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
                    ' One command object is reused for every query in this method. Clearing first
                    ' stops a second @CompanyCRNumber from piling up beside the one left by the
                    ' previous query.
                    SqlCommand.Parameters.Clear()
                    ' If(x, "") sends an empty string in place of Nothing, so the parameter always
                    ' carries a value.
                    SqlCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
                    ' ExecuteScalar returns the first column of the first matching row, or Nothing
                    ' when no row matches. Here the returned Object is assigned to a String by
                    ' implicit conversion, while the name 2 and name 3 queries below go through
                    ' TryCast instead.
                    strCompanyName1 = SqlCommand.ExecuteScalar

                Case "SQLite"
                    sqliteCmd.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
                    sqliteCmd.Parameters.Clear()
                    sqliteCmd.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
                    ' SQLite form of the name 1 lookup, with the same parameter handling and the
                    ' same implicit conversion of the scalar result to a String.
                    strCompanyName1 = sqliteCmd.ExecuteScalar

            End Select

            ' ExecuteScalar returns Nothing when no ttec_party row matches the CR number. An empty
            ' CompanyName1 element is written then, so the report layout always finds the element.
            If Not strCompanyName1 Is Nothing Then
                ' "&" has to be replaced before the other characters. Otherwise the ampersands in
                ' "&quot;", "&lt;" and the rest would be escaped a second time. For example, A&B
                ' <Co> becomes A&amp;B &lt;Co&gt;. Trim runs once, after the first replace, and
                ' only strips surrounding spaces.
                strCompanyName1 = strCompanyName1.Replace("&", "&amp;").Trim()
                ' A double quote becomes &quot;, so a name written as A"B comes out as A&quot;B.
                ' Because "&" was already replaced, the ampersand in the new entity is not escaped
                ' a second time.
                strCompanyName1 = strCompanyName1.Replace("""", "&quot;")
                ' An apostrophe becomes &apos;, so a name such as O'Co comes out as O&apos;Co.
                strCompanyName1 = strCompanyName1.Replace("'", "&apos;")
                ' The angle brackets are replaced last. Their entities contain an ampersand that
                ' the first replacement has already dealt with, so the entities stay as they are.
                strCompanyName1 = strCompanyName1.Replace("<", "&lt;")
                strCompanyName1 = strCompanyName1.Replace(">", "&gt;")
                ' The name is appended only after the trim and all five replacements, so the
                ' element text is the fully escaped name.
                sbXML.Append("<CompanyName1>" + strCompanyName1 + "</CompanyName1>")
            Else
                sbXML.Append("<CompanyName1></CompanyName1>")
            End If
            ''company name 2
            Select Case strDatabaseType

                Case "SQLEXPRESS"
                    ' Reads the Company_Name_2 column from the same ttec_party row as name 1. The
                    ' parameter list is cleared again so only one @CompanyCRNumber is bound.
                    SqlCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
                    SqlCommand.Parameters.Clear()
                    SqlCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
                    ' strCompanyName1 is reused for the second name line. It is overwritten by
                    ' this query before the Nothing check, so no value carries over from name 1.
                    strCompanyName1 = TryCast(SqlCommand.ExecuteScalar, String)

                Case "SQLite"
                    sqliteCmd.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
                    sqliteCmd.Parameters.Clear()
                    sqliteCmd.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
                    ' TryCast gives Nothing for any value that is not a String, such as DBNull
                    ' from a NULL column. A NULL second name line therefore produces an empty
                    ' CompanyName2 element, exactly as a missing row does.
                    strCompanyName1 = TryCast(sqliteCmd.ExecuteScalar, String)

            End Select

            ' Same escaping as name 1, with the same "&" first order. An unmatched CR number again
            ' gives an empty element.
            If Not strCompanyName1 Is Nothing Then
                ' Trim runs after the ampersand replacement and before the other four. For
                ' example, "  X & Y  " becomes "X &amp; Y".
                strCompanyName1 = strCompanyName1.Replace("&", "&amp;").Trim()
                strCompanyName1 = strCompanyName1.Replace("""", "&quot;")
                strCompanyName1 = strCompanyName1.Replace("'", "&apos;")
                strCompanyName1 = strCompanyName1.Replace("<", "&lt;")
                strCompanyName1 = strCompanyName1.Replace(">", "&gt;")
                sbXML.Append("<CompanyName2>" + strCompanyName1 + "</CompanyName2>")
            Else
                sbXML.Append("<CompanyName2></CompanyName2>")
            End If
            ''company name 3
            Select Case strDatabaseType

                Case "SQLEXPRESS"
                    ' Reads the third column, Company_Name_3, from the same row, with a fresh
                    ' parameter list.
                    SqlCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
                    SqlCommand.Parameters.Clear()
                    SqlCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
                    ' Third reuse of strCompanyName1. The value read here is the only one the
                    ' check below sees.
                    strCompanyName1 = TryCast(SqlCommand.ExecuteScalar, String)

                Case "SQLite"
                    sqliteCmd.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
                    sqliteCmd.Parameters.Clear()
                    sqliteCmd.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
                    ' SQLite form of the name 3 query. TryCast again turns a NULL or non-text
                    ' value into Nothing, which leads to the empty element below.
                    strCompanyName1 = TryCast(sqliteCmd.ExecuteScalar, String)

            End Select

            ' Escaped in the same order as the other name lines before it goes into CompanyName3.
            If Not strCompanyName1 Is Nothing Then
                strCompanyName1 = strCompanyName1.Replace("&", "&amp;").Trim()
                strCompanyName1 = strCompanyName1.Replace("""", "&quot;")
                strCompanyName1 = strCompanyName1.Replace("'", "&apos;")
                strCompanyName1 = strCompanyName1.Replace("<", "&lt;")
                strCompanyName1 = strCompanyName1.Replace(">", "&gt;")
                ' CompanyName3 is the last of the three name lines. The report header always
                ' carries all three elements, whether filled or empty.
                sbXML.Append("<CompanyName3>" + strCompanyName1 + "</CompanyName3>")
            Else
                sbXML.Append("<CompanyName3></CompanyName3>")
            End If

            '' user id
            strUSERID_Field = strUserID.Replace("&", "&amp;").Trim()
            strUSERID_Field = strUSERID_Field.Replace("""", "&quot;")
            strUSERID_Field = strUSERID_Field.Replace("'", "&apos;")
            strUSERID_Field = strUSERID_Field.Replace("<", "&lt;")
            strUSERID_Field = strUSERID_Field.Replace(">", "&gt;")
            sbXML.Append("<UserID>" + strUSERID_Field + "</UserID>")

            ' Only written into the header. This method does not filter by it: rows come from
            ' every message in the collection whose type is handled below.
            sbXML.Append("<MessageType>" + strSelectedMessageType + "</MessageType>")

            ' Uses the formatted strings built before the loop, so the header shows the range as
            ' the caller passed it, before the time-of-day adjustment inside the loop.
            sbXML.Append("<PermitApprovalDateFrom>" + strPermitApprovalDateFrom + "</PermitApprovalDateFrom>")
            sbXML.Append("<PermitApprovalDateTo>" + strPermitApprovalDateTo + "</PermitApprovalDateTo>")

            ' ReportHeader is closed before any row is added, so it is always the first child of
            ' UpdateReports.
            sbXML.Append("</ReportHeader>")

            ' Maximum is the full message count because the loop steps once per message, including
            ' those the date filter leaves out.
            objProgressbar.Maximum = objTradeNetMessages.Count

            ' Eight message types are handled: the UPD update messages and the UPT update-permit
            ' messages for IPT, INP, OUT and TNP. Any other type adds no row.
            For Each objTradeNetMessage As TradeNetMessage In objTradeNetMessages

                ' Each handled type builds its own record object and its own row. With no Case
                ' Else, an unhandled type adds nothing, though the progress bar below still steps
                ' for it.
                Select Case objTradeNetMessage.MessageType

                    ' IPTUPD rows read the declaration, submission date, status and totals through
                    ' the InPayment member, and read the permit number, indicator and TaskID
                    ' through the InPaymentUpdate member.
                    Case "IPTUPD"

                        ' Reset at the start of every UPD message, so a status code left by the
                        ' previous message cannot reach this row's lookup or mapping.
                        strDocumentStatus = ""
                        ' This value stays in the row when the status code is none of "", "R" and
                        ' "A". For example, a stored code "P" leaves the row at Not Approved.
                        strStatus = "Not Approved"

                        ' The same job number, CR number and user ID go to the constructor and to
                        ' LoadRecord below, together with the message type.
                        Dim objInPaymentUpdate As New InPaymentUpdate(objTradeNetMessage.JobNumber,
                                                                      objTradeNetMessage.CRNumber,
                                                                      objTradeNetMessage.UserID, "IPTUPD", "")
                        ' LoadRecord has to run before any member of the object is read. The date
                        ' filter and every row value below come from what it loads.
                        objInPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber,
                                                      objTradeNetMessage.CRNumber,
                                                       objTradeNetMessage.UserID, "IPTUPD")

                        ' The range applies only when both ends are set. If either end is MinDate,
                        ' this message type takes the Else branch and every message gets a row.
                        ' The bounds are rebuilt on every pass of the loop, which changes nothing
                        ' after the first pass because cutting a date back to midnight or out to
                        ' 23:59:59 twice gives the same value.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Drops the time of day so the From bound starts at midnight. For
                            ' example, a From value of 14:30 on some day becomes 00:00:00 on that
                            ' same day, so earlier submissions that day still match.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            ' Pushes the To bound to the last whole second of its day. For
                            ' example, a To value of 09:15 becomes 23:59:59 on the same day, so
                            ' later submissions that day are not cut off.
                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' UPD messages are tested against the submission date of the message,
                            ' not a permit approval date, although the header labels the range
                            ' PermitApprovalDate. A message whose DateSubmitted is MinDate never
                            ' gets a row while a range is active.
                            If objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted <> CalnoRixConstant.MinDate Then

                                ' Both ends are inclusive. For example, a range from day 1 to day
                                ' 3 of a month becomes bounds of day 1 at 00:00:00 and day 3 at
                                ' 23:59:59. A message submitted on day 3 at 18:00 is listed, and
                                ' one submitted at 00:00 on day 4 is not.
                                If objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted >= dtePermitApprovalDateFrom _
                                    And objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted <= dtePermitApprovalDateTo Then

                                    ' Row values are all set before any of the XML for this row is
                                    ' appended, so each UpdateReport element is written in one
                                    ' piece.
                                    strMessageType = "IPTUPD"
                                    ' Read from the InPayment header that LoadRecord filled for
                                    ' this job.
                                    strDeclarationType = objInPaymentUpdate.InPayment.HeaderDeclarationType
                                    ' Update (UPD) rows have no approval date. The element is
                                    ' written empty so every row has the same set of children.
                                    strApprovalDate = ""
                                    ' The permit number of an update row comes from the update
                                    ' part of the record, not from the original declaration.
                                    strPermitNo = objInPaymentUpdate.InPaymentUpdate.UpdatePermitNumber
                                    ' The status comes from the message stored inside the loaded
                                    ' InPayment, not from the collection item. Trim is called on
                                    ' it next, so it must not be Nothing.
                                    strDocumentStatus = objInPaymentUpdate.InPayment.TradeNetMessage.DocumentStatus
                                    ' When the message carries no document status, the status
                                    ' falls back to the STATUS message stored for the same CR
                                    ' number, job number and user ID.
                                    If Len(strDocumentStatus.Trim) = 0 Then
                                        ' Runs on the one command created for this database type,
                                        ' replacing whatever text and parameters the previous
                                        ' query left on it.
                                        Select Case strDatabaseType
                                            Case "SQLEXPRESS"
                                                ' Message_Type is fixed in the SQL text, so only the
                                                ' three values that identify the job are passed as
                                                ' parameters.
                                                SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                ' The same command has just run the header queries
                                                ' or a previous row's lookup. Clearing first ensures
                                                ' that only the three parameters added below are
                                                ' bound.
                                                SqlCommand.Parameters.Clear()
                                                ' Each If(x, "") sends an empty string when the
                                                ' message field is Nothing, so all three parameters
                                                ' always carry a value.
                                                SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' ExecuteScalar returns the first column of the
                                                ' first row. When several STATUS rows match,
                                                ' whichever one the database returns first decides,
                                                ' and when none match the result is Nothing.
                                                strDocumentStatus = SqlCommand.ExecuteScalar
                                            Case "SQLite"
                                                sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                sqliteCmd.Parameters.Clear()
                                                sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' SQLite lookup with the same SQL text and
                                                ' parameters, giving the same first-row-or-Nothing
                                                ' result.
                                                strDocumentStatus = sqliteCmd.ExecuteScalar
                                        End Select
                                    End If

                                    ' In Visual Basic a string Select Case treats Nothing as equal
                                    ' to "". So when the STATUS lookup finds no row and
                                    ' ExecuteScalar returns Nothing, this still falls into the
                                    ' "Pending" case.
                                    Select Case strDocumentStatus
                                        Case ""
                                            strStatus = "Pending"
                                        ' Only the exact single letter matches. A code such as "R
                                        ' " with a trailing space matches no case and leaves Not
                                        ' Approved.
                                        Case "R"
                                            strStatus = "Rejected"
                                        Case "A"
                                            strStatus = "Approved"
                                    End Select

                                    ' Holds the raw code first and is then replaced by its display
                                    ' text, so after this Select Case it holds the text that goes
                                    ' into the output.
                                    strUpdateIndicator = objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode

                                    ' Codes not listed here pass through unchanged, so an unknown
                                    ' code shows up in the Update element exactly as stored.
                                    Select Case strUpdateIndicator
                                        ' Six codes are translated. The match is exact, so a code
                                        ' with a trailing space, such as "AME ", is not translated
                                        ' and appears in the Update element as stored.
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' Trim is used only for the test. The prefixed value keeps the
                                    ' TaskID as stored, so a TaskID of " 12" with a leading space
                                    ' gives "20 12".
                                    If Len(Trim(objInPaymentUpdate.InPaymentUpdate.TaskID)) > 0 Then
                                        ' The reference is the literal "20" followed by the
                                        ' TaskID. For example, TaskID "1234" gives "201234". A
                                        ' TaskID that is empty or all blanks gives an empty
                                        ' ReferenceFrom.
                                        strReferenceFrom = "20" + objInPaymentUpdate.InPaymentUpdate.TaskID
                                    Else
                                        ' Set explicitly, so the previous row's reference never
                                        ' carries into this one.
                                        strReferenceFrom = ""
                                    End If


                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objInPaymentUpdate.InPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' The excise and GST refunds come from the same InPayment
                                    ' Summary as the customs refund above.
                                    strTOTExciseDutyRefundAmt = objInPaymentUpdate.InPayment.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objInPaymentUpdate.InPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objInPaymentUpdate.InPayment.Summary.TotalCustomsDutyAmount.ToString
                                    ' The excise, GST, CIF/FOB and payable totals are read from
                                    ' the same Summary, so all five totals describe one
                                    ' declaration.
                                    strTotExciseDutyAmt = objInPaymentUpdate.InPayment.Summary.TotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objInPaymentUpdate.InPayment.Summary.TotalGoodsServicesTaxAmount.ToString
                                    strTotCIFFOBAmt = objInPaymentUpdate.InPayment.Summary.TotalCIFFOBAmount.ToString
                                    ' TotalAmountPayable is the value that ends up in the
                                    ' TOTAmtPaid element.
                                    strAmtPaid = objInPaymentUpdate.InPayment.Summary.TotalAmountPayable.ToString

                                    ' Element order within UpdateReport is the same for every
                                    ' message type, so the report reads each row the same way.
                                    sbXML.Append("<UpdateReport>")

                                    ' The job number comes from the collection item, not from the
                                    ' loaded record, and is appended without character
                                    ' replacement.
                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    ' The literal set above, so the row shows exactly the code
                                    ' that selected this branch.
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    ' Always an empty element on UPD rows.
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    ' Holds one of Pending, Rejected or Approved, or the Not
                                    ' Approved value set when the case began.
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    ' Holds the display text from the indicator mapping, or the
                                    ' raw code when it was not one of the six.
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    ' Holds either "20" followed by the TaskID, or an empty value.
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Val reads only the leading number, with a period as the
                                    ' decimal point, and gives 0 for anything else. With "#.00"
                                    ' the integer part is optional, so 1234.5 prints as "1234.50",
                                    ' 0.5 as ".50", and 0 as ".00".
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                                    ' Uses the same Val and "#.00" conversion. For example, an
                                    ' excise refund of 12.5 prints as "12.50".
                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    ' Same "#.00" formatting as the refund amounts. A zero total
                                    ' prints as ".00".
                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    ' Excise duty total. For example, an amount of 7 prints as
                                    ' "7.00".
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    ' Last child of the row: the payable total, printed with two
                                    ' decimals.
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Closes the row after sixteen children, written in the same
                                    ' order in every branch.
                                    sbXML.Append("</UpdateReport>")

                                    ' Releases this branch's reference once the row is written.
                                    ' Each pass of the loop creates a new object with New in any
                                    ' case.
                                    objInPaymentUpdate = Nothing

                                End If
                            End If

                        Else


                            ' No complete date range: every IPTUPD message in the collection gets
                            ' a row, including one whose submission date is MinDate.
                            strMessageType = "IPTUPD"
                            ' Unfiltered branch. It makes the same reads as the filtered one, from
                            ' the record loaded above.
                            strDeclarationType = objInPaymentUpdate.InPayment.HeaderDeclarationType
                            strApprovalDate = ""
                            strPermitNo = objInPaymentUpdate.InPaymentUpdate.UpdatePermitNumber
                            ' Trim is called on this next, so DocumentStatus must not be Nothing
                            ' here either.
                            strDocumentStatus = objInPaymentUpdate.InPayment.TradeNetMessage.DocumentStatus
                            ' The same STATUS fallback as in the filtered branch, keyed on the
                            ' same three values from the message.
                            If Len(strDocumentStatus.Trim) = 0 Then
                                Select Case strDatabaseType
                                    Case "SQLEXPRESS"
                                        SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        SqlCommand.Parameters.Clear()
                                        SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        ' The first matching row decides. No match leaves Nothing,
                                        ' which the Select Case below treats as "".
                                        strDocumentStatus = SqlCommand.ExecuteScalar
                                    Case "SQLite"
                                        sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        sqliteCmd.Parameters.Clear()
                                        sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        strDocumentStatus = sqliteCmd.ExecuteScalar
                                End Select
                            End If

                            ' Same mapping as the filtered branch: an empty or missing status
                            ' gives "Pending", "R" gives "Rejected" and "A" gives "Approved".
                            Select Case strDocumentStatus
                                Case ""
                                    strStatus = "Pending"
                                Case "R"
                                    strStatus = "Rejected"
                                Case "A"
                                    strStatus = "Approved"
                            End Select

                            ' Raw indicator code from the update part. The mapping below replaces
                            ' it with display text when it is one of the six known codes.
                            strUpdateIndicator = objInPaymentUpdate.InPaymentUpdate.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same "20" + TaskID rule as the filtered branch. A blank TaskID
                            ' leaves ReferenceFrom empty.
                            If Len(Trim(objInPaymentUpdate.InPaymentUpdate.TaskID)) > 0 Then
                                ' For example, a TaskID of "987" gives "20987".
                                strReferenceFrom = "20" + objInPaymentUpdate.InPaymentUpdate.TaskID
                            Else
                                strReferenceFrom = ""
                            End If


                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objInPaymentUpdate.InPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refund totals come from the InPayment Summary, as in the filtered
                            ' branch.
                            strTOTExciseDutyRefundAmt = objInPaymentUpdate.InPayment.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objInPaymentUpdate.InPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objInPaymentUpdate.InPayment.Summary.TotalCustomsDutyAmount.ToString
                            strTotExciseDutyAmt = objInPaymentUpdate.InPayment.Summary.TotalExciseDutyAmount.ToString
                            strTotGSTAmt = objInPaymentUpdate.InPayment.Summary.TotalGoodsServicesTaxAmount.ToString
                            strTotCIFFOBAmt = objInPaymentUpdate.InPayment.Summary.TotalCIFFOBAmount.ToString
                            strAmtPaid = objInPaymentUpdate.InPayment.Summary.TotalAmountPayable.ToString

                            ' The row is built with the same sixteen children as in the filtered
                            ' branch.
                            sbXML.Append("<UpdateReport>")

                            ' The job number again comes from the collection item.
                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Same output shape and formatting as the filtered branch, so filtered
                            ' and unfiltered reports have identical rows.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            ' A blank or non-numeric total text makes Val return 0, which prints
                            ' as ".00".
                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' One row has now been written for this IPTUPD message, whatever its
                            ' submission date.
                            sbXML.Append("</UpdateReport>")

                        End If


                    ' IPTUPT rows read refunds through InPayment, the indicator and TaskID through
                    ' UpdateInPayment, the filter date through Permit, and the remaining values
                    ' through the Header members.
                    Case "IPTUPT"

                        ' Permit (UPT) objects are built with four arguments. The message type is
                        ' passed again to LoadRecord.
                        Dim objInPaymentUpdatePermit As New InPaymentUpdatePermit(objTradeNetMessage.JobNumber,
                                                                    objTradeNetMessage.CRNumber,
                                                                    objTradeNetMessage.UserID, "IPTUPT")
                        ' Loads the record. Permit, the Header members, UpdateInPayment and
                        ' InPayment are all read only after this call.
                        objInPaymentUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber,
                                                            objTradeNetMessage.CRNumber,
                                                            objTradeNetMessage.UserID, "IPTUPT")


                        ' Same both-ends-set rule as for IPTUPD, but tested below against the
                        ' permit approval date.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Sets the From bound to midnight, the same in-place change that every
                            ' handled type makes to this variable.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' Permit (UPT) messages are tested against the permit approval date,
                            ' unlike the UPD messages above, which use the submission date. A
                            ' permit with no approval date (MinDate) gets no row while a range is
                            ' active.
                            If objInPaymentUpdatePermit.Permit.PermitApprovalDate <> CalnoRixConstant.MinDate Then

                                ' Inclusive at both ends, like the UPD test. The value compared is
                                ' Permit.PermitApprovalDate, while the row later shows
                                ' HeaderApprovalDate.
                                If objInPaymentUpdatePermit.Permit.PermitApprovalDate >= dtePermitApprovalDateFrom _
                                    And objInPaymentUpdatePermit.Permit.PermitApprovalDate <= dtePermitApprovalDateTo Then

                                    strMessageType = "IPTUPT"
                                    ' Declaration type, approval date and permit number are read
                                    ' from the permit header, not from an update record.
                                    strDeclarationType = objInPaymentUpdatePermit.HeaderDeclarationType
                                    ' Permit rows carry the approval date from the header, which
                                    ' is passed through as it is stored.
                                    strApprovalDate = objInPaymentUpdatePermit.HeaderApprovalDate
                                    ' Permit number from the permit header, not the
                                    ' UpdatePermitNumber that UPD rows use.
                                    strPermitNo = objInPaymentUpdatePermit.HeaderPermitNumber
                                    ' Permit messages are always reported as Approved, and no
                                    ' STATUS lookup is made for them.
                                    strStatus = "Approved"
                                    ' Indicator code from the UpdateInPayment part of the permit
                                    ' record.
                                    strUpdateIndicator = objInPaymentUpdatePermit.UpdateInPayment.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' The TaskID is taken from the UpdateInPayment part of the
                                    ' permit record, with the "20" prefix rule used elsewhere.
                                    If Len(Trim(objInPaymentUpdatePermit.UpdateInPayment.TaskID)) > 0 Then
                                        ' For example, a TaskID of "4411" gives "204411".
                                        strReferenceFrom = "20" + objInPaymentUpdatePermit.UpdateInPayment.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If

                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' Refunds come from the InPayment Summary, even though the
                                    ' other totals below come from the header.
                                    strTOTExciseDutyRefundAmt = objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objInPaymentUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                                    ' Totals are read from the permit header members, not from the
                                    ' Summary that UPD rows use.
                                    strTotExciseDutyAmt = objInPaymentUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objInPaymentUpdatePermit.HeaderTotalGST.ToString
                                    strTotCIFFOBAmt = objInPaymentUpdatePermit.HeaderTotalCIFFOB.ToString
                                    ' HeaderTotalAmountPaid feeds TOTAmtPaid for permit rows,
                                    ' where UPD rows use TotalAmountPayable.
                                    strAmtPaid = objInPaymentUpdatePermit.HeaderTotalAmountPaid.ToString

                                    sbXML.Append("<UpdateReport>")

                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    ' Filled with the header approval date, unlike UPD rows.
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    ' Always Approved in this branch.
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Refund amounts go through Val and "#.00" like every other
                                    ' amount, so a missing refund prints as ".00".
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")

                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    ' Header totals go through the same Val and "#.00" conversion
                                    ' as the Summary totals.
                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Closes the permit row, which has the same sixteen-child
                                    ' layout as an update row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released only after the row has been
                                    ' appended.
                                    objInPaymentUpdatePermit = Nothing

                                End If
                            End If
                        Else


                            ' With no complete range, every IPTUPT message is listed and marked
                            ' Approved, whatever its approval date.
                            strMessageType = "IPTUPT"
                            ' Unfiltered permit branch. It reads from the same sources as the
                            ' filtered branch and applies no date test.
                            strDeclarationType = objInPaymentUpdatePermit.HeaderDeclarationType
                            strApprovalDate = objInPaymentUpdatePermit.HeaderApprovalDate
                            strPermitNo = objInPaymentUpdatePermit.HeaderPermitNumber
                            strStatus = "Approved"
                            strUpdateIndicator = objInPaymentUpdatePermit.UpdateInPayment.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same TaskID prefix rule as the filtered branch of this case.
                            If Len(Trim(objInPaymentUpdatePermit.UpdateInPayment.TaskID)) > 0 Then
                                ' Same prefix rule: a TaskID that is blank after trimming gives
                                ' "", and any other TaskID gets "20" in front.
                                strReferenceFrom = "20" + objInPaymentUpdatePermit.UpdateInPayment.TaskID
                            Else
                                strReferenceFrom = ""
                            End If

                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refund amounts still come from the InPayment Summary in this branch.
                            strTOTExciseDutyRefundAmt = objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objInPaymentUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                            ' Header totals, as in the filtered branch.
                            strTotExciseDutyAmt = objInPaymentUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                            strTotGSTAmt = objInPaymentUpdatePermit.HeaderTotalGST.ToString
                            strTotCIFFOBAmt = objInPaymentUpdatePermit.HeaderTotalCIFFOB.ToString
                            strAmtPaid = objInPaymentUpdatePermit.HeaderTotalAmountPaid.ToString

                            ' A row is appended for every IPTUPT message when no full range is
                            ' set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            ' Header approval date, written as stored.
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")

                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            ' Header customs duty total, formatted to two decimals.
                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the IPTUPT row.
                            sbXML.Append("</UpdateReport>")

                        End If


                    ' INPUPD rows read the declaration, submission date, status and totals through
                    ' InNonPayment, and read the permit number, indicator and TaskID through
                    ' InNonPaymentUpdate.
                    Case "INPUPD"

                        ' Reset for this message, so no code from an earlier UPD message is
                        ' reused.
                        strDocumentStatus = ""
                        ' Fallback status, kept when the code matches none of "", "R" and "A".
                        strStatus = "Not Approved"

                        ' INPUPD follows the IPTUPD layout, with InNonPayment in place of
                        ' InPayment for the declaration, status and totals.
                        Dim objInNonPaymentUpdate As New InNonPaymentUpdate(objTradeNetMessage.JobNumber,
                                                                            objTradeNetMessage.CRNumber,
                                                                            objTradeNetMessage.UserID, "INPUPD")
                        ' The record must be loaded before the submission date and the totals are
                        ' read.
                        objInNonPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber,
                                                         objTradeNetMessage.CRNumber,
                                                         objTradeNetMessage.UserID, "INPUPD")

                        ' Range filtering applies only when both bounds are set. Otherwise the
                        ' Else branch lists every INPUPD message.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' Filtered by submission date like the other UPD messages. A MinDate
                            ' submission date excludes the message while a range is active.
                            If objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateSubmitted <> CalnoRixConstant.MinDate Then

                                ' Inclusive range test on the submission date, using the bounds
                                ' that were just normalised.
                                If objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateSubmitted >= dtePermitApprovalDateFrom _
                                    And objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateSubmitted <= dtePermitApprovalDateTo Then

                                    strMessageType = "INPUPD"
                                    strDeclarationType = objInNonPaymentUpdate.InNonPayment.HeaderDeclarationType
                                    strApprovalDate = ""
                                    ' Update permit number from the InNonPaymentUpdate part.
                                    strPermitNo = objInNonPaymentUpdate.InNonPaymentUpdate.UpdatePermitNumber
                                    ' Status from the message stored in the loaded InNonPayment.
                                    ' It must not be Nothing, because Trim follows.
                                    strDocumentStatus = objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DocumentStatus
                                    ' Falls back to the stored STATUS message when the non-payment
                                    ' message has no document status of its own.
                                    If Len(strDocumentStatus.Trim) = 0 Then
                                        Select Case strDatabaseType
                                            Case "SQLEXPRESS"
                                                SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                ' The parameters are cleared before the three job
                                                ' keys are bound again.
                                                SqlCommand.Parameters.Clear()
                                                SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' The first matching STATUS row decides, and no
                                                ' match gives Nothing.
                                                strDocumentStatus = SqlCommand.ExecuteScalar
                                            Case "SQLite"
                                                sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                sqliteCmd.Parameters.Clear()
                                                sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' SQLite form of the same STATUS lookup.
                                                strDocumentStatus = sqliteCmd.ExecuteScalar
                                        End Select
                                    End If

                                    ' An empty or missing status, or Nothing from the lookup,
                                    ' gives "Pending".
                                    Select Case strDocumentStatus
                                        Case ""
                                            strStatus = "Pending"
                                        Case "R"
                                            strStatus = "Rejected"
                                        Case "A"
                                            strStatus = "Approved"
                                    End Select

                                    ' Raw code from InNonPaymentUpdate. It is replaced below by
                                    ' its display text when it is one of the six known codes.
                                    strUpdateIndicator = objInNonPaymentUpdate.InNonPaymentUpdate.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' A blank TaskID gives an empty reference. Otherwise "20" is
                                    ' put in front, so "55" becomes "2055".
                                    If Len(Trim(objInNonPaymentUpdate.InNonPaymentUpdate.TaskID)) > 0 Then
                                        strReferenceFrom = "20" + objInNonPaymentUpdate.InNonPaymentUpdate.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If


                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' The excise and GST refunds come from the same InNonPayment
                                    ' Summary.
                                    strTOTExciseDutyRefundAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objInNonPaymentUpdate.InNonPayment.Summary.TotalCustomsDutyAmount.ToString
                                    ' The remaining totals come from that Summary as well.
                                    strTotExciseDutyAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalGoodsServicesTaxAmount.ToString
                                    strTotCIFFOBAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalCIFFOBAmount.ToString
                                    ' The TotalAmountPayable of the non-payment Summary goes into
                                    ' TOTAmtPaid.
                                    strAmtPaid = objInNonPaymentUpdate.InNonPayment.Summary.TotalAmountPayable.ToString

                                    sbXML.Append("<UpdateReport>")

                                    ' Job number from the collection item.
                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    ' Resolved status for this INPUPD row.
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Refund amounts are printed with the "#.00" format, so zero
                                    ' gives ".00".
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Ends the filtered INPUPD row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released after the row is complete.
                                    objInNonPaymentUpdate = Nothing

                                End If
                            End If
                        Else


                            ' No complete range: every INPUPD message gets a row, and the status
                            ' is resolved the same way as in the filtered branch.
                            strMessageType = "INPUPD"
                            ' Unfiltered INPUPD branch, reading the same members as the filtered
                            ' one.
                            strDeclarationType = objInNonPaymentUpdate.InNonPayment.HeaderDeclarationType
                            strApprovalDate = ""
                            strPermitNo = objInNonPaymentUpdate.InNonPaymentUpdate.UpdatePermitNumber
                            ' Taken from the loaded InNonPayment message. Trim follows, so it must
                            ' not be Nothing.
                            strDocumentStatus = objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DocumentStatus
                            If Len(strDocumentStatus.Trim) = 0 Then
                                Select Case strDatabaseType
                                    Case "SQLEXPRESS"
                                        SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        SqlCommand.Parameters.Clear()
                                        SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        ' First row or Nothing, as in every other STATUS lookup.
                                        strDocumentStatus = SqlCommand.ExecuteScalar
                                    Case "SQLite"
                                        sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        sqliteCmd.Parameters.Clear()
                                        sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        strDocumentStatus = sqliteCmd.ExecuteScalar
                                End Select
                            End If

                            ' Same status mapping. Any other code leaves the Not Approved value
                            ' set at the start of the case.
                            Select Case strDocumentStatus
                                Case ""
                                    strStatus = "Pending"
                                Case "R"
                                    strStatus = "Rejected"
                                Case "A"
                                    strStatus = "Approved"
                            End Select

                            ' Raw indicator code from the update part of the non-payment record.
                            strUpdateIndicator = objInNonPaymentUpdate.InNonPaymentUpdate.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' An all-blank TaskID such as "   " fails this test and gives an empty
                            ' reference.
                            If Len(Trim(objInNonPaymentUpdate.InNonPaymentUpdate.TaskID)) > 0 Then
                                strReferenceFrom = "20" + objInNonPaymentUpdate.InNonPaymentUpdate.TaskID
                            Else
                                strReferenceFrom = ""
                            End If


                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refunds come from the InNonPayment Summary.
                            strTOTExciseDutyRefundAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objInNonPaymentUpdate.InNonPayment.Summary.TotalCustomsDutyAmount.ToString
                            ' Excise total from the same Summary.
                            strTotExciseDutyAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalExciseDutyAmount.ToString
                            strTotGSTAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalGoodsServicesTaxAmount.ToString
                            strTotCIFFOBAmt = objInNonPaymentUpdate.InNonPayment.Summary.TotalCIFFOBAmount.ToString
                            strAmtPaid = objInNonPaymentUpdate.InNonPayment.Summary.TotalAmountPayable.ToString

                            ' A row is written for every INPUPD message when no full range is set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Two-decimal refund amounts.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the unfiltered INPUPD row.
                            sbXML.Append("</UpdateReport>")

                        End If


                    ' INPUPT rows read refunds through InNonPayment, the indicator and TaskID
                    ' through UpdateInNonPayment, the filter date through Permit, and the
                    ' remaining values through the Header members.
                    Case "INPUPT"

                        ' INPUPT mirrors IPTUPT, with the update part reached through
                        ' UpdateInNonPayment.
                        Dim objInNonPaymentUpdatePermit As New InNonPaymentUpdatePermit(objTradeNetMessage.JobNumber,
                                                                                        objTradeNetMessage.CRNumber,
                                                                                        objTradeNetMessage.UserID, "INPUPT")
                        ' Loads the permit record before any member is read.
                        objInNonPaymentUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber,
                                                               objTradeNetMessage.CRNumber,
                                                               objTradeNetMessage.UserID, "INPUPT")


                        ' Both bounds must be set for filtering. Only then is the permit approval
                        ' date compared.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Sets the From bound to midnight, in place.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' A permit with no approval date is left out while a range is active.
                            If objInNonPaymentUpdatePermit.Permit.PermitApprovalDate <> CalnoRixConstant.MinDate Then

                                ' Inclusive test on Permit.PermitApprovalDate.
                                If objInNonPaymentUpdatePermit.Permit.PermitApprovalDate >= dtePermitApprovalDateFrom _
                                    And objInNonPaymentUpdatePermit.Permit.PermitApprovalDate <= dtePermitApprovalDateTo Then

                                    strMessageType = "INPUPT"
                                    ' Declaration type from the permit header.
                                    strDeclarationType = objInNonPaymentUpdatePermit.HeaderDeclarationType
                                    ' Header approval date. The filter above used
                                    ' Permit.PermitApprovalDate.
                                    strApprovalDate = objInNonPaymentUpdatePermit.HeaderApprovalDate
                                    strPermitNo = objInNonPaymentUpdatePermit.HeaderPermitNumber
                                    ' Non-payment permit rows are also always "Approved", with no
                                    ' STATUS lookup.
                                    strStatus = "Approved"
                                    ' Indicator code from the UpdateInNonPayment part.
                                    strUpdateIndicator = objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' Blank after trimming gives an empty reference, and anything
                                    ' else gets the "20" prefix.
                                    If Len(Trim(objInNonPaymentUpdatePermit.UpdateInNonPayment.TaskID)) > 0 Then
                                        strReferenceFrom = "20" + objInNonPaymentUpdatePermit.UpdateInNonPayment.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If

                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' Refunds come from the InNonPayment Summary.
                                    strTOTExciseDutyRefundAmt = objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objInNonPaymentUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                                    ' Header totals for this permit.
                                    strTotExciseDutyAmt = objInNonPaymentUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objInNonPaymentUpdatePermit.HeaderTotalGST.ToString
                                    strTotCIFFOBAmt = objInNonPaymentUpdatePermit.HeaderTotalCIFFOB.ToString
                                    ' HeaderTotalAmountPaid becomes TOTAmtPaid.
                                    strAmtPaid = objInNonPaymentUpdatePermit.HeaderTotalAmountPaid.ToString

                                    ' Starts the filtered INPUPT row.
                                    sbXML.Append("<UpdateReport>")

                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' A zero or non-numeric refund total prints as ".00".
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")

                                    ' Excise refund with two decimals.
                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    ' Header customs duty with two decimals.
                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Ends the INPUPT row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released after the row has been appended.
                                    objInNonPaymentUpdatePermit = Nothing

                                End If
                            End If

                        Else


                            ' No complete range: every INPUPT message is listed as Approved.
                            strMessageType = "INPUPT"
                            ' Unfiltered INPUPT branch, with the same sources as the filtered
                            ' branch.
                            strDeclarationType = objInNonPaymentUpdatePermit.HeaderDeclarationType
                            strApprovalDate = objInNonPaymentUpdatePermit.HeaderApprovalDate
                            strPermitNo = objInNonPaymentUpdatePermit.HeaderPermitNumber
                            ' The status is fixed, with no lookup.
                            strStatus = "Approved"
                            ' Indicator code from UpdateInNonPayment.
                            strUpdateIndicator = objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same TaskID prefix rule.
                            If Len(Trim(objInNonPaymentUpdatePermit.UpdateInNonPayment.TaskID)) > 0 Then
                                strReferenceFrom = "20" + objInNonPaymentUpdatePermit.UpdateInNonPayment.TaskID
                            Else
                                strReferenceFrom = ""
                            End If

                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refunds still come from the InNonPayment Summary.
                            strTOTExciseDutyRefundAmt = objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objInNonPaymentUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                            ' Totals come from the permit header.
                            strTotExciseDutyAmt = objInNonPaymentUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                            strTotGSTAmt = objInNonPaymentUpdatePermit.HeaderTotalGST.ToString
                            strTotCIFFOBAmt = objInNonPaymentUpdatePermit.HeaderTotalCIFFOB.ToString
                            strAmtPaid = objInNonPaymentUpdatePermit.HeaderTotalAmountPaid.ToString

                            ' A row is written for every INPUPT message when no full range is set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Refund amounts with two decimals.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")

                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the unfiltered INPUPT row.
                            sbXML.Append("</UpdateReport>")

                        End If

                    ' OUTUPD rows read the declaration, submission date, status and totals through
                    ' Outward, and read the permit number, indicator and TaskID through
                    ' OutwardUpdate.
                    Case "OUTUPD"

                        ' Reset, so this message starts with no status code.
                        strDocumentStatus = ""
                        ' Fallback status for a code outside "", "R" and "A".
                        strStatus = "Not Approved"

                        ' OUTUPD follows the other UPD types, using the Outward record for the
                        ' declaration, status and totals.
                        Dim objOutwardUpdate As New OutwardUpdate(objTradeNetMessage.JobNumber,
                                                                  objTradeNetMessage.CRNumber,
                                                                  objTradeNetMessage.UserID, "OUTUPD")
                        ' Loads the outward record before any member is read.
                        objOutwardUpdate.LoadRecord(objTradeNetMessage.JobNumber,
                                                    objTradeNetMessage.CRNumber,
                                                objTradeNetMessage.UserID, "OUTUPD")

                        ' The same rule that both ends must be set decides between the filtered
                        ' branch and the list-all Else branch.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Sets the From bound to midnight.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' Outward updates are filtered by submission date. A MinDate
                            ' submission date excludes the message from a filtered report.
                            If objOutwardUpdate.Outward.TradeNetMessage.DateSubmitted <> CalnoRixConstant.MinDate Then

                                ' Inclusive test on the submission date.
                                If objOutwardUpdate.Outward.TradeNetMessage.DateSubmitted >= dtePermitApprovalDateFrom _
                                    And objOutwardUpdate.Outward.TradeNetMessage.DateSubmitted <= dtePermitApprovalDateTo Then

                                    strMessageType = "OUTUPD"
                                    ' Declaration type from the Outward header.
                                    strDeclarationType = objOutwardUpdate.Outward.HeaderDeclarationType
                                    strApprovalDate = ""
                                    ' Update permit number from the OutwardUpdate part.
                                    strPermitNo = objOutwardUpdate.OutwardUpdate.UpdatePermitNumber
                                    ' Status from the message stored in the loaded Outward. It
                                    ' must not be Nothing, because Trim follows.
                                    strDocumentStatus = objOutwardUpdate.Outward.TradeNetMessage.DocumentStatus
                                    ' Falls back to the STATUS message for the same CR number, job
                                    ' number and user ID.
                                    If Len(strDocumentStatus.Trim) = 0 Then
                                        Select Case strDatabaseType
                                            Case "SQLEXPRESS"
                                                SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                ' Cleared before the three keys are bound.
                                                SqlCommand.Parameters.Clear()
                                                SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' First matching row, or Nothing.
                                                strDocumentStatus = SqlCommand.ExecuteScalar
                                            Case "SQLite"
                                                sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                sqliteCmd.Parameters.Clear()
                                                sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' SQLite form of the same lookup.
                                                strDocumentStatus = sqliteCmd.ExecuteScalar
                                        End Select
                                    End If

                                    ' A status outside "", "R" and "A" matches none of these
                                    ' cases.
                                    Select Case strDocumentStatus
                                        ' Empty or Nothing gives Pending.
                                        Case ""
                                            strStatus = "Pending"
                                        Case "R"
                                            strStatus = "Rejected"
                                        Case "A"
                                            strStatus = "Approved"
                                    End Select

                                    ' Raw indicator code from OutwardUpdate.
                                    strUpdateIndicator = objOutwardUpdate.OutwardUpdate.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' The TaskID is checked after trimming, and the prefixed
                                    ' reference is built from it.
                                    If Len(Trim(objOutwardUpdate.OutwardUpdate.TaskID)) > 0 Then
                                        ' For example, a TaskID of "300" gives "20300".
                                        strReferenceFrom = "20" + objOutwardUpdate.OutwardUpdate.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If


                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objOutwardUpdate.Outward.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' Refunds come from the Outward Summary.
                                    strTOTExciseDutyRefundAmt = objOutwardUpdate.Outward.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objOutwardUpdate.Outward.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objOutwardUpdate.Outward.Summary.TotalCustomsDutyAmount.ToString
                                    ' Totals come from the Outward Summary.
                                    strTotExciseDutyAmt = objOutwardUpdate.Outward.Summary.TotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objOutwardUpdate.Outward.Summary.TotalGoodsServicesTaxAmount.ToString
                                    strTotCIFFOBAmt = objOutwardUpdate.Outward.Summary.TotalCIFFOBAmount.ToString
                                    ' TotalAmountPayable becomes TOTAmtPaid.
                                    strAmtPaid = objOutwardUpdate.Outward.Summary.TotalAmountPayable.ToString

                                    ' Starts the filtered OUTUPD row.
                                    sbXML.Append("<UpdateReport>")

                                    ' Job number from the collection item.
                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Refunds with two decimals.
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Ends the filtered OUTUPD row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released after the row.
                                    objOutwardUpdate = Nothing

                                End If
                            End If
                        Else


                            ' No complete range: every OUTUPD message is written.
                            strMessageType = "OUTUPD"
                            ' Unfiltered OUTUPD branch, reading the same members.
                            strDeclarationType = objOutwardUpdate.Outward.HeaderDeclarationType
                            strApprovalDate = ""
                            strPermitNo = objOutwardUpdate.OutwardUpdate.UpdatePermitNumber
                            ' Status from the loaded Outward message.
                            strDocumentStatus = objOutwardUpdate.Outward.TradeNetMessage.DocumentStatus
                            ' A status made only of spaces counts as empty and triggers the
                            ' lookup. If no database branch runs, that all-space value matches no
                            ' case below and the row stays Not Approved.
                            If Len(strDocumentStatus.Trim) = 0 Then
                                Select Case strDatabaseType
                                    Case "SQLEXPRESS"
                                        SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        SqlCommand.Parameters.Clear()
                                        SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        ' First row or Nothing.
                                        strDocumentStatus = SqlCommand.ExecuteScalar
                                    Case "SQLite"
                                        sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        sqliteCmd.Parameters.Clear()
                                        sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        strDocumentStatus = sqliteCmd.ExecuteScalar
                                End Select
                            End If

                            ' Same mapping as in the filtered branch.
                            Select Case strDocumentStatus
                                Case ""
                                    strStatus = "Pending"
                                Case "R"
                                    strStatus = "Rejected"
                                Case "A"
                                    strStatus = "Approved"
                            End Select

                            ' Raw indicator code from OutwardUpdate.
                            strUpdateIndicator = objOutwardUpdate.OutwardUpdate.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same prefix rule for the reference.
                            If Len(Trim(objOutwardUpdate.OutwardUpdate.TaskID)) > 0 Then
                                strReferenceFrom = "20" + objOutwardUpdate.OutwardUpdate.TaskID
                            Else
                                strReferenceFrom = ""
                            End If


                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objOutwardUpdate.Outward.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refunds come from the Outward Summary.
                            strTOTExciseDutyRefundAmt = objOutwardUpdate.Outward.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objOutwardUpdate.Outward.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objOutwardUpdate.Outward.Summary.TotalCustomsDutyAmount.ToString
                            ' Totals come from the Outward Summary.
                            strTotExciseDutyAmt = objOutwardUpdate.Outward.Summary.TotalExciseDutyAmount.ToString
                            strTotGSTAmt = objOutwardUpdate.Outward.Summary.TotalGoodsServicesTaxAmount.ToString
                            strTotCIFFOBAmt = objOutwardUpdate.Outward.Summary.TotalCIFFOBAmount.ToString
                            strAmtPaid = objOutwardUpdate.Outward.Summary.TotalAmountPayable.ToString

                            ' A row is written for every OUTUPD message when no full range is set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Two-decimal refunds.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the unfiltered OUTUPD row.
                            sbXML.Append("</UpdateReport>")

                        End If


                    ' OUTUPT rows read refunds through Outward, the indicator and TaskID through
                    ' UpdateOutward, the filter date through Permit, and the remaining values
                    ' through the Header members.
                    Case "OUTUPT"

                        ' OUTUPT mirrors the other permit types, with the update part reached
                        ' through UpdateOutward.
                        Dim objOutwardUpdatePermit As New OutwardUpdatePermit(objTradeNetMessage.JobNumber,
                                                                              objTradeNetMessage.CRNumber,
                                                                              objTradeNetMessage.UserID, "OUTUPT")
                        ' Loads the outward permit record.
                        objOutwardUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber,
                                                          objTradeNetMessage.CRNumber,
                                                          objTradeNetMessage.UserID, "OUTUPT")


                        ' Filtering again needs both ends to be set.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Sets the From bound to midnight.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' Compared against the permit approval date. A permit without one is
                            ' skipped under a range.
                            If objOutwardUpdatePermit.Permit.PermitApprovalDate <> CalnoRixConstant.MinDate Then

                                ' Inclusive test on Permit.PermitApprovalDate.
                                If objOutwardUpdatePermit.Permit.PermitApprovalDate >= dtePermitApprovalDateFrom _
                                    And objOutwardUpdatePermit.Permit.PermitApprovalDate <= dtePermitApprovalDateTo Then

                                    strMessageType = "OUTUPT"
                                    strDeclarationType = objOutwardUpdatePermit.HeaderDeclarationType
                                    ' The row shows the header approval date.
                                    strApprovalDate = objOutwardUpdatePermit.HeaderApprovalDate
                                    strPermitNo = objOutwardUpdatePermit.HeaderPermitNumber
                                    ' Outward permit rows are always "Approved".
                                    strStatus = "Approved"
                                    ' Indicator code from UpdateOutward.
                                    strUpdateIndicator = objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' Blank after trimming gives "", and anything else gets the
                                    ' "20" prefix.
                                    If Len(Trim(objOutwardUpdatePermit.UpdateOutward.TaskID)) > 0 Then
                                        strReferenceFrom = "20" + objOutwardUpdatePermit.UpdateOutward.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If

                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objOutwardUpdatePermit.Outward.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' Refunds come from the Outward Summary.
                                    strTOTExciseDutyRefundAmt = objOutwardUpdatePermit.Outward.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objOutwardUpdatePermit.Outward.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objOutwardUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                                    ' Totals come from the permit header.
                                    strTotExciseDutyAmt = objOutwardUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objOutwardUpdatePermit.HeaderTotalGST.ToString
                                    strTotCIFFOBAmt = objOutwardUpdatePermit.HeaderTotalCIFFOB.ToString
                                    strAmtPaid = objOutwardUpdatePermit.HeaderTotalAmountPaid.ToString

                                    ' Starts the filtered OUTUPT row.
                                    sbXML.Append("<UpdateReport>")

                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Refunds with two decimals.
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Ends the OUTUPT row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released after the row.
                                    objOutwardUpdatePermit = Nothing

                                End If
                            End If
                        Else


                            ' No complete range: every OUTUPT message gets an Approved row.
                            strMessageType = "OUTUPT"
                            ' Unfiltered OUTUPT branch.
                            strDeclarationType = objOutwardUpdatePermit.HeaderDeclarationType
                            strApprovalDate = objOutwardUpdatePermit.HeaderApprovalDate
                            strPermitNo = objOutwardUpdatePermit.HeaderPermitNumber
                            ' Fixed status, with no lookup.
                            strStatus = "Approved"
                            ' Indicator code from UpdateOutward.
                            strUpdateIndicator = objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same TaskID prefix rule.
                            If Len(Trim(objOutwardUpdatePermit.UpdateOutward.TaskID)) > 0 Then
                                strReferenceFrom = "20" + objOutwardUpdatePermit.UpdateOutward.TaskID
                            Else
                                strReferenceFrom = ""
                            End If

                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objOutwardUpdatePermit.Outward.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refunds come from the Outward Summary.
                            strTOTExciseDutyRefundAmt = objOutwardUpdatePermit.Outward.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objOutwardUpdatePermit.Outward.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objOutwardUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                            ' Totals come from the permit header.
                            strTotExciseDutyAmt = objOutwardUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                            strTotGSTAmt = objOutwardUpdatePermit.HeaderTotalGST.ToString
                            strTotCIFFOBAmt = objOutwardUpdatePermit.HeaderTotalCIFFOB.ToString
                            strAmtPaid = objOutwardUpdatePermit.HeaderTotalAmountPaid.ToString

                            ' A row is written for every OUTUPT message when no full range is set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Two-decimal refunds.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the unfiltered OUTUPT row.
                            sbXML.Append("</UpdateReport>")

                        End If


                    ' TNPUPD rows read the declaration, submission date, status and totals through
                    ' TranshipmentMovement, and read the permit number, indicator and TaskID
                    ' through TranshipmentMovementUpdate.
                    Case "TNPUPD"

                        ' Reset for this message.
                        strDocumentStatus = ""
                        ' Fallback status for an unlisted code.
                        strStatus = "Not Approved"

                        ' TNPUPD follows the other UPD types, using the TranshipmentMovement
                        ' record.
                        Dim objTranshipmentMovementUpdate As New TranshipmentMovementUpdate(objTradeNetMessage.JobNumber,
                                                                                            objTradeNetMessage.CRNumber,
                                                                                            objTradeNetMessage.UserID,
                                                                                            "TNPUPD")
                        ' The loader receives the same job, CR number, user ID and literal type
                        ' that were given to the constructor.
                        objTranshipmentMovementUpdate.LoadRecord(objTradeNetMessage.JobNumber,
                                                                 objTradeNetMessage.CRNumber,
                                                                 objTradeNetMessage.UserID,
                                                                 "TNPUPD")

                        ' Both bounds must be set before the submission date is tested.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Sets the From bound to midnight.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' A transhipment update without a submission date is excluded while a
                            ' range is active.
                            If objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DateSubmitted <> CalnoRixConstant.MinDate Then

                                ' Inclusive test on the submission date.
                                If objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DateSubmitted >= dtePermitApprovalDateFrom _
                                    And objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DateSubmitted <= dtePermitApprovalDateTo Then

                                    strMessageType = "TNPUPD"
                                    ' Declaration type from the TranshipmentMovement header.
                                    strDeclarationType = objTranshipmentMovementUpdate.TranshipmentMovement.HeaderDeclarationType
                                    strApprovalDate = ""
                                    ' Update permit number from the TranshipmentMovementUpdate
                                    ' part.
                                    strPermitNo = objTranshipmentMovementUpdate.TranshipmentMovementUpdate.UpdatePermitNumber
                                    ' Status from the loaded message. It must not be Nothing,
                                    ' because Trim follows.
                                    strDocumentStatus = objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DocumentStatus
                                    ' Falls back to the stored STATUS message when this message
                                    ' has no document status.
                                    If Len(strDocumentStatus.Trim) = 0 Then
                                        Select Case strDatabaseType
                                            Case "SQLEXPRESS"
                                                SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                ' Cleared before the three keys are bound.
                                                SqlCommand.Parameters.Clear()
                                                SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' First matching row, or Nothing.
                                                strDocumentStatus = SqlCommand.ExecuteScalar
                                            Case "SQLite"
                                                sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                                sqliteCmd.Parameters.Clear()
                                                sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                                sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                                ' SQLite form of the lookup.
                                                strDocumentStatus = sqliteCmd.ExecuteScalar
                                        End Select
                                    End If

                                    ' "A" gives Approved, "R" gives Rejected, and "" or Nothing
                                    ' gives Pending.
                                    Select Case strDocumentStatus
                                        Case ""
                                            strStatus = "Pending"
                                        Case "R"
                                            strStatus = "Rejected"
                                        Case "A"
                                            strStatus = "Approved"
                                    End Select

                                    ' Raw indicator code from TranshipmentMovementUpdate.
                                    strUpdateIndicator = objTranshipmentMovementUpdate.TranshipmentMovementUpdate.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' A blank TaskID gives an empty reference. Otherwise the
                                    ' literal "20" is put in front.
                                    If Len(Trim(objTranshipmentMovementUpdate.TranshipmentMovementUpdate.TaskID)) > 0 Then
                                        ' For example, a TaskID of "8" gives "208".
                                        strReferenceFrom = "20" + objTranshipmentMovementUpdate.TranshipmentMovementUpdate.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If


                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' Refunds come from the TranshipmentMovement Summary.
                                    strTOTExciseDutyRefundAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalCustomsDutyAmount.ToString
                                    ' Totals come from that Summary.
                                    strTotExciseDutyAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalGoodsServicesTaxAmount.ToString
                                    strTotCIFFOBAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalCIFFOBAmount.ToString
                                    ' TotalAmountPayable becomes TOTAmtPaid.
                                    strAmtPaid = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalAmountPayable.ToString

                                    ' Starts the filtered TNPUPD row.
                                    sbXML.Append("<UpdateReport>")

                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Refunds with two decimals.
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Ends the filtered TNPUPD row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released after the row.
                                    objTranshipmentMovementUpdate = Nothing

                                End If
                            End If
                        Else


                            ' No complete range: every TNPUPD message is written.
                            strMessageType = "TNPUPD"
                            ' Unfiltered TNPUPD branch.
                            strDeclarationType = objTranshipmentMovementUpdate.TranshipmentMovement.HeaderDeclarationType
                            strApprovalDate = ""
                            strPermitNo = objTranshipmentMovementUpdate.TranshipmentMovementUpdate.UpdatePermitNumber
                            ' Status from the loaded message.
                            strDocumentStatus = objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DocumentStatus
                            ' Whitespace-only counts as empty here.
                            If Len(strDocumentStatus.Trim) = 0 Then
                                Select Case strDatabaseType
                                    Case "SQLEXPRESS"
                                        SqlCommand.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        SqlCommand.Parameters.Clear()
                                        SqlCommand.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        SqlCommand.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        ' First row or Nothing.
                                        strDocumentStatus = SqlCommand.ExecuteScalar
                                    Case "SQLite"
                                        sqliteCmd.CommandText = "SELECT Document_Status FROM ttec_ted_tradenet_message WHERE CR_Number = @CRNumber AND Job_Number = @JobNumber AND User_ID = @UserID AND Message_Type ='STATUS'"
                                        sqliteCmd.Parameters.Clear()
                                        sqliteCmd.Parameters.AddWithValue("@CRNumber", If(objTradeNetMessage.CRNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@JobNumber", If(objTradeNetMessage.JobNumber, ""))
                                        sqliteCmd.Parameters.AddWithValue("@UserID", If(objTradeNetMessage.UserID, ""))
                                        strDocumentStatus = sqliteCmd.ExecuteScalar
                                End Select
                            End If

                            ' Same status mapping.
                            Select Case strDocumentStatus
                                Case ""
                                    strStatus = "Pending"
                                Case "R"
                                    strStatus = "Rejected"
                                Case "A"
                                    strStatus = "Approved"
                            End Select

                            ' Raw indicator code.
                            strUpdateIndicator = objTranshipmentMovementUpdate.TranshipmentMovementUpdate.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same TaskID prefix rule.
                            If Len(Trim(objTranshipmentMovementUpdate.TranshipmentMovementUpdate.TaskID)) > 0 Then
                                strReferenceFrom = "20" + objTranshipmentMovementUpdate.TranshipmentMovementUpdate.TaskID
                            Else
                                strReferenceFrom = ""
                            End If


                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refunds come from the TranshipmentMovement Summary.
                            strTOTExciseDutyRefundAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalCustomsDutyAmount.ToString
                            ' Totals come from that Summary.
                            strTotExciseDutyAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalExciseDutyAmount.ToString
                            strTotGSTAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalGoodsServicesTaxAmount.ToString
                            strTotCIFFOBAmt = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalCIFFOBAmount.ToString
                            strAmtPaid = objTranshipmentMovementUpdate.TranshipmentMovement.Summary.TotalAmountPayable.ToString

                            ' A row is written for every TNPUPD message when no full range is set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Two-decimal refunds.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")
                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the unfiltered TNPUPD row.
                            sbXML.Append("</UpdateReport>")

                        End If


                    ' TNPUPT rows read refunds through TranshipmentMovement, the indicator and
                    ' TaskID through UpdateTranshipmentMovement, the filter date through Permit,
                    ' and the remaining values through the Header members.
                    Case "TNPUPT"

                        ' TNPUPT mirrors the other permit types, with the update part reached
                        ' through UpdateTranshipmentMovement.
                        Dim objTranshipmentMovementUpdatePermit As New TranshipmentMovementUpdatePermit(objTradeNetMessage.JobNumber,
                                                                                                        objTradeNetMessage.CRNumber,
                                                                                                        objTradeNetMessage.UserID, "TNPUPT")
                        ' Loads the transhipment permit record.
                        objTranshipmentMovementUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber,
                                                                       objTradeNetMessage.CRNumber,
                                                                       objTradeNetMessage.UserID, "TNPUPT")

                        ' Filtering applies only when both dates are set.
                        If dtePermitApprovalDateTo <> CalnoRixConstant.MinDate And
                            dtePermitApprovalDateFrom <> CalnoRixConstant.MinDate Then

                            ' Sets the From bound to midnight.
                            dtePermitApprovalDateFrom = New Date(dtePermitApprovalDateFrom.Year,
                                                                dtePermitApprovalDateFrom.Month,
                                                                dtePermitApprovalDateFrom.Day,
                                                                0, 0, 0)

                            dtePermitApprovalDateTo = New Date(dtePermitApprovalDateTo.Year,
                                                                dtePermitApprovalDateTo.Month,
                                                                dtePermitApprovalDateTo.Day,
                                                                23, 59, 59)

                            ' Tested against the permit approval date. MinDate excludes the permit
                            ' under a range.
                            If objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDate <> CalnoRixConstant.MinDate Then

                                ' Inclusive test on Permit.PermitApprovalDate.
                                If objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDate >= dtePermitApprovalDateFrom _
                                    And objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDate <= dtePermitApprovalDateTo Then

                                    strMessageType = "TNPUPT"
                                    strDeclarationType = objTranshipmentMovementUpdatePermit.HeaderDeclarationType
                                    ' The row shows the header approval date.
                                    strApprovalDate = objTranshipmentMovementUpdatePermit.HeaderApprovalDate
                                    strPermitNo = objTranshipmentMovementUpdatePermit.HeaderPermitNumber
                                    ' Transhipment permit rows are always "Approved".
                                    strStatus = "Approved"
                                    ' Indicator code from UpdateTranshipmentMovement.
                                    strUpdateIndicator = objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode

                                    Select Case strUpdateIndicator
                                        Case "AME"
                                            strUpdateIndicator = "Amendment"
                                        Case "CNL"
                                            strUpdateIndicator = "Cancellation"
                                        Case "FRF"
                                            strUpdateIndicator = "Full Refund"
                                        Case "PRG"
                                            strUpdateIndicator = "Partial Refund (General)"
                                        Case "PRS"
                                            strUpdateIndicator = "Partial Refund (Specific)"
                                        Case "AMR"
                                            strUpdateIndicator = "Amendment and Refund"
                                    End Select

                                    ' Blank after trimming gives "", and anything else gets "20"
                                    ' in front.
                                    If Len(Trim(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.TaskID)) > 0 Then
                                        strReferenceFrom = "20" + objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.TaskID
                                    Else
                                        strReferenceFrom = ""
                                    End If

                                    '----Refund Info
                                    strTOTCustomsDutyRefundAmt = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalCustomsDutyRefundAmount.ToString
                                    ' Refunds come from the TranshipmentMovement Summary.
                                    strTOTExciseDutyRefundAmt = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalExciseDutyRefundAmount.ToString
                                    strTOTGSTRefundAmt = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                                    '----Update Info
                                    strTotCustomsDuty = objTranshipmentMovementUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                                    ' Totals come from the permit header.
                                    strTotExciseDutyAmt = objTranshipmentMovementUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                                    strTotGSTAmt = objTranshipmentMovementUpdatePermit.HeaderTotalGST.ToString
                                    strTotCIFFOBAmt = objTranshipmentMovementUpdatePermit.HeaderTotalCIFFOB.ToString
                                    strAmtPaid = objTranshipmentMovementUpdatePermit.HeaderTotalAmountPaid.ToString

                                    ' Starts the filtered TNPUPT row.
                                    sbXML.Append("<UpdateReport>")

                                    sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                                    sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                                    sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                                    sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                                    sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                                    sbXML.Append("<Status>" + strStatus + "</Status>")
                                    sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                                    sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                                    ' Refunds with two decimals.
                                    sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")

                                    sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                                    sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                                    sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                                    sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                                    sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                                    sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                                    sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                                    ' Ends the TNPUPT row.
                                    sbXML.Append("</UpdateReport>")

                                    ' The reference is released after the row.
                                    objTranshipmentMovementUpdatePermit = Nothing

                                End If
                            End If
                        Else


                            ' No complete range: every TNPUPT message gets an Approved row.
                            strMessageType = "TNPUPT"
                            ' Unfiltered TNPUPT branch.
                            strDeclarationType = objTranshipmentMovementUpdatePermit.HeaderDeclarationType
                            strApprovalDate = objTranshipmentMovementUpdatePermit.HeaderApprovalDate
                            strPermitNo = objTranshipmentMovementUpdatePermit.HeaderPermitNumber
                            ' Fixed status, with no lookup.
                            strStatus = "Approved"
                            ' Indicator code from UpdateTranshipmentMovement.
                            strUpdateIndicator = objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode

                            Select Case strUpdateIndicator
                                Case "AME"
                                    strUpdateIndicator = "Amendment"
                                Case "CNL"
                                    strUpdateIndicator = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicator = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicator = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicator = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicator = "Amendment and Refund"
                            End Select

                            ' Same TaskID prefix rule.
                            If Len(Trim(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.TaskID)) > 0 Then
                                strReferenceFrom = "20" + objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.TaskID
                            Else
                                strReferenceFrom = ""
                            End If

                            '----Refund Info
                            strTOTCustomsDutyRefundAmt = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalCustomsDutyRefundAmount.ToString
                            ' Refunds come from the TranshipmentMovement Summary.
                            strTOTExciseDutyRefundAmt = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalExciseDutyRefundAmount.ToString
                            strTOTGSTRefundAmt = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalGoodsServicesTaxRefundAmount.ToString

                            '----Update Info
                            strTotCustomsDuty = objTranshipmentMovementUpdatePermit.HeaderTotalCustomsDutyAmount.ToString
                            ' Totals come from the permit header.
                            strTotExciseDutyAmt = objTranshipmentMovementUpdatePermit.HeaderTotalExciseDutyAmount.ToString
                            strTotGSTAmt = objTranshipmentMovementUpdatePermit.HeaderTotalGST.ToString
                            strTotCIFFOBAmt = objTranshipmentMovementUpdatePermit.HeaderTotalCIFFOB.ToString
                            strAmtPaid = objTranshipmentMovementUpdatePermit.HeaderTotalAmountPaid.ToString

                            ' A row is written for every TNPUPT message when no full range is set.
                            sbXML.Append("<UpdateReport>")

                            sbXML.Append("<JobNumber>" + objTradeNetMessage.JobNumber + "</JobNumber>")
                            sbXML.Append("<MessageType>" + strMessageType + "</MessageType>")
                            sbXML.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
                            sbXML.Append("<ApprovalDate>" + strApprovalDate + "</ApprovalDate>")
                            sbXML.Append("<PermitNo>" + strPermitNo + "</PermitNo>")
                            sbXML.Append("<Status>" + strStatus + "</Status>")
                            sbXML.Append("<Update>" + strUpdateIndicator + "</Update>")
                            sbXML.Append("<ReferenceFrom>" + strReferenceFrom + "</ReferenceFrom>")


                            ' Two-decimal refunds.
                            sbXML.Append("<TOTCustomsDutyRefundAmt>" + Format(Val(strTOTCustomsDutyRefundAmt), "#.00") + "</TOTCustomsDutyRefundAmt>")

                            sbXML.Append("<TOTExciseDutyRefundAmt>" + Format(Val(strTOTExciseDutyRefundAmt), "#.00") + "</TOTExciseDutyRefundAmt>")
                            sbXML.Append("<TOTGSTRefundAmt>" + Format(Val(strTOTGSTRefundAmt), "#.00") + "</TOTGSTRefundAmt>")


                            sbXML.Append("<TOTCustomsDuty>" + Format(Val(strTotCustomsDuty), "#.00") + "</TOTCustomsDuty>")
                            sbXML.Append("<TOTExciseDutyAmt>" + Format(Val(strTotExciseDutyAmt), "#.00") + "</TOTExciseDutyAmt>")
                            sbXML.Append("<TOTGSTAmt>" + Format(Val(strTotGSTAmt), "#.00") + "</TOTGSTAmt>")
                            sbXML.Append("<TOTCIFFOB>" + Format(Val(strTotCIFFOBAmt), "#.00") + "</TOTCIFFOB>")
                            sbXML.Append("<TOTAmtPaid>" + Format(Val(strAmtPaid), "#.00") + "</TOTAmtPaid>")

                            ' Ends the unfiltered TNPUPT row.
                            sbXML.Append("</UpdateReport>")

                        End If

                End Select

                ' Steps once for every message in the collection, whether or not a row was written
                ' and whether or not its type is handled. This keeps the bar in step with Maximum.
                objProgressbar.PerformStep()

            Next

            ' Closes the root only after the loop, so the document is complete before anything
            ' touches the disk.
            sbXML.Append("</UpdateReports>")

            ' The directory string is joined directly to the file name. It has to end with a path
            ' separator, or the file lands beside the directory instead of inside it.
            Dim strFilePath As String = CalnoRixRegReader.getDatabaseDirectory() + "UpdateReport.xml"

            ' The old file is deleted only after the whole document has been built in memory. If
            ' anything fails earlier, the previous UpdateReport.xml stays as it was.
            If File.Exists(strFilePath) = True Then
                ' The delete runs only when the file exists, so the StreamWriter below always
                ' starts from a new file.
                File.Delete(strFilePath)
            End If

            ' StreamWriter with only a path writes UTF-8, and no XML declaration is added, so
            ' readers fall back to their UTF-8 default.
            Dim ioStreamWriter As New StreamWriter(strFilePath)
            ' Write(Object) writes the builder's text, which is the whole document in one call.
            ioStreamWriter.Write(sbXML)

            ' Close flushes the buffered text. Without it the file could be left short or still
            ' locked.
            ioStreamWriter.Close()

        Catch ex As Exception
            ' Rethrown so the caller sees the failure. The Finally block still closes the
            ' connection.
            Throw ex

        Finally
            ' Closes only the connection that was opened for the chosen database type. The other
            ' connection variable stays Nothing throughout.
            Select Case strDatabaseType
                ' Close is called only in the branch whose type created its connection, so the
                ' variable that stayed Nothing is never touched.
                Case "SQLEXPRESS"
                    SqlExpressConnection.Close()
                Case "SQLite"
                    ' Closes the SQLite connection opened at the start of the method.
                    sqliteConn.Close()
            End Select
        End Try

    End Sub

End Class
