' Builds an XML report of submitted transhipment movement update permits and saves it as
' SubmittedDeclarationReport.xml in the database directory, replacing any earlier copy.
' writeSubmittedDeclaration opens one SQL connection and looks up the three company name columns
' for the given CR number. These fill the report header together with the caller's user ID,
' message type, declaration type and date range. It then appends one TradeNetMessage element per
' permit and keeps running sums of five amount fields, which become the footer's grand totals. The
' whole document is built in memory and written only after the footer closes, so an exception
' while building it leaves any earlier report file untouched.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports CalnoRix.Utilities
Imports TradEPermit.UC

Partial Public Class GeneralReportXml

#Region "Submitted Declaration"

    ''' <summary>
    ''' Writes the report for the permits in objInPaymentPermits. It returns nothing and reports
    ''' failure only by throwing. The date arguments use CalnoRixConstant.MinDate to mean "no
    ''' bound", and strUserID must not be Nothing, because Replace is called on it directly.
    ''' </summary>
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As TranshipmentMovementUpdatePermits, _
                                                ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, _
                                                ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)
        ' Holds the whole XML document from the declaration to the closing root tag, and is
        ' written to disk in one call at the end.
        Dim dscStringBuilder As New StringBuilder
        Dim strPermitNumber As String = ""
        ' The running totals are kept as invariant-culture strings and parsed again with Val on
        ' every permit. Starting them at "0.00" makes Val return 0, so with an empty collection
        ' every grand total is still a number.
        Dim strTotalCustomsDuty As String = "0.00"
        Dim strTotalExciseDuty As String = "0.00"
        Dim strTotalCIFFOB As String = "0.00"
        Dim strTotalGST As String = "0.00"
        Dim strTotalAmountPaid As String = "0.00"
        Dim intCount As Integer = 0
        Dim dtrStringBuilder As New StringBuilder
        Dim strReplaced As String
        Dim strCompanyName As String = ""
        ' The connection is created here but opened only inside the Try, so the Finally block can
        ' close it on every path, including when Open itself fails.
        Dim strConn As String = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim conTP As New SqlClient.SqlConnection(strConn)
        Dim cmdTP As New SqlClient.SqlCommand
        Dim DateFrom As String
        Dim DateTo As String

        Try
            conTP.Open()
            cmdTP.Connection = conTP
            ' Allows each of the three company-name lookups up to 120 seconds, instead of the
            ' 30-second default of SqlCommand.
            cmdTP.CommandTimeout = 120

            DateFrom = ""
            ' MinDate is the sentinel for an unset bound. It produces an empty DateFrom element
            ' rather than a formatted date.
            If dteDateFrom = CalnoRixConstant.MinDate Then
                DateFrom = ""
            Else
                ' Day and month are not zero-padded, and the order is day/month/year. Day 5 of
                ' month 3 becomes "5/3/" followed by the four-digit year, so readers of the XML
                ' must not assume fixed-width dates.
                DateFrom = _
                    dteDateFrom.Day.ToString & "/" & _
                    dteDateFrom.Month.ToString & "/" & _
                    dteDateFrom.Year.ToString
            End If

            DateTo = ""
            ' The end date follows the same sentinel rule and the same unpadded day/month/year
            ' format as the start date.
            If dteDateTo = CalnoRixConstant.MinDate Then
                DateTo = ""
            Else
                DateTo = _
                    dteDateTo.Day.ToString & "/" & _
                    dteDateTo.Month.ToString & "/" & _
                    dteDateTo.Year.ToString
            End If

            ' The declaration promises UTF-8. That matches the StreamWriter used at the end, whose
            ' default encoding is UTF-8.
            dscStringBuilder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            ' SubmittedDeclarationReport is the single root element. It holds one ReportHeader,
            ' zero or more TradeNetMessage elements and one ReportFooter, in that order.
            dscStringBuilder.Append("<SubmittedDeclarationReport>")

            '//////////////////
            'Header for Report
            '//////////////////
            dscStringBuilder.Append("<ReportHeader>")

            'Company CR Number
            dscStringBuilder.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")
            '------------------------------
            'Get Company Name for Company CR Number
            cmdTP.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))

            'Company Name 1
            cmdTP.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' The @CompanyCRNumber parameter added above stays on cmdTP for all three name
            ' queries, and only CommandText changes between them. A Nothing CR number is sent as
            ' an empty string. ExecuteScalar returns Nothing when no party row matches, and
            ' CStr(Nothing) stays Nothing, so the empty CompanyName1 element is written in that
            ' case.
            strCompanyName = CStr(cmdTP.ExecuteScalar)
            If Not strCompanyName Is Nothing Then
                ' "&" must be replaced first. If it ran after the other replacements, the entities
                ' they add would be escaped again, so "<" would end up as "&amp;lt;". Together the
                ' five replacements cover all the predefined XML entities.
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                dscStringBuilder.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                ' An empty element is still written, so the header always has the same set of
                ' child elements whether or not the party was found.
                dscStringBuilder.Append("<CompanyName1></CompanyName1>")
            End If

            'Company Name 2
            cmdTP.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast returns Nothing both when no row matches and when the column holds DBNull
            ' rather than a string. Either case leads to the empty CompanyName2 element below.
            strCompanyName = TryCast(cmdTP.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                dscStringBuilder.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                dscStringBuilder.Append("<CompanyName2></CompanyName2>")
            End If

            'Company Name 3
            cmdTP.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' Same lookup pattern for the third name column. Every lookup after the first relies
            ' on the parameter already being on the command.
            strCompanyName = TryCast(cmdTP.ExecuteScalar, String)
            If Not strCompanyName Is Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                dscStringBuilder.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                dscStringBuilder.Append("<CompanyName3></CompanyName3>")
            End If
            '------------------------------

            'User ID
            strReplaced = strUserID.Replace("&", "&amp;").Trim
            ' The user ID goes through the same five-step entity escaping as the company names,
            ' with "&" handled first. Trim runs after the ampersand step, so only leading and
            ' trailing whitespace is removed; that does not change the entities.
            strReplaced = strReplaced.Replace("""", "&quot;")
            strReplaced = strReplaced.Replace("'", "&apos;")
            strReplaced = strReplaced.Replace("<", "&lt;")
            strReplaced = strReplaced.Replace(">", "&gt;")
            dscStringBuilder.Append("<UserID>" & strReplaced & "</UserID>")

            'Message Type
            dscStringBuilder.Append("<MessageType>" & strMessageType & "</MessageType>")

            'Declaration Type
            dscStringBuilder.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")

            'Date From
            dscStringBuilder.Append("<DateFrom>" & DateFrom & "</DateFrom>")

            'Date To
            dscStringBuilder.Append("<DateTo>" & DateTo & "</DateTo>")

            ' The header must be closed before the permit loop, because every TradeNetMessage
            ' element is a sibling of ReportHeader directly under the root.
            dscStringBuilder.Append("</ReportHeader>")

            Dim objPermit As TranshipmentMovementUpdatePermit

            ' Each permit adds exactly one TradeNetMessage element. When the collection is empty,
            ' the loop body never runs and the report holds only the header and the footer.
            For Each objPermit In objInPaymentPermits

                intCount = intCount + 1

                'Permit
                dscStringBuilder.Append("<TradeNetMessage>")
                ' Job number, permit number, approval date and previous permit number are appended
                ' as the permit object returns them. They do not go through the entity-escaping
                ' steps used for the name fields.
                dscStringBuilder.Append("<JobNumber>" & objPermit.HeaderJobNumber & "</JobNumber>")
                dscStringBuilder.Append("<PermitNumber>" & objPermit.HeaderPermitNumber & "</PermitNumber>")
                dscStringBuilder.Append("<PermitApprovalDate>" & objPermit.HeaderApprovalDate & "</PermitApprovalDate>")
                dscStringBuilder.Append("<PreviousPermitNumber>" & objPermit.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")

                ' Each free-text field below is escaped with "&" first, then quote, apostrophe,
                ' "<" and ">". An importer name such as A & B <Asia> becomes A &amp; B
                ' &lt;Asia&gt;. The property must not be Nothing, because Replace is called on it
                ' directly.
                strReplaced = objPermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<ImporterPartyName1>" & strReplaced & "</ImporterPartyName1>")

                strReplaced = objPermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<ImporterPartyName2>" & strReplaced & "</ImporterPartyName2>")

                strReplaced = objPermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<ImporterPartyName3>" & strReplaced & "</ImporterPartyName3>")

                strReplaced = objPermit.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<ExporterPartyName1>" & strReplaced & "</ExporterPartyName1>")

                strReplaced = objPermit.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<ExporterPartyName2>" & strReplaced & "</ExporterPartyName2>")

                strReplaced = objPermit.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<ExporterPartyName3>" & strReplaced & "</ExporterPartyName3>")

                strReplaced = objPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InCarrierAgentName1>" & strReplaced & "</InCarrierAgentName1>")

                strReplaced = objPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InCarrierAgentName2>" & strReplaced & "</InCarrierAgentName2>")

                strReplaced = objPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InCarrierAgentName3>" & strReplaced & "</InCarrierAgentName3>")

                strReplaced = objPermit.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutCarrierAgentName1>" & strReplaced & "</OutCarrierAgentName1>")

                strReplaced = objPermit.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutCarrierAgentName2>" & strReplaced & "</OutCarrierAgentName2>")

                strReplaced = objPermit.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutCarrierAgentName3>" & strReplaced & "</OutCarrierAgentName3>")

                ' Vessel and flight identifiers, bill numbers and places of release and receipt go
                ' through the same escaping. A carrier name or bill number containing "&"
                ' therefore stays well-formed XML.
                strReplaced = objPermit.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InVesselFlightNumber>" & strReplaced & "</InVesselFlightNumber>")

                strReplaced = objPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InVesselName>" & strReplaced & "</InVesselName>")

                ' Country and port values are appended unchanged, without the escaping sequence.
                dscStringBuilder.Append("<CountryOfOrigin>" & objPermit.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                dscStringBuilder.Append("<PortOfLoading>" & objPermit.HeaderInPortOfLoading & "</PortOfLoading>")

                strReplaced = objPermit.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InMAWBOBL>" & strReplaced & "</InMAWBOBL>")

                strReplaced = objPermit.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<InHAWBHBL>" & strReplaced & "</InHAWBHBL>")

                strReplaced = objPermit.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutVesselFlightNumber>" & strReplaced & "</OutVesselFlightNumber>")

                strReplaced = objPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutVesselName>" & strReplaced & "</OutVesselName>")

                dscStringBuilder.Append("<CountryOfDestination>" & objPermit.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                dscStringBuilder.Append("<PortOfDischarge>" & objPermit.HeaderOutPortOfDischarge & "</PortOfDischarge>")

                strReplaced = objPermit.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutMAWBOBL>" & strReplaced & "</OutMAWBOBL>")

                strReplaced = objPermit.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<OutHAWBHBL>" & strReplaced & "</OutHAWBHBL>")

                strReplaced = objPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<PlaceOfRelease>" & strReplaced & "</PlaceOfRelease>")

                strReplaced = objPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strReplaced = strReplaced.Replace("""", "&quot;")
                strReplaced = strReplaced.Replace("'", "&apos;")
                strReplaced = strReplaced.Replace("<", "&lt;")
                strReplaced = strReplaced.Replace(">", "&gt;")
                dscStringBuilder.Append("<PlaceOfReceipt>" & strReplaced & "</PlaceOfReceipt>")

                ' The per-permit amounts are written as the raw strings from the permit. Only the
                ' footer totals are reformatted, so a permit's value here can differ in form from
                ' how it appears in the sum.
                dscStringBuilder.Append("<TotalCustomsDutyAmount>" & objPermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                dscStringBuilder.Append("<TotalExciseDutyAmount>" & objPermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                dscStringBuilder.Append("<TotalCIFFOB>" & objPermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                dscStringBuilder.Append("<TotalGST>" & objPermit.HeaderTotalGST & "</TotalGST>")
                dscStringBuilder.Append("<TotalAmountPaid>" & objPermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                dscStringBuilder.Append("<TotalNumberOfItems>" & objPermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                dscStringBuilder.Append("<GSTRate>" & objPermit.HeaderGSTRate & "</GSTRate>")
                dscStringBuilder.Append("<CertificateNumber>" & objPermit.HeaderCertificateNumber & "</CertificateNumber>")

                ' Val reads only a leading number with "." as the decimal point, whatever the
                ' culture, and yields 0 for an empty or non-numeric string. The sum is written
                ' back with InvariantCulture so the next Val call can parse it again. For example,
                ' "12.50" plus "3.25" gives 15.75, stored as "15.75". A value such as "1,234.00"
                ' contributes only 1, because Val stops at the comma.
                strTotalCustomsDuty = (Val(strTotalCustomsDuty) + Val(objPermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalExciseDuty = (Val(strTotalExciseDuty) + Val(objPermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalCIFFOB = (Val(strTotalCIFFOB) + Val(objPermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalGST = (Val(strTotalGST) + Val(objPermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalAmountPaid = (Val(strTotalAmountPaid) + Val(objPermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Closing the element after the totals are updated keeps one complete
                ' TradeNetMessage per loop pass. An exception inside the loop leaves the builder
                ' unwritten anyway.
                dscStringBuilder.Append("</TradeNetMessage>")

            Next

            ' Each grand total is parsed with Val and shown with the "#.00" pattern: 15.75 gives
            ' "15.75", 0.5 gives ".50", and a zero total gives ".00" because "#" drops a zero
            ' integer part. Unlike the running sums, Format follows the current culture's decimal
            ' separator.
            dscStringBuilder.Append("<ReportFooter>")
            'Grand Total
            dscStringBuilder.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strTotalCustomsDuty), "#.00") & "</GrandTotalCustomsDutyAmount>")
            dscStringBuilder.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strTotalExciseDuty), "#.00") & "</GrandTotalExciseDutyAmount>")
            dscStringBuilder.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strTotalCIFFOB), "#.00") & "</GrandTotalCIFFOBAmount>")
            dscStringBuilder.Append("<GrandTotalGSTAmount>" & Format(Val(strTotalGST), "#.00") & "</GrandTotalGSTAmount>")
            dscStringBuilder.Append("<GrandTotalAmountPaid>" & Format(Val(strTotalAmountPaid), "#.00") & "</GrandTotalAmountPaid>")
            dscStringBuilder.Append("</ReportFooter>")

            dscStringBuilder.Append("</SubmittedDeclarationReport>")

            'Send report information to file
            Dim strTempFile As String = CalnoRixRegReader.getDatabaseDirectory() & "SubmittedDeclarationReport.xml"

            ' An existing report is deleted before the new one is created, so an earlier run's
            ' content never survives. If deletion fails, for example because another process holds
            ' the file open, the exception leaves the method through the Catch.
            If System.IO.File.Exists(strTempFile) Then
                System.IO.File.Delete(strTempFile)
            End If

            ' StreamWriter(path) creates the file and writes UTF-8 without a byte order mark,
            ' which agrees with the XML declaration at the top of the document.
            Dim objWriter As New StreamWriter(strTempFile)
            ' Write(Object) calls ToString on the builder, so the whole document is emitted in one
            ' call.
            objWriter.Write(dscStringBuilder)
            ' Close flushes the buffered text to disk and releases the file handle. Until it runs,
            ' another reader could see an empty or partial file.
            objWriter.Close()

        Catch ex As Exception
            ' Every failure, whether opening the connection, running a lookup, reading a permit
            ' property or touching the file, is passed to the caller. Nothing is logged or
            ' swallowed here.
            Throw ex
        Finally
            ' Runs on success and on failure. Close on a connection that never opened does not
            ' throw, so a failed Open is still handled cleanly.
            conTP.Close()
            ' The parameter is passed ByVal, so this clears only this method's copy of the
            ' reference. The caller's variable and the collection itself are unchanged.
            objInPaymentPermits = Nothing
        End Try
    End Sub

#End Region

End Class
