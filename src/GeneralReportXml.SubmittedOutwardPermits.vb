' Builds a submitted-declaration report as XML text from a collection of outward permits and
' writes it to a fixed-name file in the database directory. The report header holds the company
' registration number, three company name lines read from ttec_party over a SQL connection, the
' user, the message and declaration types, and the date range. Each permit then becomes one
' TradeNetMessage element, and its five monetary totals are summed into grand totals that are
' written in a closing footer. Free-text values are XML-escaped by hand before they are appended,
' while codes, numbers and dates are appended exactly as they arrive.
Imports System
Imports System.IO
Imports System.Data.SqlClient
Imports CalnoRix.Report
Imports CalnoRix.Utilities.CalnoRixUtilities
Imports CalnoRix.Utilities.CalnoRixConstant
Imports CalnoRix.Utilities.CalnoRixRegReader
Imports TradEConnectDC.Party
Imports TradEPermit.UC
Imports TradEConnectUC


Imports System.Exception
Imports System.Xml

Partial Public Class GeneralReportXml


    ''' <summary>
    ''' Writes the whole report in one pass and returns nothing; the result exists only as the file
    ''' on disk, and each call replaces the previous file. A date equal to MinDate() means that side
    ''' of the range is open and produces an empty date element. The permit collection is only read,
    ''' and the party-name, agent, vessel and place properties of every permit must be non-Nothing,
    ''' because Replace is called on them directly.
    ''' </summary>
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As OutwardPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)

        Dim strBuilder As New Text.StringBuilder
        Dim strBuilderBody As New Text.StringBuilder
        Dim strPartyName As String = ""
        ' The connection string comes from getConnString. The connection is opened inside the Try
        ' block and closed in the Finally block, so it is released whether the report succeeds or
        ' fails.
        Dim strConnectionStringEnquiry As String = getConnString("SQLEXPRESS", "")
        Dim conEnquiry As SqlConnection = New SqlConnection(strConnectionStringEnquiry)
        Dim commandEnquiry As SqlCommand = New SqlCommand
        Dim strDateFrom As String
        Dim strDateTo As String
        Try
            conEnquiry.Open()
            commandEnquiry.Connection = conEnquiry
            ' The 120-second limit applies separately to each of the three company-name lookups
            ' below, because all of them run on this one command object.
            commandEnquiry.CommandTimeout = 120

            ' Running totals are kept as strings in invariant-culture form. Starting at "0.00"
            ' makes the first Val call read zero, and an empty permit collection leaves every
            ' grand total at zero.
            Dim grandtotCustomsDutyAmount As String = "0.00"
            Dim grandtotExciseDutyAmount As String = "0.00"
            Dim grandTotCIFFOBAmount As String = "0.00"
            Dim grandTotGSTAmount As String = "0.00"
            Dim grandTotAmountPaid As String = "0.00"
            Dim intTotalItems As Integer = 0

            ' MinDate() serves as the "no bound" marker, so an unset start date produces an empty
            ' DateFrom element instead of a formatted date.
            If dteDateFrom = MinDate() Then
                strDateFrom = ""
            Else
                ' Day comes first, then month, then year, and none of them is zero-padded. For
                ' example, day 5 of month 3 is written as "5/3/" followed by the four-digit year.
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            If dteDateTo = MinDate() Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If

            ' Chr(34) supplies the double quotes around the attribute values. The declared UTF-8
            ' encoding matches the default encoding of the StreamWriter that writes the file at
            ' the end.
            strBuilder.Append("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>")
            strBuilder.Append("<SubmittedDeclarationReport>")
            strBuilder.Append("<ReportHeader>")
            'write company info
            strBuilder.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")
            ' The parameter is added only once. All three name queries reuse it, and only
            ' CommandText changes between them, so the registration number is passed as a value
            ' and never spliced into the SQL text.
            commandEnquiry.Parameters.AddWithValue("@CompanyCRNumber", strCompanyCRNumber)
            commandEnquiry.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' ExecuteScalar returns the first column of the first matching row, and Nothing when
            ' no row matches, in which case an empty CompanyName1 element is written. If several
            ' rows share the registration number, only the first row's value is used.
            strPartyName = commandEnquiry.ExecuteScalar
            If strPartyName IsNot Nothing Then
                ' Ampersands must be escaped before the other four characters; doing it later
                ' would turn "&lt;" into "&amp;lt;". The same order is kept at every escaping
                ' block below.
                strPartyName = strPartyName.Replace("&", "&amp;").Trim()
                strPartyName = strPartyName.Replace("""", "&quot;")
                strPartyName = strPartyName.Replace("'", "&apos;")
                strPartyName = strPartyName.Replace("<", "&lt;")
                strPartyName = strPartyName.Replace(">", "&gt;")
                strBuilder.Append("<CompanyName1>" & strPartyName & "</CompanyName1>")
            Else
                strBuilder.Append("<CompanyName1></CompanyName1>")
            End If
            commandEnquiry.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast turns both a missing row and a database NULL into Nothing, so either case
            ' produces an empty CompanyName2 element rather than an exception.
            strPartyName = TryCast(commandEnquiry.ExecuteScalar, String)
            If strPartyName IsNot Nothing Then
                strPartyName = strPartyName.Replace("&", "&amp;").Trim()
                strPartyName = strPartyName.Replace("""", "&quot;")
                strPartyName = strPartyName.Replace("'", "&apos;")
                strPartyName = strPartyName.Replace("<", "&lt;")
                strPartyName = strPartyName.Replace(">", "&gt;")
                strBuilder.Append("<CompanyName2>" & strPartyName & "</CompanyName2>")
            Else
                strBuilder.Append("<CompanyName2></CompanyName2>")
            End If
            commandEnquiry.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' The third name line is read and handled the same way as the second, giving an empty
            ' CompanyName3 element when no value exists.
            strPartyName = TryCast(commandEnquiry.ExecuteScalar, String)
            If strPartyName IsNot Nothing Then
                strPartyName = strPartyName.Replace("&", "&amp;").Trim()
                strPartyName = strPartyName.Replace("""", "&quot;")
                strPartyName = strPartyName.Replace("'", "&apos;")
                strPartyName = strPartyName.Replace("<", "&lt;")
                strPartyName = strPartyName.Replace(">", "&gt;")
                strBuilder.Append("<CompanyName3>" & strPartyName & "</CompanyName3>")
            Else
                strBuilder.Append("<CompanyName3></CompanyName3>")
            End If
            ' The user ID goes through the same five-step escaping as the company names. For
            ' example, an ID of "a<b" is written as "a&lt;b".
            Dim strUser As String = strUserID.Replace("&", "&amp;").Trim()
            strUser = strUser.Replace("""", "&quot;")
            strUser = strUser.Replace("'", "&apos;")
            strUser = strUser.Replace("<", "&lt;")
            strUser = strUser.Replace(">", "&gt;")
            strBuilder.Append("<UserID>" & strUser & "</UserID>")
            ' The message type and declaration type are appended exactly as the caller passed
            ' them, with no escaping.
            strBuilder.Append("<MessageType>" & strMessageType & "</MessageType>")
            strBuilder.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")
            strBuilder.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            strBuilder.Append("<DateTo>" & strDateTo & "</DateTo>")

            strBuilder.Append("</ReportHeader>")

            ' Each permit adds one TradeNetMessage element, in the order the collection enumerates
            ' them. An empty collection still yields a complete document containing only the
            ' header and a footer of zero totals.
            For Each objInPaymentPermit As OutwardPermit In objInPaymentPermits
                intTotalItems = intTotalItems + 1
                strBuilder.Append("<TradeNetMessage>")
                ' The job number, permit number, approval date and previous permit number are
                ' appended in whatever string form these properties produce, without escaping.
                strBuilder.Append("<JobNumber>" & objInPaymentPermit.HeaderJobNumber & "</JobNumber>")
                strBuilder.Append("<PermitNumber>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNumber>")
                strBuilder.Append("<PermitApprovalDate>" & objInPaymentPermit.HeaderApprovalDate & "</PermitApprovalDate>")
                strBuilder.Append("<PreviousPermitNumber>" & objInPaymentPermit.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")
                Dim strancilaryInfo As String
                ' Party names are escaped with the ampersand replaced first, then trimmed. For
                ' example, " A & B <Ltd> " becomes "A &amp; B &lt;Ltd&gt;". A Nothing value raises
                ' an exception here, which ends the report before any file is written.
                strancilaryInfo = objInPaymentPermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<ImporterPartyName1>" & strancilaryInfo & "</ImporterPartyName1>")
                strancilaryInfo = objInPaymentPermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<ImporterPartyName2>" & strancilaryInfo & "</ImporterPartyName2>")
                strancilaryInfo = objInPaymentPermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<ImporterPartyName3>" & strancilaryInfo & "</ImporterPartyName3>")
                strancilaryInfo = objInPaymentPermit.HeaderExporterPartyName1.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<ExporterPartyName1>" & strancilaryInfo & "</ExporterPartyName1>")
                strancilaryInfo = objInPaymentPermit.HeaderExporterPartyName2.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<ExporterPartyName2>" & strancilaryInfo & "</ExporterPartyName2>")
                strancilaryInfo = objInPaymentPermit.HeaderExporterPartyName3.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<ExporterPartyName3>" & strancilaryInfo & "</ExporterPartyName3>")
                ' The three in-carrier agent name lines and the three out-carrier agent name lines
                ' that follow are escaped in exactly the same way as the party names.
                strancilaryInfo = objInPaymentPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InCarrierAgentName1>" & strancilaryInfo & "</InCarrierAgentName1>")
                strancilaryInfo = objInPaymentPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InCarrierAgentName2>" & strancilaryInfo & "</InCarrierAgentName2>")
                strancilaryInfo = objInPaymentPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InCarrierAgentName3>" & strancilaryInfo & "</InCarrierAgentName3>")
                strancilaryInfo = objInPaymentPermit.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<OutCarrierAgentName1>" & strancilaryInfo & "</OutCarrierAgentName1>")
                strancilaryInfo = objInPaymentPermit.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<OutCarrierAgentName2>" & strancilaryInfo & "</OutCarrierAgentName2>")
                strancilaryInfo = objInPaymentPermit.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<OutCarrierAgentName3>" & strancilaryInfo & "</OutCarrierAgentName3>")
                ' The inbound vessel fields are escaped like the names, because they can contain
                ' free text.
                strancilaryInfo = objInPaymentPermit.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InVesselFlightNumber>" & strancilaryInfo & "</InVesselFlightNumber>")
                strancilaryInfo = objInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InVesselName>" & strancilaryInfo & "</InVesselName>")
                ' Country and port values are appended unescaped. The outbound pair at
                ' CountryOfDestination and PortOfDischarge is handled the same way.
                strBuilder.Append("<CountryOfOrigin>" & objInPaymentPermit.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                strBuilder.Append("<PortOfLoading>" & objInPaymentPermit.HeaderInPortOfLoading & "</PortOfLoading>")
                ' These two inbound reference fields, and their outbound counterparts below, are
                ' escaped like the other free-text fields.
                strancilaryInfo = objInPaymentPermit.HeaderInMAWBOBL.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InMAWBOBL>" & strancilaryInfo & "</InMAWBOBL>")
                strancilaryInfo = objInPaymentPermit.HeaderInHAWBHBL.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<InHAWBHBL>" & strancilaryInfo & "</InHAWBHBL>")
                strancilaryInfo = objInPaymentPermit.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<OutVesselFlightNumber>" & strancilaryInfo & "</OutVesselFlightNumber>")
                strancilaryInfo = objInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")

                strBuilder.Append("<OutVesselName>" & strancilaryInfo & "</OutVesselName>")
                strBuilder.Append("<CountryOfDestination>" & objInPaymentPermit.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                strBuilder.Append("<PortOfDischarge>" & objInPaymentPermit.HeaderOutPortOfDischarge & "</PortOfDischarge>")
                strancilaryInfo = objInPaymentPermit.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<OutMAWBOBL>" & strancilaryInfo & "</OutMAWBOBL>")
                strancilaryInfo = objInPaymentPermit.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<OutHAWBHBL>" & strancilaryInfo & "</OutHAWBHBL>")
                ' The place of release and the place of receipt are escaped, and they complete the
                ' per-permit text fields.
                strancilaryInfo = objInPaymentPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<PlaceOfRelease>" & strancilaryInfo & "</PlaceOfRelease>")
                strancilaryInfo = objInPaymentPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim()
                strancilaryInfo = strancilaryInfo.Replace("""", "&quot;")
                strancilaryInfo = strancilaryInfo.Replace("'", "&apos;")
                strancilaryInfo = strancilaryInfo.Replace("<", "&lt;")
                strancilaryInfo = strancilaryInfo.Replace(">", "&gt;")
                strBuilder.Append("<PlaceOfReceipt>" & strancilaryInfo & "</PlaceOfReceipt>")
                ' The per-permit totals are written as raw strings. The same strings are then
                ' parsed by Val to build the grand totals, so what appears in a permit element and
                ' what is added into the footer can differ if a string holds non-numeric
                ' characters.
                strBuilder.Append("<TotalCustomsDutyAmount>" & objInPaymentPermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                strBuilder.Append("<TotalExciseDutyAmount>" & objInPaymentPermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                strBuilder.Append("<TotalCIFFOB>" & objInPaymentPermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                strBuilder.Append("<TotalGST>" & objInPaymentPermit.HeaderTotalGST & "</TotalGST>")
                strBuilder.Append("<TotalAmountPaid>" & objInPaymentPermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                strBuilder.Append("<TotalNumberOfItems>" & objInPaymentPermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                strBuilder.Append("<GSTRate>" & objInPaymentPermit.HeaderGSTRate & "</GSTRate>")
                strBuilder.Append("<CertificateNumber>" & objInPaymentPermit.HeaderCertificateNumber & "</CertificateNumber>")
                ' Val reads the leading number using a period as the decimal point and yields 0
                ' when there is none. Writing the sum back with InvariantCulture keeps that period
                ' form, so the next Val reads it correctly. For example, "0.00" plus "12.50" gives
                ' "12.5", and adding a permit's "3.25" then gives "15.75". The arithmetic is done
                ' in Double.
                grandtotCustomsDutyAmount = (Val(grandtotCustomsDutyAmount) + Val(objInPaymentPermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                grandtotExciseDutyAmount = (Val(grandtotExciseDutyAmount) + Val(objInPaymentPermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                grandTotCIFFOBAmount = (Val(grandTotCIFFOBAmount) + Val(objInPaymentPermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                grandTotGSTAmount = (Val(grandTotGSTAmount) + Val(objInPaymentPermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                grandTotAmountPaid = (Val(grandTotAmountPaid) + Val(objInPaymentPermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' The element closes only after all five totals have been accumulated. Tags are
                ' opened and closed in strict pairs, so each permit stays a self-contained
                ' element.
                strBuilder.Append("</TradeNetMessage>")
            Next

            strBuilder.Append("<ReportFooter>")
            ' The "#.00" pattern always gives two decimals, so 15.75 is written as "15.75" and
            ' 1234.5 as "1234.50". Because "#" writes no digit before the point for values under
            ' one, 0.5 is written as ".50".
            strBuilder.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(grandtotCustomsDutyAmount), "#.00") & "</GrandTotalCustomsDutyAmount>")
            strBuilder.Append("<GrandTotalExciseDutyAmount>" & Format(Val(grandtotExciseDutyAmount), "#.00") & "</GrandTotalExciseDutyAmount>")
            strBuilder.Append("<GrandTotalCIFFOBAmount>" & Format(Val(grandTotCIFFOBAmount), "#.00") & "</GrandTotalCIFFOBAmount>")
            strBuilder.Append("<GrandTotalGSTAmount>" & Format(Val(grandTotGSTAmount), "#.00") & "</GrandTotalGSTAmount>")
            strBuilder.Append("<GrandTotalAmountPaid>" & Format(Val(grandTotAmountPaid), "#.00") & "</GrandTotalAmountPaid>")

            strBuilder.Append("</ReportFooter>")


            ' The root element is closed last, and only then is the finished string written to
            ' disk, so the file never holds a partly built document from this call.
            strBuilder.Append("</SubmittedDeclarationReport>")

            Dim strFilename As String
            Dim objWriter As StreamWriter
            ' The file name is appended to the directory string with no separator between them, so
            ' the directory value has to end in one. The fixed name means every run targets the
            ' same file.
            strFilename = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & "SubmittedDeclarationReport" & ".xml"
            ' The old file is deleted only after the XML has been fully built. A failure while
            ' querying or building therefore leaves any previous report file untouched.
            If File.Exists(strFilename) Then
                File.Delete(strFilename)
            End If
            objWriter = New StreamWriter(strFilename)
            ' Write(Object) writes the StringBuilder's ToString result, which is the entire
            ' document as one string.
            objWriter.Write(strBuilder)

            ' Close flushes the buffered text to the file and releases the file handle.
            objWriter.Close()

        Catch ex As Exception
            ' Any failure, whether from a SQL query, a Nothing permit field or file access,
            ' propagates to the caller after the Finally block has closed the connection.
            Throw ex
        Finally
            ' Close is also safe to call when Open failed, because closing a connection that is
            ' not open does nothing.
            conEnquiry.Close()

            ' The parameter is passed ByVal, so this clears only the local reference, and the
            ' caller's collection remains as it was.
            objInPaymentPermits = Nothing
        End Try
    End Sub

End Class
