' Builds an XML report of submitted declarations for one company and writes it to a fixed file in
' the database directory. The report header comes from a lookup of the company's three name lines
' in ttec_party by CR number, plus the user id, message type, declaration type and date range.
' Each permit in the collection then adds one TradeNetMessage element, and five running grand
' totals build up as the loop goes. A footer prints those totals with two decimals. The whole
' document is built in memory and reaches disk only after every step succeeds, and the database
' connection is closed in the Finally block on every path.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports TradEPermit.UC

Partial Public Class GeneralReportXml

    '22Mar12, July2012 TDF printing
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As InNonPaymentPermits, _
                                             ByVal strCompanyCRNumber As String, _
                                             ByVal strUserID As String, _
                                             ByVal strMessageType As String, _
                                             ByVal strDeclarationType As String, _
                                             ByVal dteDateFrom As Date, _
                                             ByVal dteDateTo As Date)
        ' The document builds up here and is written out only at the end. If anything throws
        ' earlier, the delete and write below never run, so a report file from an earlier run
        ' stays unchanged.
        Dim sbXml As StringBuilder = New StringBuilder()

        ' Grand totals are kept as strings. Each permit's amount is added with Val, and the sum is
        ' written back with the invariant culture so that Val can read the "." decimal point again
        ' on the next pass. The starting value "0.00" parses as 0.
        Dim strGrandTotalCustomsDutyAmount As String = "0.00"
        Dim strGrandTotalExciseDutyAmount As String = "0.00"
        Dim strGrandTotalCIFFOBAmount As String = "0.00"
        Dim strGrandTotalGSTAmount As String = "0.00"
        Dim strGrandTotalAmountPaid As String = "0.00"
        Dim i As Integer = 0

        Dim sbJobPermit As StringBuilder = New StringBuilder()

        'Connection and Command to SELECT FIELDS
        Dim strSelect As String = ""
        Dim strConn As String
        ' The connection string is read once. The connection is opened inside the Try block, so a
        ' failure to open is rethrown only after the Finally block has run.
        strConn = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim conSelect As SqlClient.SqlConnection = New SqlClient.SqlConnection(strConn)
        Dim cmdSelect As SqlClient.SqlCommand = New SqlClient.SqlCommand()

        Try
            conSelect.Open()
            cmdSelect.Connection = conSelect
            ' The 120-second timeout applies to each of the three company-name lookups below,
            ' because they all reuse this command.
            cmdSelect.CommandTimeout = 120
            Dim strDateFrom As String = ""
            ' A date equal to MinDate means no date was set. It produces an empty DateFrom element
            ' instead of a date.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                strDateFrom = ""
            Else
                ' The date is built from its integer parts as day/month/year with no zero padding,
                ' so 5 March 2012 becomes "5/3/2012". It does not depend on the thread's date
                ' format.
                strDateFrom = dteDateFrom.Day.ToString + "/" + dteDateFrom.Month.ToString + "/" + dteDateFrom.Year.ToString
            End If

            Dim strDateTo As String = ""
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString + "/" + dteDateTo.Month.ToString + "/" + dteDateTo.Year.ToString
            End If

            ' The declaration says UTF-8, and StreamWriter(path) writes UTF-8 by default, so the
            ' declared encoding matches the bytes on disk.
            sbXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sbXml.Append("<SubmittedDeclarationReport>")

            '... Report Header
            sbXml.Append("<ReportHeader>")
            ' The CR number is written exactly as passed in. A Nothing value yields an empty
            ' element here, while the lookup below uses "" in its place.
            sbXml.Append("<CompanyCRNumber>" + strCompanyCRNumber + "</CompanyCRNumber>")
            Dim strTextHolder As String
            ' The parameter is added once, before any CommandText is set, and all three name
            ' queries reuse it. If() swaps a Nothing CR number for "" so the parameter always has
            ' a value. When no row matches, ExecuteScalar returns Nothing and the Else branch
            ' writes an empty element.
            cmdSelect.Parameters.AddWithValue("@CRNumber", If(strCompanyCRNumber, ""))
            ' If several ttec_party rows share this CR number, ExecuteScalar returns only the
            ' first column of the first row it reads.
            cmdSelect.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
            strTextHolder = cmdSelect.ExecuteScalar()
            If strTextHolder IsNot Nothing Then
                ' The ampersand must be replaced first. Otherwise the "&" inside the later
                ' "&quot;", "&apos;", "&lt;" and "&gt;" would be escaped again, and a name like
                ' A<B would come out as "A&amp;lt;B". Trim runs after this first Replace, so
                ' leading and trailing spaces are dropped before the other entities are added.
                strTextHolder = strTextHolder.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<CompanyName1>" + strTextHolder + "</CompanyName1>")
            Else
                sbXml.Append("<CompanyName1></CompanyName1>")
            End If

            cmdSelect.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
            ' TryCast turns any result that is not a String into Nothing, so that case also writes
            ' an empty CompanyName2 element.
            strTextHolder = TryCast(cmdSelect.ExecuteScalar(), String)
            If strTextHolder IsNot Nothing Then
                strTextHolder = strTextHolder.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<CompanyName2>" + strTextHolder + "</CompanyName2>")
            Else
                sbXml.Append("<CompanyName2></CompanyName2>")
            End If

            cmdSelect.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
            ' This is the third lookup and uses the same parameter. Together with the two before
            ' it, the company name lines always come out in the fixed order 1, 2, 3.
            strTextHolder = TryCast(cmdSelect.ExecuteScalar(), String)
            If strTextHolder IsNot Nothing Then
                strTextHolder = strTextHolder.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<CompanyName3>" + strTextHolder + "</CompanyName3>")
            Else
                sbXml.Append("<CompanyName3></CompanyName3>")
            End If

            ' The user id goes through the same five-step escape as the company names. strUserID
            ' must not be Nothing, because calling Replace on Nothing throws
            ' NullReferenceException, and the Catch block rethrows it before any file is written.
            strTextHolder = strUserID.Replace("&", "&amp;").Trim
            strTextHolder = strTextHolder.Replace("""", "&quot;")
            strTextHolder = strTextHolder.Replace("'", "&apos;")
            strTextHolder = strTextHolder.Replace("<", "&lt;")
            strTextHolder = strTextHolder.Replace(">", "&gt;")
            sbXml.Append("<UserID>" + strTextHolder + "</UserID>")

            ' Message type, declaration type and both dates are added without entity replacement,
            ' so they go into the XML exactly as given.
            sbXml.Append("<MessageType>" + strMessageType + "</MessageType>")
            sbXml.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
            sbXml.Append("<DateFrom>" + strDateFrom + "</DateFrom>")
            sbXml.Append("<DateTo>" + strDateTo + "</DateTo>")
            sbXml.Append("</ReportHeader>")

            '... Report Detail
            For Each obj As InNonPaymentPermit In objInPaymentPermits
                i = i + 1
                ' Each permit in the collection produces one TradeNetMessage element. An empty
                ' collection gives a report with only a header and a footer, and the grand totals
                ' stay at zero.
                sbXml.Append("<TradeNetMessage>")
                ' Identifiers, the approval date and the previous permit number are added
                ' verbatim. Only the free-text fields below are escaped.
                sbXml.Append("<JobNumber>" + obj.HeaderJobNumber + "</JobNumber>")
                sbXml.Append("<PermitNumber>" + obj.HeaderPermitNumber + "</PermitNumber>")
                sbXml.Append("<PermitApprovalDate>" + obj.HeaderApprovalDate + "</PermitApprovalDate>")
                sbXml.Append("<PreviousPermitNumber>" + obj.HeaderPreviousPermitNumber + "</PreviousPermitNumber>")

                ' Every property escaped in this loop must be non-Nothing. Calling Replace on
                ' Nothing throws, which stops the whole report before the file is written. As with
                ' the company names, Trim runs after the ampersand step and before the other
                ' entities are added.
                strTextHolder = obj.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<ImporterPartyName1>" + strTextHolder + "</ImporterPartyName1>")

                strTextHolder = obj.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<ImporterPartyName2>" + strTextHolder + "</ImporterPartyName2>")

                strTextHolder = obj.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<ImporterPartyName3>" + strTextHolder + "</ImporterPartyName3>")

                strTextHolder = obj.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<ExporterPartyName1>" + strTextHolder + "</ExporterPartyName1>")

                strTextHolder = obj.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<ExporterPartyName2>" + strTextHolder + "</ExporterPartyName2>")

                strTextHolder = obj.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<ExporterPartyName3>" + strTextHolder + "</ExporterPartyName3>")

                ' Carrier agent names follow the same escape-then-append pattern. There are three
                ' lines for the inbound (In) agent and three for the outbound (Out) agent.
                strTextHolder = obj.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InCarrierAgentName1>" + strTextHolder + "</InCarrierAgentName1>")

                strTextHolder = obj.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InCarrierAgentName2>" + strTextHolder + "</InCarrierAgentName2>")

                strTextHolder = obj.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InCarrierAgentName3>" + strTextHolder + "</InCarrierAgentName3>")

                strTextHolder = obj.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutCarrierAgentName1>" + strTextHolder + "</OutCarrierAgentName1>")

                strTextHolder = obj.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutCarrierAgentName2>" + strTextHolder + "</OutCarrierAgentName2>")

                strTextHolder = obj.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutCarrierAgentName3>" + strTextHolder + "</OutCarrierAgentName3>")

                strTextHolder = obj.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<SupplierManufacturerName>" + strTextHolder + "</SupplierManufacturerName>")

                ' The inbound vessel or flight number and the vessel name are escaped like the
                ' names, because they are free text that may contain markup characters.
                strTextHolder = obj.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InVesselFlightNumber>" + strTextHolder + "</InVesselFlightNumber>")

                strTextHolder = obj.HeaderInVesselName.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InVesselName>" + strTextHolder + "</InVesselName>")

                ' Country and port codes are written unescaped, between the inbound and outbound
                ' transport blocks.
                sbXml.Append("<CountryOfOrigin>" + obj.HeaderInCountryOfOrigin + "</CountryOfOrigin>")
                sbXml.Append("<PortOfLoading>" + obj.HeaderInPortOfLoading + "</PortOfLoading>")

                strTextHolder = obj.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InMAWBOBL>" + strTextHolder + "</InMAWBOBL>")

                strTextHolder = obj.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<InHAWBHBL>" + strTextHolder + "</InHAWBHBL>")

                strTextHolder = obj.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutVesselFlightNumber>" + strTextHolder + "</OutVesselFlightNumber>")

                strTextHolder = obj.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutVesselName>" + strTextHolder + "</OutVesselName>")

                ' The outbound country and port codes mirror the inbound ones and are also added
                ' without escaping.
                sbXml.Append("<CountryOfDestination>" + obj.HeaderOutCountryOfDestination + "</CountryOfDestination>")
                sbXml.Append("<PortOfDischarge>" + obj.HeaderOutPortOfDischarge + "</PortOfDischarge>")

                strTextHolder = obj.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutMAWBOBL>" + strTextHolder + "</OutMAWBOBL>")

                strTextHolder = obj.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<OutHAWBHBL>" + strTextHolder + "</OutHAWBHBL>")

                strTextHolder = obj.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<PlaceOfRelease>" + strTextHolder + "</PlaceOfRelease>")

                strTextHolder = obj.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strTextHolder = strTextHolder.Replace("""", "&quot;")
                strTextHolder = strTextHolder.Replace("'", "&apos;")
                strTextHolder = strTextHolder.Replace("<", "&lt;")
                strTextHolder = strTextHolder.Replace(">", "&gt;")
                sbXml.Append("<PlaceOfReceipt>" + strTextHolder + "</PlaceOfReceipt>")

                ' Per-permit amounts are copied exactly as the permit holds them. Only the footer
                ' totals are parsed and reformatted.
                sbXml.Append("<TotalCustomsDutyAmount>" + obj.HeaderTotalCustomsDutyAmount + "</TotalCustomsDutyAmount>")
                sbXml.Append("<TotalExciseDutyAmount>" + obj.HeaderTotalExciseDutyAmount + "</TotalExciseDutyAmount>")
                sbXml.Append("<TotalCIFFOB>" + obj.HeaderTotalCIFFOB + "</TotalCIFFOB>")
                sbXml.Append("<TotalGST>" + obj.HeaderTotalGST + "</TotalGST>")
                sbXml.Append("<TotalAmountPaid>" + obj.HeaderTotalAmountPaid + "</TotalAmountPaid>")
                sbXml.Append("<TotalNumberOfItems>" + obj.HeaderTotalNumberOfItems + "</TotalNumberOfItems>")
                sbXml.Append("<GSTRate>" + obj.HeaderGSTRate + "</GSTRate>")
                sbXml.Append("<CertificateNumber>" + obj.HeaderCertificateNumber + "</CertificateNumber>")

                ' Val reads the leading number and stops at the first character it cannot use. For
                ' example, "12.50" gives 12.5, so "0.00" plus "12.50" becomes "12.5", and adding
                ' "3.25" then gives "15.75". An amount written as "1,234.00" adds only 1, and a
                ' non-numeric string adds 0.
                strGrandTotalCustomsDutyAmount = (Val(strGrandTotalCustomsDutyAmount) + Val(obj.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalExciseDutyAmount = (Val(strGrandTotalExciseDutyAmount) + Val(obj.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalCIFFOBAmount = (Val(strGrandTotalCIFFOBAmount) + Val(obj.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalGSTAmount = (Val(strGrandTotalGSTAmount) + Val(obj.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalAmountPaid = (Val(strGrandTotalAmountPaid) + Val(obj.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                ' The closing tag comes after the totals are updated, so every element for this
                ' permit sits inside it.
                sbXml.Append("</TradeNetMessage>")
            Next

            '... Report Footer
            sbXml.Append("<ReportFooter>")
            ' Format with "#.00" always gives two decimals but drops a leading zero digit. So
            ' 15.75 becomes "15.75", 0.5 becomes ".50", and a zero total becomes ".00".
            sbXml.Append("<GrandTotalCustomsDutyAmount>" + Format(Val(strGrandTotalCustomsDutyAmount), "#.00") + "</GrandTotalCustomsDutyAmount>")
            sbXml.Append("<GrandTotalExciseDutyAmount>" + Format(Val(strGrandTotalExciseDutyAmount), "#.00") + "</GrandTotalExciseDutyAmount>")
            sbXml.Append("<GrandTotalCIFFOBAmount>" + Format(Val(strGrandTotalCIFFOBAmount), "#.00") + "</GrandTotalCIFFOBAmount>")
            sbXml.Append("<GrandTotalGSTAmount>" + Format(Val(strGrandTotalGSTAmount), "#.00") + "</GrandTotalGSTAmount>")
            sbXml.Append("<GrandTotalAmountPaid>" + Format(Val(strGrandTotalAmountPaid), "#.00") + "</GrandTotalAmountPaid>")
            sbXml.Append("</ReportFooter>")

            sbXml.Append("</SubmittedDeclarationReport>")

            'Write On XML
            Dim strPathNXml As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() + "SubmittedDeclarationReport.xml"
            ' The file name is fixed, so each run replaces the previous report. The directory
            ' value is joined to the name directly, so it must already end with a path separator.
            If System.IO.File.Exists(strPathNXml) Then
                System.IO.File.Delete(strPathNXml)
            End If
            Dim writer As System.IO.StreamWriter
            writer = New System.IO.StreamWriter(strPathNXml)
            ' Write(Object) writes the StringBuilder's ToString result. Close flushes the buffered
            ' text and releases the file.
            writer.Write(sbXml)
            writer.Close()
        Catch ex As Exception
            ' Every failure is passed on to the caller, from opening the connection through the
            ' lookups, the escaping and the file write, after the Finally block has run.
            Throw ex
        Finally
            ' This runs on both success and failure. Close on a connection that never opened does
            ' nothing, so an open failure does not raise a second exception here.
            conSelect.Close()
            ' This clears only this method's ByVal copy of the reference. The caller's collection
            ' and its variable are not affected.
            objInPaymentPermits = Nothing
        End Try

    End Sub

End Class
