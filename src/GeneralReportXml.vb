' Builds a GST duty report as XML text from a collection of inbound payment permits and writes it
' to GSTDutyReport.xml in the database directory. Two overloads of writeGSTDuty do the same work:
' one takes InPaymentPermits and the other takes InPaymentUpdatePermits. Each overload opens a SQL
' connection and reads the company's three name lines from ttec_party by CR number into a report
' header. It then appends one TradeNetMessage element per permit and adds that permit's money
' fields to running totals. After the loop the totals are formatted into a report footer, and the
' document replaces any earlier file on disk. The connection is closed in Finally whether or not
' any step failed.
Imports TradEPermit.UC
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO
Imports CalnoRix.Utilities
Imports System.Text


Partial Public Class GeneralReportXml

    ''' <summary>
    ''' The whole document is assembled in one StringBuilder and is written to disk only after the
    ''' permit loop ends. Suppose an exception comes from the database queries, from a permit field
    ''' that is Nothing, or from anywhere else before the delete step. In that case an earlier
    ''' GSTDutyReport.xml is left as it was. The method returns nothing, so its only output is that
    ''' file.
    ''' </summary>
    Public Shared Sub writeGSTDuty(ByVal objInPaymentPermits As TradEPermit.UC.InPaymentPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strPermitApprovalCode As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        '----------------------------------------------------------------------------------------------------------'
        'History -----------------------------------------------------------------------------------------------'
        'v4.1.0.3'
        'Date: 26 OCT 2010'
        'Details: INC0022960 - In Permit Payment GST Report - fix problem when login SysUser/SysAdmin.'
        '----------------------------------------------------------------------------------------------------------
        'v4.0.0.4'
        'Date: 24 AUG 2009'
        'Details: STP1219 GST Report Permit Printing'
        '----------------------------------------------------------------------------------------------------------'

        Dim objSqlCommand As SqlCommand
        Dim objSqlConnection As SqlConnection
        Dim strConnStr As String
        Dim strReportHeaderDateTime As String = ""

        Dim strDateFrom As String
        Dim strDateTo As String
        Dim strCompanyName As String = ""

        Dim sbSqlCommandString As System.Text.StringBuilder
        Dim strXml As New StringBuilder
        Dim strTemp As String
        Dim intRecordNumber As Integer = 0
        ' The five running totals are kept as strings. Each loop pass re-parses them with Val,
        ' adds the permit's value and stores the result back as text. The starting value "0.00"
        ' parses to 0.
        Dim strTotalCustomsDutyAmount As String = "0.00"
        Dim strTotalExciseDutyAmount As String = "0.00"
        Dim strTotalFOBCIFAmount As String = "0.00"
        Dim strTotalGSTAmount As String = "0.00"
        Dim strTotalAmountPaid As String = "0.00"

        sbSqlCommandString = New System.Text.StringBuilder

        ' The connection string is read through the registry helper for the SQLEXPRESS name. The
        ' connection is created outside Try but opened inside it, so the Finally block can close
        ' it on every path, including when Open itself throws.
        strConnStr = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        objSqlConnection = New SqlConnection(strConnStr)
        objSqlCommand = New SqlCommand

        Try
            objSqlConnection.Open()
            objSqlCommand.Connection = objSqlConnection
            ' The 120-second timeout applies to each of the three scalar queries below, because
            ' they all run on this one command object.
            objSqlCommand.CommandTimeout = 120
            ' The parameter is added once and reused by all three company-name queries, since only
            ' CommandText changes between them. A Nothing CR number is bound as an empty string,
            ' so the parameter always has a value.
            objSqlCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))

            '------Date------"
            strDateFrom = ""
            ' A date equal to the MinDate constant means no lower bound was chosen, and it
            ' produces an empty DateFrom element.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                ' The date text is built by hand as day/month/year with no leading zeros. For
                ' example, day 7 of month 4 gives text starting "7/4/", followed by the full year.
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            strDateTo = ""
            ' The same sentinel rule and day/month/year layout apply to the upper bound.
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If


            '---------------------------------------------------------------------
            'Begin building xml data file here
            '---------------------------------------------------------------------
            strXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            ' The document has a GSTDutyReport root holding one ReportHeader, then one
            ' TradeNetMessage per permit, then one ReportFooter. The whole thing is written as a
            ' single line with no whitespace between elements.
            strXml.Append("<GSTDutyReport>")
            strXml.Append("<ReportHeader>")
            ' The approval code and CR number are written exactly as passed in, without the
            ' character replacement that the name fields get.
            strXml.Append("<PermitApprovalCode>" & strPermitApprovalCode & "</PermitApprovalCode>")
            strXml.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")

            ' ExecuteScalar returns the first column of the first matching row. If several party
            ' rows share the CR number, only one of them is used. If no row matches, the result is
            ' Nothing and the empty CompanyName1 element is written.
            objSqlCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = objSqlCommand.ExecuteScalar
            If strCompanyName IsNot Nothing Then
                ' The ampersand must be replaced first. If it came later, the "&" inside
                ' "&quot;", "&apos;", "&lt;" and "&gt;" would be escaped again, giving
                ' "&amp;lt;". For example, "A & B <Ltd>" becomes "A &amp; B &lt;Ltd&gt;". Trim
                ' runs after this first Replace, but it only removes leading and trailing
                ' white space, so the order does not change the result.
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXml.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                strXml.Append("<CompanyName1></CompanyName1>")
            End If

            objSqlCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast yields Nothing both when no row matches and when the column holds NULL,
            ' which comes back as DBNull. Either case leads to the empty CompanyName2 element
            ' instead of a call on a missing value.
            strCompanyName = TryCast(objSqlCommand.ExecuteScalar, String)
            If strCompanyName IsNot Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXml.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                strXml.Append("<CompanyName2></CompanyName2>")
            End If
            ' The third name line follows the same pattern, with the same empty-element result
            ' when there is no row or the value is NULL.
            objSqlCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = TryCast(objSqlCommand.ExecuteScalar, String)
            If strCompanyName IsNot Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXml.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                strXml.Append("<CompanyName3></CompanyName3>")
            End If
            ' strUserID must not be Nothing, because Replace is called on it directly. Its
            ' characters are replaced in the same order as the company name, ampersand first.
            strTemp = strUserID.Replace("&", "&amp;").Trim
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strXml.Append("<UserID>" & strTemp & "</UserID>")
            strXml.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            strXml.Append("<DateTo>" & strDateTo & "</DateTo>")
            strXml.Append("</ReportHeader>")
            ' Permits are written in the collection's enumeration order. If the collection is
            ' empty, no TradeNetMessage elements appear and every grand total in the footer comes
            ' out as ".00".
            For Each objInPaymentPermit As TradEPermit.UC.InPaymentPermit In objInPaymentPermits
                strXml.Append("<TradeNetMessage>")
                ' The job number is concatenated as its string form with no character replacement.
                ' The same holds for the dates, amounts, item count, permit number and declaration
                ' type below.
                strXml.Append("<JobNumber>" & objInPaymentPermit.HeaderJobNumber & "</JobNumber>")

                ' Each text field gets the same five replacements, ampersand first. The property
                ' must not be Nothing, since Replace is called on it directly. Because Trim
                ' follows the first Replace, a value made only of spaces becomes an empty element.
                strTemp = objInPaymentPermit.HeaderVesselFlightNumber.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<VesselFlightNumber>" & strTemp & "</VesselFlightNumber>")

                ' The arrival date is written in whatever string form the property converts to. It
                ' is not reshaped into the day/month/year layout used for DateFrom and DateTo.
                strXml.Append("<ArrivalDate>" & objInPaymentPermit.HeaderArrivalDate & "</ArrivalDate>")

                ' There are three importer name lines, each replaced and trimmed independently. An
                ' empty line produces an empty element rather than being left out.
                strTemp = objInPaymentPermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<ImporterPartyName1>" & strTemp & "</ImporterPartyName1>")

                strTemp = objInPaymentPermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<ImporterPartyName2>" & strTemp & "</ImporterPartyName2>")

                strTemp = objInPaymentPermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<ImporterPartyName3>" & strTemp & "</ImporterPartyName3>")

                ' The OBLMAWB value goes through the same replacement and trimming as the name
                ' fields.
                strTemp = objInPaymentPermit.HeaderOBLMAWB.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<OBLMAWB>" & strTemp & "</OBLMAWB>")

                strTemp = objInPaymentPermit.HeaderLoadingPort.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<LoadingPort>" & strTemp & "</LoadingPort>")

                ' The approval date is written unchanged, like the arrival date.
                strXml.Append("<ApprovalDate>" & objInPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")

                ' There are three carrier agent name lines, handled like the importer names.
                strTemp = objInPaymentPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<InCarrierAgentName1>" & strTemp & "</InCarrierAgentName1>")

                strTemp = objInPaymentPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<InCarrierAgentName2>" & strTemp & "</InCarrierAgentName2>")

                strTemp = objInPaymentPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<InCarrierAgentName3>" & strTemp & "</InCarrierAgentName3>")

                ' The place of release and place of receipt below are both replaced and trimmed
                ' before being written.
                strTemp = objInPaymentPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<PlaceOfRelease>" & strTemp & "</PlaceOfRelease>")

                strTemp = objInPaymentPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<PlaceOfReceipt>" & strTemp & "</PlaceOfReceipt>")

                ' The per-permit amounts are written as the properties give them. The footer
                ' totals are computed separately from these same values through Val, so the text
                ' shown here is not reformatted to two decimals.
                strXml.Append("<TotalCustomsDutyAmount>" & objInPaymentPermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                strXml.Append("<TotalExciseDutyAmount>" & objInPaymentPermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                strXml.Append("<TotalGST>" & objInPaymentPermit.HeaderTotalGST & "</TotalGST>")
                strXml.Append("<TotalCIFFOB>" & objInPaymentPermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                strXml.Append("<TotalAmountPaid>" & objInPaymentPermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                ' The item count is written for each permit but is not added to any grand total.
                strXml.Append("<TotalNumberOfItems>" & objInPaymentPermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")

                ' The permit number and declaration type are the last fields of each
                ' TradeNetMessage, written without change.
                strXml.Append("<PermitNumber>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNumber>")
                strXml.Append("<DeclarationType>" & objInPaymentPermit.HeaderDeclarationType & "</DeclarationType>")

                '------Grand Total-------'
                strTotalCustomsDutyAmount = (Val(strTotalCustomsDutyAmount) + Val(objInPaymentPermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Val reads only the leading number, with "." as the decimal point, and returns 0
                ' for empty text. Writing each sum back with InvariantCulture keeps the "." so the
                ' next Val reads the whole value. For example, "0.00" plus "12.50" gives "12.5",
                ' and adding "7.25" then gives "19.75". A comma-decimal culture would store
                ' "12,5", which Val would read back as 12.
                strTotalExciseDutyAmount = (Val(strTotalExciseDutyAmount) + Val(objInPaymentPermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalFOBCIFAmount = (Val(strTotalFOBCIFAmount) + Val(objInPaymentPermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalGSTAmount = (Val(strTotalGSTAmount) + Val(objInPaymentPermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalAmountPaid = (Val(strTotalAmountPaid) + Val(objInPaymentPermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                ' Each permit element is closed only after its amounts have been added to the
                ' totals.
                strXml.Append("</TradeNetMessage>")
            Next
            strXml.Append("<ReportFooter>")
            ' Format with "#.00" rounds to two decimals and drops a zero integer part. So 19.75
            ' gives "19.75", 0.5 gives ".50" and 0 gives ".00". Rounding happens only here, after
            ' all permits have been summed.
            strXml.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strTotalCustomsDutyAmount), "#.00") & "</GrandTotalCustomsDutyAmount>")
            strXml.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strTotalExciseDutyAmount), "#.00") & "</GrandTotalExciseDutyAmount>")
            strXml.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strTotalFOBCIFAmount), "#.00") & "</GrandTotalCIFFOBAmount>")
            strXml.Append("<GrandTotalGSTAmount>" & Format(Val(strTotalGSTAmount), "#.00") & "</GrandTotalGSTAmount>")
            strXml.Append("<GrandTotalAmountPaid>" & Format(Val(strTotalAmountPaid), "#.00") & "</GrandTotalAmountPaid>")
            strXml.Append("</ReportFooter>")

            ' The root element is closed last. Only after that is the file path worked out.
            strXml.Append("</GSTDutyReport>")

            Dim strDBdir As String
            Dim strXmlFile As String

            ' The file name is appended directly to the database directory text, so that text has
            ' to end with a path separator.
            strDBdir = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory
            strXmlFile = strDBdir & "GSTDutyReport.xml"

            ' Any earlier report is removed only after the full XML has been built. A run that
            ' fails partway through building therefore leaves the old file in place.
            If File.Exists(strXmlFile) Then
                File.Delete(strXmlFile)
            End If

            ' StreamWriter's default encoding is UTF-8, which matches the encoding named in the
            ' XML declaration. Close flushes the buffered text to the file.
            Dim sw As StreamWriter = New StreamWriter(strXmlFile)
            sw.Write(strXml)
            sw.Close()

        Catch ex As Exception
            ' The exception is passed on to the caller, and the Finally block still runs first.
            Throw ex
        Finally
            ' Close runs on success and on failure. It is harmless when the connection never
            ' opened, because SqlConnection.Close on a closed connection does nothing.
            objSqlConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' This overload does the same work as the one above, but enumerates InPaymentUpdatePermits and
    ''' reads the same Header properties from each InPaymentUpdatePermit. Both overloads write to
    ''' the same fixed GSTDutyReport.xml, so whichever one runs last determines the file's contents.
    ''' </summary>
    Public Shared Sub writeGSTDuty(ByVal objInPaymentUpdatePermits As TradEPermit.UC.InPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strPermitApprovalCode As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, ByRef objProgressbar As System.Windows.Forms.ToolStripProgressBar)
        '----------------------------------------------------------------------------------------------------------'
        'History -----------------------------------------------------------------------------------------------'
        'v4.1.0.3'
        'Date: 26 OCT 2010'
        'Details: INC0022960 - In Permit Payment GST Report - fix problem when login SysUser/SysAdmin.'
        '----------------------------------------------------------------------------------------------------------
        'v4.0.0.4'
        'Date: 24 AUG 2009'
        'Details: STP1219 GST Report Permit Printing'
        '----------------------------------------------------------------------------------------------------------'

        Dim objSqlCommand As SqlCommand
        Dim objSqlConnection As SqlConnection
        Dim strConnStr As String
        Dim strReportHeaderDateTime As String = ""

        Dim strDateFrom As String
        Dim strDateTo As String
        Dim strCompanyName As String = ""

        Dim sbSqlCommandString As System.Text.StringBuilder
        Dim strXml As New StringBuilder
        Dim strTemp As String
        Dim intRecordNumber As Integer = 0
        Dim strTotalCustomsDutyAmount As String = "0.00"
        Dim strTotalExciseDutyAmount As String = "0.00"
        Dim strTotalFOBCIFAmount As String = "0.00"
        Dim strTotalGSTAmount As String = "0.00"
        Dim strTotalAmountPaid As String = "0.00"

        sbSqlCommandString = New System.Text.StringBuilder

        ' The connection is set up in the same way: created here and opened inside Try so that
        ' Finally always closes it.
        strConnStr = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        objSqlConnection = New SqlConnection(strConnStr)
        objSqlCommand = New SqlCommand

        Try
            objSqlConnection.Open()
            objSqlCommand.Connection = objSqlConnection
            objSqlCommand.CommandTimeout = 120
            ' One shared parameter serves the three name queries, and a Nothing CR number is bound
            ' as empty text.
            objSqlCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))

            '------Date------"
            strDateFrom = ""
            ' A date equal to the MinDate constant means no bound was chosen and produces an empty
            ' element. Otherwise the text is built as unpadded day/month/year.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            strDateTo = ""
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                ' For example, a DateTo on day 31 of month 12 produces text starting "31/12/".
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If


            '---------------------------------------------------------------------
            'Begin building xml data file here
            '---------------------------------------------------------------------
            strXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            strXml.Append("<GSTDutyReport>")
            strXml.Append("<ReportHeader>")
            strXml.Append("<PermitApprovalCode>" & strPermitApprovalCode & "</PermitApprovalCode>")
            strXml.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")

            objSqlCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' The first company name line uses the same escape order as the others, with the
            ' ampersand first.
            strCompanyName = objSqlCommand.ExecuteScalar
            If strCompanyName IsNot Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXml.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                strXml.Append("<CompanyName1></CompanyName1>")
            End If

            objSqlCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' When there is no row or the column is NULL, TryCast gives Nothing and the empty
            ' CompanyName2 element is written.
            strCompanyName = TryCast(objSqlCommand.ExecuteScalar, String)
            If strCompanyName IsNot Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXml.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                strXml.Append("<CompanyName2></CompanyName2>")
            End If
            objSqlCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = TryCast(objSqlCommand.ExecuteScalar, String)
            If strCompanyName IsNot Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXml.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                strXml.Append("<CompanyName3></CompanyName3>")
            End If
            ' The user ID is required to be non-Nothing here as well, because Replace is called on
            ' it directly.
            strTemp = strUserID.Replace("&", "&amp;").Trim
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strXml.Append("<UserID>" & strTemp & "</UserID>")
            strXml.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            strXml.Append("<DateTo>" & strDateTo & "</DateTo>")
            strXml.Append("</ReportHeader>")
            ' The TradeNetMessage element layout matches the other overload field for field, so a
            ' reader of the file cannot tell which overload produced it.
            For Each objInPaymentUpdatePermit As TradEPermit.UC.InPaymentUpdatePermit In objInPaymentUpdatePermits
                strXml.Append("<TradeNetMessage>")
                strXml.Append("<JobNumber>" & objInPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")

                ' Every text header field of an update permit must be non-Nothing, because each
                ' one is passed straight to Replace.
                strTemp = objInPaymentUpdatePermit.HeaderVesselFlightNumber.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<VesselFlightNumber>" & strTemp & "</VesselFlightNumber>")

                strXml.Append("<ArrivalDate>" & objInPaymentUpdatePermit.HeaderArrivalDate & "</ArrivalDate>")

                strTemp = objInPaymentUpdatePermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<ImporterPartyName1>" & strTemp & "</ImporterPartyName1>")

                strTemp = objInPaymentUpdatePermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<ImporterPartyName2>" & strTemp & "</ImporterPartyName2>")

                strTemp = objInPaymentUpdatePermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<ImporterPartyName3>" & strTemp & "</ImporterPartyName3>")

                ' The OBLMAWB, loading port, agent names and places are each replaced and trimmed
                ' in the same order as the other text fields.
                strTemp = objInPaymentUpdatePermit.HeaderOBLMAWB.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<OBLMAWB>" & strTemp & "</OBLMAWB>")

                strTemp = objInPaymentUpdatePermit.HeaderLoadingPort.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<LoadingPort>" & strTemp & "</LoadingPort>")

                strXml.Append("<ApprovalDate>" & objInPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")

                strTemp = objInPaymentUpdatePermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<InCarrierAgentName1>" & strTemp & "</InCarrierAgentName1>")

                strTemp = objInPaymentUpdatePermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<InCarrierAgentName2>" & strTemp & "</InCarrierAgentName2>")

                strTemp = objInPaymentUpdatePermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<InCarrierAgentName3>" & strTemp & "</InCarrierAgentName3>")

                strTemp = objInPaymentUpdatePermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<PlaceOfRelease>" & strTemp & "</PlaceOfRelease>")

                strTemp = objInPaymentUpdatePermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace("""", "&quot;")
                strTemp = strTemp.Replace("'", "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strXml.Append("<PlaceOfReceipt>" & strTemp & "</PlaceOfReceipt>")

                ' The amounts are written unformatted here. Their rounded sums appear only in the
                ' footer.
                strXml.Append("<TotalCustomsDutyAmount>" & objInPaymentUpdatePermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                strXml.Append("<TotalExciseDutyAmount>" & objInPaymentUpdatePermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                strXml.Append("<TotalGST>" & objInPaymentUpdatePermit.HeaderTotalGST & "</TotalGST>")
                strXml.Append("<TotalCIFFOB>" & objInPaymentUpdatePermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                strXml.Append("<TotalAmountPaid>" & objInPaymentUpdatePermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                ' As in the other overload, the item count is not added to any total.
                strXml.Append("<TotalNumberOfItems>" & objInPaymentUpdatePermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")

                strXml.Append("<PermitNumber>" & objInPaymentUpdatePermit.HeaderPermitNumber & "</PermitNumber>")
                strXml.Append("<DeclarationType>" & objInPaymentUpdatePermit.HeaderDeclarationType & "</DeclarationType>")

                '------Grand Total-------'
                strTotalCustomsDutyAmount = (Val(strTotalCustomsDutyAmount) + Val(objInPaymentUpdatePermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Each running total is re-parsed with Val and stored with InvariantCulture, so
                ' "." survives between passes. For example, "19.75" plus "0.25" gives "20".
                strTotalExciseDutyAmount = (Val(strTotalExciseDutyAmount) + Val(objInPaymentUpdatePermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalFOBCIFAmount = (Val(strTotalFOBCIFAmount) + Val(objInPaymentUpdatePermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalGSTAmount = (Val(strTotalGSTAmount) + Val(objInPaymentUpdatePermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalAmountPaid = (Val(strTotalAmountPaid) + Val(objInPaymentUpdatePermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                strXml.Append("</TradeNetMessage>")
            Next
            strXml.Append("<ReportFooter>")
            ' With "#.00", a total of 20 is written as "20.00" and an empty collection gives
            ' ".00".
            strXml.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strTotalCustomsDutyAmount), "#.00") & "</GrandTotalCustomsDutyAmount>")
            strXml.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strTotalExciseDutyAmount), "#.00") & "</GrandTotalExciseDutyAmount>")
            strXml.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strTotalFOBCIFAmount), "#.00") & "</GrandTotalCIFFOBAmount>")
            strXml.Append("<GrandTotalGSTAmount>" & Format(Val(strTotalGSTAmount), "#.00") & "</GrandTotalGSTAmount>")
            strXml.Append("<GrandTotalAmountPaid>" & Format(Val(strTotalAmountPaid), "#.00") & "</GrandTotalAmountPaid>")
            strXml.Append("</ReportFooter>")

            strXml.Append("</GSTDutyReport>")

            Dim strDBdir As String
            Dim strXmlFile As String

            ' The path is the database directory followed directly by the file name, the same file
            ' the other overload writes.
            strDBdir = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory
            strXmlFile = strDBdir & "GSTDutyReport.xml"

            ' The old file is deleted only after the new document is complete in memory.
            If File.Exists(strXmlFile) Then
                File.Delete(strXmlFile)
            End If

            ' The text is written as UTF-8 to match the declaration, and Close makes sure it is
            ' flushed to disk.
            Dim sw As StreamWriter = New StreamWriter(strXmlFile)
            sw.Write(strXml)
            sw.Close()

        Catch ex As Exception
            ' Errors go back to the caller after Finally has closed the connection.
            Throw ex
        Finally
            ' The connection is closed on every path, including when Open failed and the
            ' connection never became open.
            objSqlConnection.Close()
        End Try
    End Sub

End Class
