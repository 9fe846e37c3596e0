' Builds XML report files from collections the caller has already loaded, by appending raw markup
' to a StringBuilder rather than using an XML writer. Every method follows the same sequence: open
' a SQL connection from the configured connection string, write the XML declaration and root
' element, append one record per item with text fields entity-escaped, close the root, then
' replace a fixed-name file in the database directory. Only the out-tray and permit-condition
' reports query the database, reading up to three company name parts by CR number for a report
' header. The two in-tray writers also advance a caller-supplied progress bar once per item.
Imports TradEPermit.UC
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports TradEConnect.Data
Imports TradEPermit.DC

Partial Public Class GeneralReportXml

    ''' <summary>
    ''' Writes InTrayReport.xml with one record per approval message, in enumeration order. Only
    ''' JobNumber, UserID, MessageType, Status and DateReceived carry data; the other elements are
    ''' always written empty. The progress bar must not be Nothing, because its Maximum is set
    ''' before the loop starts.
    ''' </summary>
    Public Shared Sub writeInTraySTATUSA(ByVal objApprovalMessages As TradEPermit.UC.ApprovalMessages, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)

        Dim sbSql As New StringBuilder
        '*** Variables
        Dim strSql As String
        Dim iterationCount As Integer = 0
        Dim strFinal As String = ""
        Dim sbContent As New StringBuilder
        Dim objFileWriter As StreamWriter
        Dim str1 As String
        Dim str As String
        Dim strName As String = ""
        Dim sqlDbConn As SqlConnection
        Dim sqlCmd As SqlCommand

        ' The connection is opened inside the Try, so the Finally block closes it whether opening,
        ' building or writing fails.
        strSql = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")

        sqlDbConn = New SqlConnection(strSql)
        sqlCmd = New SqlCommand

        Try
            sqlDbConn.Open()
            sqlCmd.Connection = sqlDbConn
            sqlCmd.CommandTimeout = 120
            Dim liApprovalMessage As ApprovalMessage
            ' The declaration says UTF-8, which matches the file written at the end:
            ' StreamWriter(path) encodes text as UTF-8.
            sbContent.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sbContent.Append("<InTrayReports>")
            ' str1 keeps "Approved" for the whole loop, so every record in this report has the
            ' same Status.
            str1 = "Approved"
            ' Maximum is the item count. With the bar's Step at 1, the bar is full when the last
            ' record is written. With a larger Step, it reaches Maximum earlier.
            objProgressbar.Maximum = objApprovalMessages.Count

            ' An empty collection still gives a well-formed document with an empty InTrayReports
            ' root, and the bar gets Maximum 0.
            For Each liApprovalMessage In objApprovalMessages

                iterationCount += 1
                sbContent.Append("<TradeNetMessage>")
                ' HeaderJobNumber is concatenated as-is. VB's & treats Nothing as an empty string,
                ' so a missing job number gives an empty element. The escaped fields below call
                ' Replace directly and would throw NullReferenceException instead.
                sbContent.Append("<JobNumber>" & liApprovalMessage.HeaderJobNumber & "</JobNumber>")
                'Escape Char for '&' when come across special char
                str = liApprovalMessage.HeaderUserID.Replace("&", "&amp;").Trim()
                ' The "&" replacement above has to run before these four. Run after them, it would
                ' turn the "&quot;", "&lt;" and so on made here into "&amp;quot;" and "&amp;lt;".
                ' Example: A&B<C becomes A&amp;B&lt;C.
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                ' The value was trimmed right after the "&" replacement, so leading and trailing
                ' spaces from the source never reach the XML.
                sbContent.Append("<UserID>" & str.Trim & "</UserID>")
                'Escape Char for '&' when come across special char
                str = liApprovalMessage.HeaderMessageType.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<MessageType>" & str.Trim & "</MessageType>")
                sbContent.Append("<DeclarationType></DeclarationType>")
                sbContent.Append("<UpdateIndicator></UpdateIndicator>")
                sbContent.Append("<ApprovalDate></ApprovalDate>")
                sbContent.Append("<PermitNo></PermitNo>")
                ' The same fixed Status text is written into every record.
                sbContent.Append("<Status>" & str1.Trim & "</Status>")
                ' DateReceived is concatenated directly, so its text is whatever VB's & conversion
                ' of that property produces; this method applies no date format of its own.
                sbContent.Append("<DateReceived>" & liApprovalMessage.TradeNetMessage.DateReceived & "</DateReceived>")
                sbContent.Append("<Importer></Importer>")
                sbContent.Append("<InMAWBOUCRBLNumber></InMAWBOUCRBLNumber>")
                sbContent.Append("<InHAWBHUCRHBLNumber></InHAWBHUCRHBLNumber>")
                sbContent.Append("<InVesselFlight></InVesselFlight>")
                sbContent.Append("<Exporter></Exporter>")
                sbContent.Append("<OutMAWBOUCRBLNumber></OutMAWBOUCRBLNumber>")
                sbContent.Append("<OutHAWBHUCRHBLNumber></OutHAWBHUCRHBLNumber>")
                sbContent.Append("<OutVesselFlight></OutVesselFlight>")
                sbContent.Append("<MessageReferences></MessageReferences>")
                sbContent.Append("</TradeNetMessage>")
                ' PerformStep moves the bar forward by its Step value after each record, so
                ' progress follows records written, not elapsed time.
                objProgressbar.PerformStep()
            Next


            sbContent.Append("</InTrayReports>")

            '' Write to XML File.
            strFinal = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml"

            ' The report always has the same name in the getDatabaseDirectory folder, so each run
            ' replaces the previous report. The path is plain concatenation, so the directory
            ' string must end with a separator for the file to land inside that folder.
            If (System.IO.File.Exists(strFinal) = True) Then
                File.Delete(strFinal)
            End If

            ' After the delete above, this always creates a new file. Close flushes the builder's
            ' text to disk and releases the file handle.
            objFileWriter = New StreamWriter(strFinal)
            objFileWriter.Write(sbContent)
            objFileWriter.Close()

        Catch ex As Exception
            ' Any exception from opening, building or writing reaches the caller after the Finally
            ' block has run.
            Throw ex
        Finally

            ' Close on a connection that never opened raises no error, so this line also runs when
            ' Open itself failed.
            sqlDbConn.Close()
            ' The parameter is ByVal, so this clears only the method's own reference; the caller's
            ' variable and collection are unchanged.
            objApprovalMessages = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes SubmittedDeclarationReport.xml with one record per permit. Each record holds
    ''' identifiers, party names, carrier agents, inbound and outbound transport details, and
    ''' totals. Every text field goes through the same escaping sequence. If any of those properties
    ''' returns Nothing, Replace throws and the whole report is aborted before the delete. The
    ''' previous report file then stays in place.
    ''' </summary>
    Public Shared Sub writeInTraySearchXML(ByVal objInPaymentPermits As TradEPermit.UC.InPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)

        Dim sbSql As New StringBuilder
        '*** Variables
        Dim strINGRAND As String = "0.00" '0
        Dim strINGST As String = "0.00" '0
        Dim strINCIFFOB As String = "0.00" '0
        Dim strINIED As String = "0.00" '0
        Dim strInAmtPaid As String = "0.00" '0
        Dim strSql As String
        Dim iterationCount As Integer = 0
        Dim strFinal As String = ""
        Dim sbContent As New StringBuilder
        Dim objFileWriter As StreamWriter
        Dim strName As String = ""
        Dim sqlDbConn As SqlConnection
        Dim sqlCmd As SqlCommand

        strSql = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")

        sqlDbConn = New SqlConnection(strSql)
        sqlCmd = New SqlCommand

        Try
            sqlDbConn.Open()
            sqlCmd.Connection = sqlDbConn
            sqlCmd.CommandTimeout = 120
            Dim liInPaymentPermit As InPaymentUpdatePermit
            ' Maximum is set before any markup is appended, so the bar is sized even when the
            ' collection is empty.
            objProgressbar.Maximum = objInPaymentPermits.Count
            sbContent.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sbContent.Append("<SubmittedDeclarationReport>")

            For Each liInPaymentPermit In objInPaymentPermits
                iterationCount += 1
                sbContent.Append("<TradeNetMessage>")
                ' JobNumber, PermitNumber, the approval date and the previous permit number are
                ' concatenated without escaping; a Nothing among them yields an empty element
                ' rather than an error.
                sbContent.Append("<JobNumber>" & liInPaymentPermit.HeaderJobNumber & "</JobNumber>")
                'Escape Char for '&' when come across special char
                Dim str As String
                ' Each text field is trimmed immediately after its first replacement, so
                ' surrounding whitespace is dropped before the remaining entities are substituted.
                str = liInPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<UserID>" & str.Trim & "</UserID>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<MessageType>" & str.Trim & "</MessageType>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                ' DeclarationType and the text fields after it are escaped the same way as UserID.
                sbContent.Append("<DeclarationType>" & str & "</DeclarationType>")
                sbContent.Append("<PermitNumber>" & liInPaymentPermit.HeaderPermitNumber & "</PermitNumber>")
                sbContent.Append("<PermitApprovalDate>" & liInPaymentPermit.HeaderApprovalDate & "</PermitApprovalDate>")
                sbContent.Append("<PreviousPermitNumber>" & liInPaymentPermit.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<ImporterPartyName>" & str & "</ImporterPartyName>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<ExporterPartyName>" & str & "</ExporterPartyName>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<SupplierManufacturerName>" & str & "</SupplierManufacturerName>")

                ' The three inbound and three outbound carrier agent names become separately
                ' numbered elements, each escaped on its own. An empty source string gives an
                ' empty element in that slot.
                str = liInPaymentPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InCarrierAgentName1>" & str & "</InCarrierAgentName1>")

                str = liInPaymentPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InCarrierAgentName2>" & str & "</InCarrierAgentName2>")

                str = liInPaymentPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InCarrierAgentName3>" & str & "</InCarrierAgentName3>")


                str = liInPaymentPermit.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutCarrierAgentName1>" & str & "</OutCarrierAgentName1>")

                str = liInPaymentPermit.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutCarrierAgentName2>" & str & "</OutCarrierAgentName2>")

                str = liInPaymentPermit.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutCarrierAgentName3>" & str & "</OutCarrierAgentName3>")

                str = liInPaymentPermit.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InVesselFlightNumber>" & str & "</InVesselFlightNumber>")

                str = liInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InVesselName>" & str & "</InVesselName>")

                ' Some element names drop the direction prefix of their property.
                ' HeaderInCountryOfOrigin is written as CountryOfOrigin and HeaderInPortOfLoading
                ' as PortOfLoading, so readers of the file look for the shorter names.
                str = liInPaymentPermit.HeaderInCountryOfOrigin.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<CountryOfOrigin>" & str & "</CountryOfOrigin>")

                str = liInPaymentPermit.HeaderInPortOfLoading.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<PortOfLoading>" & str & "</PortOfLoading>")

                str = liInPaymentPermit.HeaderInMAWBOBL.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InMAWBOBL>" & str & "</InMAWBOBL>")

                str = liInPaymentPermit.HeaderInHAWBHBL.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<InHAWBHBL>" & str & "</InHAWBHBL>")

                str = liInPaymentPermit.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutVesselFlightNumber>" & str & "</OutVesselFlightNumber>")

                str = liInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutVesselName>" & str & "</OutVesselName>")

                ' Likewise, HeaderOutCountryOfDestination and HeaderOutPortOfDischarge are written
                ' as CountryOfDestination and PortOfDischarge.
                str = liInPaymentPermit.HeaderOutCountryOfDestination.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<CountryOfDestination>" & str & "</CountryOfDestination>")

                str = liInPaymentPermit.HeaderOutPortOfDischarge.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<PortOfDischarge>" & str & "</PortOfDischarge>")

                str = liInPaymentPermit.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutMAWBOBL>" & str & "</OutMAWBOBL>")

                str = liInPaymentPermit.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<OutHAWBHBL>" & str & "</OutHAWBHBL>")

                str = liInPaymentPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<PlaceOfRelease>" & str & "</PlaceOfRelease>")

                str = liInPaymentPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<PlaceOfReceipt>" & str & "</PlaceOfReceipt>")

                ' The totals, item count, GST rate and certificate number go in unescaped. Their
                ' text comes from VB's & conversion of each property, so number formatting such as
                ' decimal places is set by those properties, not by this method.
                sbContent.Append("<TotalCustomsDutyAmount>" & liInPaymentPermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                sbContent.Append("<TotalExciseDutyAmount>" & liInPaymentPermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                sbContent.Append("<TotalCIFFOB>" & liInPaymentPermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                sbContent.Append("<TotalGST>" & liInPaymentPermit.HeaderTotalGST & "</TotalGST>")
                sbContent.Append("<TotalAmountPaid>" & liInPaymentPermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                sbContent.Append("<TotalNumberOfItems>" & liInPaymentPermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                sbContent.Append("<GSTRate>" & liInPaymentPermit.HeaderGSTRate & "</GSTRate>")
                sbContent.Append("<CertificateNumber>" & liInPaymentPermit.HeaderCertificateNumber & "</CertificateNumber>")
                sbContent.Append("</TradeNetMessage>")
                ' Progress advances once per permit, after its record is complete.
                objProgressbar.PerformStep()
            Next


            ' The root is closed only after every permit has been appended; a failure inside the
            ' loop leaves nothing written to disk.
            sbContent.Append("</SubmittedDeclarationReport>")

            '' Write to XML File.
            strFinal = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & "SubmittedDeclarationReport.xml"

            ' Fixed file name: each run overwrites the previous submitted-declaration report.
            If (System.IO.File.Exists(strFinal) = True) Then
                File.Delete(strFinal)
            End If

            objFileWriter = New StreamWriter(strFinal)
            objFileWriter.Write(sbContent)
            objFileWriter.Close()

        Catch ex As Exception
            ' The exception reaches the caller after the Finally block has closed the connection.
            Throw ex
        Finally

            sqlDbConn.Close()
            ' Only the local ByVal reference is cleared.
            objInPaymentPermits = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes OutTrayReport.xml. A ReportHeader holds the CR number, up to three company name lines
    ''' read from ttec_party, and the escaped user ID. After it comes one record per message with
    ''' job number, message type and creation date. Unlike the in-tray writers, it takes no progress
    ''' bar. The three name lookups run one after another on one open connection.
    ''' </summary>
    Public Shared Sub writeOutTray(ByVal objTradeMessages As TradEPermit.UC.TradeNetMessages, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageStatus As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)

        Dim sbSql As New StringBuilder
        '*** Variables
        Dim strSql As String
        Dim iterationCount As Integer = 0
        Dim strFinal As String = ""
        Dim sbContent As New StringBuilder
        Dim objFileWriter As StreamWriter
        Dim sqlDbConn As SqlConnection
        Dim sqlCmd As SqlCommand

        strSql = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")

        sqlDbConn = New SqlConnection(strSql)
        sqlCmd = New SqlCommand

        Try
            sqlDbConn.Open()
            sqlCmd.Connection = sqlDbConn
            ' The 120 is in seconds, so each name lookup may run for up to two minutes before
            ' SqlCommand raises a timeout.
            sqlCmd.CommandTimeout = 120

            'Define From and To Date
            Dim strDateFrom As String = ""
            Dim strDateTo As String = ""
            ' A bound equal to MinDate becomes an empty string. Any other date becomes
            ' day/month/year with no zero padding, so day 5 and month 3 give "5/3/" followed by
            ' the year.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If


            Dim liTradeNetMessage As TradeNetMessage
            Dim strCompanyName As String = ""

            sbContent.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sbContent.Append("<OutTrayReport>")
            sbContent.Append("<ReportHeader>")
            sbContent.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")
            ' The parameter is added once and reused by all three queries, because changing
            ' CommandText keeps the Parameters collection. If(..., "") replaces a Nothing CR
            ' number with an empty string, so the parameter always carries a value.
            sqlCmd.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
            sqlCmd.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' ExecuteScalar returns the first column of the first matching row, or Nothing when no
            ' party matches. In that case the empty CompanyName1 element is written.
            strCompanyName = sqlCmd.ExecuteScalar
            If Not strCompanyName Is Nothing Then
                'Escape Char for '&' when come across special char
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")

                sbContent.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                sbContent.Append("<CompanyName1></CompanyName1>")
            End If
            sqlCmd.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast turns both a missing row and a NULL column, which arrives as DBNull, into
            ' Nothing, so either case gives an empty CompanyName2 element.
            strCompanyName = TryCast(sqlCmd.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                'Escape Char for '&' when come across special char
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")

                sbContent.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                sbContent.Append("<CompanyName2></CompanyName2>")
            End If
            sqlCmd.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' The third name part follows the same rule: no row or a NULL column gives an empty
            ' CompanyName3.
            strCompanyName = TryCast(sqlCmd.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                'Escape Char for '&' when come across special char
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")

                sbContent.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                sbContent.Append("<CompanyName3></CompanyName3>")
            End If

            'Escape Char for '&' when come across special char
            Dim str As String
            ' strUserID is the caller's argument, not a value read from the messages, and it must
            ' not be Nothing because Replace is called on it directly.
            str = strUserID.Replace("&", "&amp;").Trim()
            str = str.Replace(Chr(34), "&quot;")
            str = str.Replace("'", "&apos;")
            str = str.Replace("<", "&lt;")
            str = str.Replace(">", "&gt;")

            sbContent.Append("<UserID>" & str & "</UserID>")
            sbContent.Append("</ReportHeader>")


            ' Messages are written in enumeration order with their fields unescaped. An empty
            ' collection leaves only the ReportHeader inside the root.
            For Each liTradeNetMessage In objTradeMessages
                iterationCount += 1
                sbContent.Append("<TradeNetMessage>")
                sbContent.Append("<JobNumber>" & liTradeNetMessage.JobNumber & "</JobNumber>")
                sbContent.Append("<MessageType>" & liTradeNetMessage.MessageType & "</MessageType>")
                sbContent.Append("<DateCreated>" & liTradeNetMessage.DateCreated & "</DateCreated>")
                sbContent.Append("</TradeNetMessage>")
            Next


            sbContent.Append("</OutTrayReport>")

            '' Write to XML File.
            strFinal = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & "OutTrayReport.xml"

            ' Fixed file name: each run replaces the previous out-tray report.
            If (System.IO.File.Exists(strFinal) = True) Then
                File.Delete(strFinal)
            End If

            objFileWriter = New StreamWriter(strFinal)
            objFileWriter.Write(sbContent)
            objFileWriter.Close()

        Catch ex As Exception
            ' The exception reaches the caller after the Finally block closes the connection.
            Throw ex
        Finally

            ' The connection closes here whether the lookups succeeded or not.
            sqlDbConn.Close()
            ' Only the method's own ByVal reference is cleared.
            objTradeMessages = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes PermitConditionReport.xml. The ReportHeader is like the out-tray one but has DateFrom
    ''' and DateTo in place of the user ID, and one record follows per permit. Each record uses the
    ''' same element name as the document root, so PermitConditionReport elements sit one level
    ''' inside a PermitConditionReport root, and readers must tell them apart by depth. The supplied
    ''' condition code is copied into every record.
    ''' </summary>
    Public Shared Sub writePermitConditionSearchXML(ByVal objInPaymentPermits As TradEPermit.UC.InPaymentPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strPermitConditionCode As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)

        Dim sbSql As New StringBuilder
        '*** Variables
        Dim strSql As String
        Dim iterationCount As Integer = 0
        Dim strFinal As String = ""
        Dim sbContent As New StringBuilder
        Dim objFileWriter As StreamWriter
        Dim sqlDbConn As SqlConnection
        Dim sqlCmd As SqlCommand

        strSql = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")

        sqlDbConn = New SqlConnection(strSql)
        sqlCmd = New SqlCommand

        Try
            sqlDbConn.Open()
            sqlCmd.Connection = sqlDbConn
            sqlCmd.CommandTimeout = 120

            'Define From and To Date
            Dim strDateFrom As String = ""
            Dim strDateTo As String = ""
            ' Same conversion as the out-tray report: MinDate gives an empty string, and other
            ' dates give unpadded day/month/year.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If

            Dim liInPaymentPermit As InPaymentPermit
            Dim strCompanyName As String = ""

            sbContent.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sbContent.Append("<PermitConditionReport>")
            sbContent.Append("<ReportHeader>")
            sbContent.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")
            ' One parameter serves all three name queries below; a Nothing CR number is sent as an
            ' empty string.
            sqlCmd.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
            sqlCmd.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' No matching party gives Nothing here, and an empty CompanyName1 element is written.
            strCompanyName = sqlCmd.ExecuteScalar
            If Not strCompanyName Is Nothing Then
                'Escape Char for '&' when come across special char
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")

                sbContent.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                sbContent.Append("<CompanyName1></CompanyName1>")
            End If
            sqlCmd.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast maps both a missing row and a DBNull column to Nothing.
            strCompanyName = TryCast(sqlCmd.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                'Escape Char for '&' when come across special char
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")

                sbContent.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                sbContent.Append("<CompanyName2></CompanyName2>")
            End If
            sqlCmd.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = TryCast(sqlCmd.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                'Escape Char for '&' when come across special char
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")

                sbContent.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                sbContent.Append("<CompanyName3></CompanyName3>")
            End If
            ' The date strings built above go into the header, so a MinDate bound shows up as an
            ' empty DateFrom or DateTo element.
            sbContent.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            sbContent.Append("<DateTo>" & strDateTo & "</DateTo>")
            sbContent.Append("</ReportHeader>")

            Dim str As String
            ' Here JobNumber and PermitNumber are escaped too, so for every permit those two
            ' properties must not be Nothing.
            For Each liInPaymentPermit In objInPaymentPermits
                sbContent.Append("<PermitConditionReport>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderJobNumber.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<JobNumber>" & str & "</JobNumber>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderPermitNumber.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<PermitNumber>" & str & "</PermitNumber>")
                ' ApprovalDate is concatenated unescaped, so its text is the & conversion of that
                ' property.
                sbContent.Append("<ApprovalDate>" & liInPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<MessageType>" & str & "</MessageType>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<DeclarationType>" & str & "</DeclarationType>")
                'Escape Char for '&' when come across special char
                str = liInPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<UserID>" & str & "</UserID>")
                'Escape Char for '&' when come across special char
                str = strPermitConditionCode.Replace("&", "&amp;").Trim()
                str = str.Replace(Chr(34), "&quot;")
                str = str.Replace("'", "&apos;")
                str = str.Replace("<", "&lt;")
                str = str.Replace(">", "&gt;")
                sbContent.Append("<PermitConditionCode>" & str & "</PermitConditionCode>")
                sbContent.Append("</PermitConditionReport>")
            Next


            ' This closes the root opened before the header, after the last inner element of the
            ' same name.
            sbContent.Append("</PermitConditionReport>")

            '' Write to XML File.
            strFinal = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & "PermitConditionReport.xml"

            ' Fixed file name: each run replaces the previous permit-condition report.
            If (System.IO.File.Exists(strFinal) = True) Then
                File.Delete(strFinal)
            End If

            objFileWriter = New StreamWriter(strFinal)
            objFileWriter.Write(sbContent)
            objFileWriter.Close()

        Catch ex As Exception
            ' The exception reaches the caller after the Finally block has run.
            Throw ex
        Finally

            ' The connection closes here on success and on failure alike.
            sqlDbConn.Close()
            ' Only the local ByVal reference is cleared; the caller keeps its collection.
            objInPaymentPermits = Nothing
        End Try

    End Sub
End Class
