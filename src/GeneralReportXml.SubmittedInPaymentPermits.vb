' Builds a submitted-declaration report as one XML document and writes it to a fixed file name in
' the database directory. It first opens a SQL connection and formats the two date bounds. It then
' reads the company's three name lines by CR number and writes the header. Next it appends one
' TradeNetMessage element per permit while adding five header amounts into running totals. Finally
' it writes those totals in a footer and replaces the file on disk. The connection is closed in
' the Finally block, and any exception is passed on to the caller.
Option Strict Off
Option Explicit On

Imports System.Text
Imports CalnoRix.Utilities
Imports System.Data.SqlClient
Imports System.IO


Partial Public Class GeneralReportXml

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create specific XML file
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As TradEPermit.UC.InPaymentPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)
        ' The whole document is built in memory and touches the disk only at the end. A failure
        ' while querying or building therefore leaves any earlier report file in place.
        Dim sb As New StringBuilder
        Dim strDate As String = ""
        ' The five running totals are held as strings seeded with "0.00", so Val reads zero when
        ' the first permit is added.
        Dim strTotalCustomsDutyAmount As String = "0.00"
        Dim strTotalExciseDutyAmount As String = "0.00"
        Dim strTotalCiffobAmount As String = "0.00"
        Dim strTotalGstAmount As String = "0.00"
        Dim strTotalAmountPaid As String = "0.00"
        Dim intCount As Integer = 0
        Dim sbMessage As New StringBuilder
        Dim strCompanyName As String = ""

        ' The connection is created before the Try block. An error while building it reaches the
        ' caller without running the Finally block.
        Dim sqlConn As SqlConnection = New SqlConnection(CalnoRixRegReader.getConnString("SQLEXPRESS", ""))
        Dim sqlComm As New SqlCommand
        Try
            sqlConn.Open()
            sqlComm.Connection = sqlConn
            ' The 120-second timeout set on this one command applies to all three company-name
            ' queries below.
            sqlComm.CommandTimeout = 120
            Dim strFromDate As String = ""
            Dim strToDate As String = ""

            ' Convert date formart
            If dteDateFrom = CalnoRixConstant.MinDate() Then
                strFromDate = ""
            Else
                ' The parts are joined without zero padding in day/month/year order, so day 5 of
                ' month 3 starts as "5/3/" followed by the full year.
                strFromDate = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            ' Convert date formart
            If dteDateTo = CalnoRixConstant.MinDate() Then
                strToDate = ""
            Else
                strToDate = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If

            ' Elements are appended with no line breaks or indentation, so the file holds the
            ' whole document on a single line.
            sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            ' The root element opened here holds the ReportHeader, then one TradeNetMessage per
            ' permit, then the ReportFooter, and is closed just before the file is written.
            sb.Append("<SubmittedDeclarationReport>")
            sb.Append("<ReportHeader>")
            sb.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")
            ' The parameter is added once and reused by all three name queries, which change only
            ' CommandText. A null CR number is sent as an empty string, so no row is expected to
            ' match.
            sqlComm.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
            sqlComm.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast turns both "no row" (Nothing from ExecuteScalar) and a NULL column (DBNull)
            ' into Nothing, and either case writes an empty CompanyName1 element.
            strCompanyName = TryCast(sqlComm.ExecuteScalar, String)
            If strCompanyName IsNot Nothing Then
                ' The ampersand has to be replaced before the other four characters. If it came
                ' later, the "&" inside the entities added for quotes and angle brackets would be
                ' escaped a second time, giving "&amp;lt;" and similar. The same order is used for
                ' every escaped field below.
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                sb.Append("<CompanyName1></CompanyName1>")
            End If
            ' This reuses the same command and its CR number parameter, with only the selected
            ' column changed.
            sqlComm.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = TryCast(sqlComm.ExecuteScalar, String)
            If strCompanyName IsNot Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                sb.Append("<CompanyName2></CompanyName2>")
            End If
            ' This takes the third name line the same way; a missing row or NULL value again gives
            ' an empty element.
            sqlComm.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = TryCast(sqlComm.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                sb.Append("<CompanyName3></CompanyName3>")
            End If
            ' The user ID is escaped with the same five replacements. strCompanyName is simply
            ' reused here as a scratch variable.
            strCompanyName = strUserID.Replace("&", "&amp;").Trim
            strCompanyName = strCompanyName.Replace("""", "&quot;")
            strCompanyName = strCompanyName.Replace("'", "&apos;")
            strCompanyName = strCompanyName.Replace("<", "&lt;")
            strCompanyName = strCompanyName.Replace(">", "&gt;")
            sb.Append("<UserID>" & strCompanyName & "</UserID>")
            ' The message type, declaration type and formatted dates are inserted as passed,
            ' without the character replacements applied to the name fields.
            sb.Append("<MessageType>" & strMessageType & "</MessageType>")
            sb.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")
            sb.Append("<DateFrom>" & strFromDate & "</DateFrom>")
            sb.Append("<DateTo>" & strToDate & "</DateTo>")
            sb.Append("</ReportHeader>")


            ' Permits are written in the order the collection enumerates them. If it is empty,
            ' only the header and a footer of zero totals are produced.
            For Each objInPaymentPermit As TradEPermit.UC.InPaymentPermit In objInPaymentPermits
                intCount += 1
                ' Each permit becomes one TradeNetMessage element whose children always appear in
                ' this fixed order.
                sb.Append("<TradeNetMessage>")
                sb.Append("<JobNumber>" & objInPaymentPermit.HeaderJobNumber & "</JobNumber>")
                sb.Append("<PermitNumber>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNumber>")
                ' The approval date is concatenated through the property's own string conversion,
                ' not the day/month/year formatting used for the header dates.
                sb.Append("<PermitApprovalDate>" & objInPaymentPermit.HeaderApprovalDate & "</PermitApprovalDate>")
                sb.Append("<PreviousPermitNumber>" & objInPaymentPermit.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")
                ' Each free-text header field below is escaped with "&" first and then trimmed.
                ' Leading and trailing spaces are removed from the escaped text before the
                ' remaining four characters are replaced.
                strCompanyName = objInPaymentPermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<ImporterPartyName1>" & strCompanyName & "</ImporterPartyName1>")
                strCompanyName = objInPaymentPermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<ImporterPartyName2>" & strCompanyName & "</ImporterPartyName2>")
                strCompanyName = objInPaymentPermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<ImporterPartyName3>" & strCompanyName & "</ImporterPartyName3>")
                strCompanyName = objInPaymentPermit.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<ExporterPartyName1>" & strCompanyName & "</ExporterPartyName1>")
                strCompanyName = objInPaymentPermit.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<ExporterPartyName2>" & strCompanyName & "</ExporterPartyName2>")
                strCompanyName = objInPaymentPermit.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<ExporterPartyName3>" & strCompanyName & "</ExporterPartyName3>")
                strCompanyName = objInPaymentPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InCarrierAgentName1>" & strCompanyName & "</InCarrierAgentName1>")
                strCompanyName = objInPaymentPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InCarrierAgentName2>" & strCompanyName & "</InCarrierAgentName2>")
                strCompanyName = objInPaymentPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InCarrierAgentName3>" & strCompanyName & "</InCarrierAgentName3>")
                strCompanyName = objInPaymentPermit.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutCarrierAgentName1>" & strCompanyName & "</OutCarrierAgentName1>")
                strCompanyName = objInPaymentPermit.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutCarrierAgentName2>" & strCompanyName & "</OutCarrierAgentName2>")
                strCompanyName = objInPaymentPermit.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutCarrierAgentName3>" & strCompanyName & "</OutCarrierAgentName3>")
                strCompanyName = objInPaymentPermit.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<SupplierManufacturerName>" & strCompanyName & "</SupplierManufacturerName>")
                strCompanyName = objInPaymentPermit.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InVesselFlightNumber>" & strCompanyName & "</InVesselFlightNumber>")
                strCompanyName = objInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InVesselName>" & strCompanyName & "</InVesselName>")
                ' Country and port values are appended as they stand, unlike the surrounding
                ' vessel and bill fields, which are escaped.
                sb.Append("<CountryOfOrigin>" & objInPaymentPermit.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                sb.Append("<PortOfLoading>" & objInPaymentPermit.HeaderInPortOfLoading & "</PortOfLoading>")
                strCompanyName = objInPaymentPermit.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InMAWBOBL>" & strCompanyName & "</InMAWBOBL>")
                strCompanyName = objInPaymentPermit.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<InHAWBHBL>" & strCompanyName & "</InHAWBHBL>")
                strCompanyName = objInPaymentPermit.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutVesselFlightNumber>" & strCompanyName & "</OutVesselFlightNumber>")
                strCompanyName = objInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutVesselName>" & strCompanyName & "</OutVesselName>")
                sb.Append("<CountryOfDestination>" & objInPaymentPermit.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                sb.Append("<PortOfDischarge>" & objInPaymentPermit.HeaderOutPortOfDischarge & "</PortOfDischarge>")
                strCompanyName = objInPaymentPermit.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutMAWBOBL>" & strCompanyName & "</OutMAWBOBL>")
                strCompanyName = objInPaymentPermit.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<OutHAWBHBL>" & strCompanyName & "</OutHAWBHBL>")
                strCompanyName = objInPaymentPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<PlaceOfRelease>" & strCompanyName & "</PlaceOfRelease>")
                strCompanyName = objInPaymentPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                sb.Append("<PlaceOfReceipt>" & strCompanyName & "</PlaceOfReceipt>")
                ' The five amounts are written per permit exactly as the permit holds them. The
                ' same values are added into the running totals just below.
                sb.Append("<TotalCustomsDutyAmount>" & objInPaymentPermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                sb.Append("<TotalExciseDutyAmount>" & objInPaymentPermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                sb.Append("<TotalCIFFOB>" & objInPaymentPermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                sb.Append("<TotalGST>" & objInPaymentPermit.HeaderTotalGST & "</TotalGST>")
                sb.Append("<TotalAmountPaid>" & objInPaymentPermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                sb.Append("<TotalNumberOfItems>" & objInPaymentPermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                sb.Append("<GSTRate>" & objInPaymentPermit.HeaderGSTRate & "</GSTRate>")
                sb.Append("<CertificateNumber>" & objInPaymentPermit.HeaderCertificateNumber & "</CertificateNumber>")
                ' Val reads the leading numeric part with a period as the decimal point, and
                ' invariant formatting writes the sum back with a period, so the next Val reads it
                ' the same way. For example, "0.00" plus "12.50" gives "12.5", then plus "3.25"
                ' gives "15.75". An empty amount adds zero, and "12.5abc" adds 12.5.
                strTotalCustomsDutyAmount = (Val(strTotalCustomsDutyAmount) + Val(objInPaymentPermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalExciseDutyAmount = (Val(strTotalExciseDutyAmount) + Val(objInPaymentPermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalCiffobAmount = (Val(strTotalCiffobAmount) + Val(objInPaymentPermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalGstAmount = (Val(strTotalGstAmount) + Val(objInPaymentPermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' The other header fields, such as item count and GST rate, are written per permit
                ' but are not summed.
                strTotalAmountPaid = (Val(strTotalAmountPaid) + Val(objInPaymentPermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                ' The closing tag is appended after the totals are updated, so each permit's
                ' element is complete before the next one begins.
                sb.Append("</TradeNetMessage>")
            Next

            ' The footer holds only grand totals taken from the running strings accumulated in the
            ' loop.
            sb.Append("<ReportFooter>")
            ' The "#.00" pattern always shows two decimals but drops a leading zero and adds no
            ' grouping. So 15.75 gives "15.75", 1234.5 gives "1234.50", 0.5 gives ".50", and a
            ' zero total gives ".00".
            sb.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strTotalCustomsDutyAmount), "#.00") & "</GrandTotalCustomsDutyAmount>")
            sb.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strTotalExciseDutyAmount), "#.00") & "</GrandTotalExciseDutyAmount>")
            sb.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strTotalCiffobAmount), "#.00") & "</GrandTotalCIFFOBAmount>")
            sb.Append("<GrandTotalGSTAmount>" & Format(Val(strTotalGstAmount), "#.00") & "</GrandTotalGSTAmount>")
            sb.Append("<GrandTotalAmountPaid>" & Format(Val(strTotalAmountPaid), "#.00") & "</GrandTotalAmountPaid>")
            sb.Append("</ReportFooter>")

            sb.Append("</SubmittedDeclarationReport>")

            Dim strXmlFile As String
            ' The directory string is joined to the file name without a separator, so it must
            ' already end with one for the report to land inside the directory.
            strXmlFile = CalnoRixRegReader.getDatabaseDirectory() & "SubmittedDeclarationReport.xml"
            ' Each run replaces the report at this fixed name, so only the output of the latest
            ' call remains.
            If File.Exists(strXmlFile) Then File.Delete(strXmlFile)
            ' create xml file
            Using xmlFile As New StreamWriter(strXmlFile)
                ' StreamWriter writes UTF-8 by default, which matches the encoding named in the
                ' XML declaration at the start of the document.
                xmlFile.Write(sb)
                ' The Using block disposes the writer as well, so the file is flushed and closed
                ' even if Write throws.
                xmlFile.Close()
            End Using


        Catch ex As Exception
            ' The exception reaches the caller, and the Finally block still runs first.
            Throw (ex)
        Finally
            ' The connection is closed on both success and failure, after the file has been
            ' written or the error raised.
            sqlConn.Close()
            ' Dispose
            objInPaymentPermits = Nothing
        End Try
    End Sub

End Class
