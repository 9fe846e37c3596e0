' Builds an XML report of submitted transhipment movement permits and saves it as
' SubmittedDeclarationReport.xml in the directory that CalnoRixRegReader supplies. The one shared
' method uses its SQL connection only to look up the three company-name lines for the given CR
' number. It appends a report header, then one TradeNetMessage element per permit in the
' collection, then a footer of grand totals, all to a StringBuilder. Money totals are carried from
' one permit to the next as invariant-culture strings and summed with Val. The document is written
' to disk in one step only after it is complete, any exception is rethrown, and the connection is
' closed on every path.
Imports System.Data.SqlClient
Partial Public Class GeneralReportXml


    '-----------------------------------------------------------------------
    '06 Apr 2015
    'writeSubmittedDeclaration
    '-----------------------------------------------------------------------
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As TradEPermit.UC.TranshipmentMovementPermits, _
                                                ByVal strCompanyCRNumber As String, ByVal strUserID As String, _
                                                ByVal strMessageType As String, ByVal strDeclarationType As String, _
                                                ByVal dteDateFrom As Date, ByVal dteDateTo As Date)
        ' The whole document is built in this builder and reaches disk only at the StreamWriter
        ' near the end. If anything fails while the report is being built, the existing report
        ' file on disk is left as it was.
        Dim objDocStringBuilder As New System.Text.StringBuilder()
        Dim strConnectionString As String
        Dim sqlDatabaseConnection As SqlConnection
        Dim sqlDatabaseCommand As SqlCommand
        Dim strXMLFile As String
        Dim x As System.IO.StreamWriter
        Dim objPaymentPermit As TradEPermit.UC.TranshipmentMovementPermit
        Dim intCount As Integer

        Dim strCompanyName1 As String = ""
        Dim strTotalCustomsDutyAmount As String
        Dim strTotalExciseDutyAmount As String
        Dim strTotalCIFFOB As String
        Dim strTotalGST As String
        Dim strTotalAmountPaid As String

        ' Each running total starts as "0.00", which Val reads as 0. The totals stay strings
        ' between permits, and every pass parses them again with Val before adding the next
        ' permit's value.
        strTotalCustomsDutyAmount = "0.00"
        strTotalExciseDutyAmount = "0.00"
        strTotalCIFFOB = "0.00"
        strTotalGST = "0.00"
        strTotalAmountPaid = "0.00"

        intCount = 0

        Dim objStringBuilder As New System.Text.StringBuilder()
        Dim strTempString As String
        Dim strCompanyName As String = ""

        '-------------------------------------------------------------------------
        'Connect to database
        '-------------------------------------------------------------------------
        strConnectionString = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        ' The connection and command are created before the Try so that the Finally block always
        ' has a connection object to close. Calling Close on a connection that never opened raises
        ' no error in ADO.NET.
        sqlDatabaseConnection = New SqlConnection(strConnectionString)
        sqlDatabaseCommand = New SqlCommand

        Try
            sqlDatabaseConnection.Open()
            sqlDatabaseCommand.Connection = sqlDatabaseConnection
            ' The 120-second timeout applies to each of the three scalar queries below separately,
            ' not to the whole method.
            sqlDatabaseCommand.CommandTimeout = 120

            '-------------------------------------------------------------------------
            'Date
            '-------------------------------------------------------------------------
            Dim strDateFrom As String = ""
            ' A date equal to CalnoRixConstant.MinDate marks an absent bound, and an absent bound
            ' is written as an empty DateFrom element.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                ' The date is written day first with no zero padding, so 6 April 2015 becomes
                ' "6/4/2015" and 25 December 2015 becomes "25/12/2015".
                strDateFrom = dteDateFrom.Day.ToString() + "/" + dteDateFrom.Month.ToString + "/" + dteDateFrom.Year.ToString
            End If
            Dim strDateTo As String = ""
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString() + "/" + dteDateTo.Month.ToString + "/" + dteDateTo.Year.ToString
            End If

            '----------------------------------------------------------
            'Write to file
            '----------------------------------------------------------
            objDocStringBuilder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            objDocStringBuilder.Append("<SubmittedDeclarationReport>")

            'report header area
            objDocStringBuilder.Append("<ReportHeader>")
            objDocStringBuilder.Append("<CompanyCRNumber>" + strCompanyCRNumber + "</CompanyCRNumber>")

            'add party names
            sqlDatabaseCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
            sqlDatabaseCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' ExecuteScalar returns the first column of the first row, or Nothing when no
            ' ttec_party row has this CR number. In that case the empty CompanyName1 element below
            ' is written.
            strCompanyName = CStr(sqlDatabaseCommand.ExecuteScalar())
            If Not strCompanyName Is Nothing Then
                ' The ampersand is escaped first. Otherwise the "&" inside the entities added next
                ' would be escaped again, for example "<" would become "&amp;lt;". Trim only
                ' removes outer whitespace, so doing it here does not change the result.
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                objDocStringBuilder.Append("<CompanyName1>" + strCompanyName + "</CompanyName1>")
            Else
                objDocStringBuilder.Append("<CompanyName1></CompanyName1>")
            End If
            sqlDatabaseCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast gives Nothing both when no row matches and when the column holds a database
            ' NULL, because DBNull is not a String. Either case produces an empty CompanyName2.
            strCompanyName = TryCast(sqlDatabaseCommand.ExecuteScalar(), String)
            If Not strCompanyName Is Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                objDocStringBuilder.Append("<CompanyName2>" + strCompanyName + "</CompanyName2>")
            Else
                objDocStringBuilder.Append("<CompanyName2></CompanyName2>")
            End If
            ' The third name line follows the same pattern, and the same parameter value is still
            ' bound to the command.
            sqlDatabaseCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName = TryCast(sqlDatabaseCommand.ExecuteScalar(), String)
            If Not strCompanyName Is Nothing Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim()
                strCompanyName = strCompanyName.Replace("""", "&quot;")
                strCompanyName = strCompanyName.Replace("'", "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                objDocStringBuilder.Append("<CompanyName3>" + strCompanyName + "</CompanyName3>")
            Else
                objDocStringBuilder.Append("<CompanyName3></CompanyName3>")
            End If


            'Replace invalid xml characters
            strTempString = strUserID.Replace("&", "&amp;").Trim()
            strTempString = strTempString.Replace("""", "&quot;")
            strTempString = strTempString.Replace("'", "&apos;")
            strTempString = strTempString.Replace("<", "&lt;")
            strTempString = strTempString.Replace(">", "&gt;")
            objDocStringBuilder.Append("<UserID>" + strTempString + "</UserID>")
            objDocStringBuilder.Append("<MessageType>" + strMessageType + "</MessageType>")
            objDocStringBuilder.Append("<DeclarationType>" + strDeclarationType + "</DeclarationType>")
            objDocStringBuilder.Append("<DateFrom>" + strDateFrom + "</DateFrom>")
            objDocStringBuilder.Append("<DateTo>" + strDateTo + "</DateTo>")
            objDocStringBuilder.Append("</ReportHeader>")

            'details area
            For Each objPaymentPermit In objInPaymentPermits
                intCount = intCount + 1

                objDocStringBuilder.Append("<TradeNetMessage>")
                objDocStringBuilder.Append("<JobNumber>" + objPaymentPermit.HeaderJobNumber + "</JobNumber>")
                objDocStringBuilder.Append("<PermitNumber>" + objPaymentPermit.HeaderPermitNumber + "</PermitNumber>")
                objDocStringBuilder.Append("<PermitApprovalDate>" + objPaymentPermit.HeaderApprovalDate + "</PermitApprovalDate>")
                objDocStringBuilder.Append("<PreviousPermitNumber>" + objPaymentPermit.HeaderPreviousPermitNumber + "</PreviousPermitNumber>")

                ' Every importer and exporter name line gets the same five-step escaping, with the
                ' ampersand replaced first, and is trimmed. Replace is called on each property
                ' directly, so none of them may be Nothing.
                strTempString = objPaymentPermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<ImporterPartyName1>" + strTempString + "</ImporterPartyName1>")
                strTempString = objPaymentPermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<ImporterPartyName2>" + strTempString + "</ImporterPartyName2>")
                strTempString = objPaymentPermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<ImporterPartyName3>" + strTempString + "</ImporterPartyName3>")
                strTempString = objPaymentPermit.HeaderExporterPartyName1.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<ExporterPartyName1>" + strTempString + "</ExporterPartyName1>")
                strTempString = objPaymentPermit.HeaderExporterPartyName2.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<ExporterPartyName2>" + strTempString + "</ExporterPartyName2>")
                strTempString = objPaymentPermit.HeaderExporterPartyName3.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<ExporterPartyName3>" + strTempString + "</ExporterPartyName3>")

                ' The inbound and outbound carrier agent names, three lines each, are escaped in
                ' the same order before they are wrapped in their elements.
                strTempString = objPaymentPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InCarrierAgentName1>" + strTempString + "</InCarrierAgentName1>")
                strTempString = objPaymentPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InCarrierAgentName2>" + strTempString + "</InCarrierAgentName2>")
                strTempString = objPaymentPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InCarrierAgentName3>" + strTempString + "</InCarrierAgentName3>")
                strTempString = objPaymentPermit.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutCarrierAgentName1>" + strTempString + "</OutCarrierAgentName1>")
                strTempString = objPaymentPermit.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutCarrierAgentName2>" + strTempString + "</OutCarrierAgentName2>")
                strTempString = objPaymentPermit.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutCarrierAgentName3>" + strTempString + "</OutCarrierAgentName3>")

                ' Inbound vessel or flight number, vessel name and the two bill references are
                ' escaped. Country of origin and port of loading, between them, are appended as
                ' they come from the permit.
                strTempString = objPaymentPermit.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InVesselFlightNumber>" + strTempString + "</InVesselFlightNumber>")
                strTempString = objPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InVesselName>" + strTempString + "</InVesselName>")
                objDocStringBuilder.Append("<CountryOfOrigin>" + objPaymentPermit.HeaderInCountryOfOrigin + "</CountryOfOrigin>")
                objDocStringBuilder.Append("<PortOfLoading>" + objPaymentPermit.HeaderInPortOfLoading + "</PortOfLoading>")
                strTempString = objPaymentPermit.HeaderInMAWBOBL.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InMAWBOBL>" + strTempString + "</InMAWBOBL>")
                strTempString = objPaymentPermit.HeaderInHAWBHBL.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<InHAWBHBL>" + strTempString + "</InHAWBHBL>")

                ' The outbound transport fields mirror the inbound block above, with country of
                ' destination and port of discharge appended as they are.
                strTempString = objPaymentPermit.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutVesselFlightNumber>" + strTempString + "</OutVesselFlightNumber>")
                strTempString = objPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutVesselName>" + strTempString + "</OutVesselName>")
                objDocStringBuilder.Append("<CountryOfDestination>" + objPaymentPermit.HeaderOutCountryOfDestination + "</CountryOfDestination>")
                objDocStringBuilder.Append("<PortOfDischarge>" + objPaymentPermit.HeaderOutPortOfDischarge + "</PortOfDischarge>")
                strTempString = objPaymentPermit.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutMAWBOBL>" + strTempString + "</OutMAWBOBL>")
                strTempString = objPaymentPermit.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<OutHAWBHBL>" + strTempString + "</OutHAWBHBL>")
                ' Place of release and place of receipt are escaped like the party names, which
                ' closes the descriptive part of the permit.
                strTempString = objPaymentPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<PlaceOfRelease>" + strTempString + "</PlaceOfRelease>")
                strTempString = objPaymentPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim()
                strTempString = strTempString.Replace("""", "&quot;")
                strTempString = strTempString.Replace("'", "&apos;")
                strTempString = strTempString.Replace("<", "&lt;")
                strTempString = strTempString.Replace(">", "&gt;")
                objDocStringBuilder.Append("<PlaceOfReceipt>" + strTempString + "</PlaceOfReceipt>")

                ' The per-permit amounts are copied into the XML as the permit's own strings,
                ' unformatted. The same strings are also parsed below to build the grand totals.
                objDocStringBuilder.Append("<TotalCustomsDutyAmount>" + objPaymentPermit.HeaderTotalCustomsDutyAmount + "</TotalCustomsDutyAmount>")
                objDocStringBuilder.Append("<TotalExciseDutyAmount>" + objPaymentPermit.HeaderTotalExciseDutyAmount + "</TotalExciseDutyAmount>")
                objDocStringBuilder.Append("<TotalCIFFOB>" + objPaymentPermit.HeaderTotalCIFFOB + "</TotalCIFFOB>")
                objDocStringBuilder.Append("<TotalGST>" + objPaymentPermit.HeaderTotalGST + "</TotalGST>")
                objDocStringBuilder.Append("<TotalAmountPaid>" + objPaymentPermit.HeaderTotalAmountPaid + "</TotalAmountPaid>")
                objDocStringBuilder.Append("<TotalNumberOfItems>" + objPaymentPermit.HeaderTotalNumberOfItems + "</TotalNumberOfItems>")
                objDocStringBuilder.Append("<GSTRate>" + objPaymentPermit.HeaderGSTRate + "</GSTRate>")
                objDocStringBuilder.Append("<CertificateNumber>" + objPaymentPermit.HeaderCertificateNumber + "</CertificateNumber>")

                'Totals
                strTotalCustomsDutyAmount = (Val(strTotalCustomsDutyAmount) + Val(objPaymentPermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalExciseDutyAmount = (Val(strTotalExciseDutyAmount) + Val(objPaymentPermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalCIFFOB = (Val(strTotalCIFFOB) + Val(objPaymentPermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalGST = (Val(strTotalGST) + Val(objPaymentPermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotalAmountPaid = (Val(strTotalAmountPaid) + Val(objPaymentPermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                objDocStringBuilder.Append("</TradeNetMessage>")
            Next

            'totals area
            objDocStringBuilder.Append("<ReportFooter>")
            ' The format "#.00" forces two decimals and drops a leading zero, so 20 becomes
            ' "20.00", 0.5 becomes ".50" and a total of 0 becomes ".00". Unlike the running sums,
            ' Format follows the current culture's decimal separator.
            objDocStringBuilder.Append("<GrandTotalCustomsDutyAmount>" + Format(Val(strTotalCustomsDutyAmount), "#.00") + "</GrandTotalCustomsDutyAmount>")
            objDocStringBuilder.Append("<GrandTotalExciseDutyAmount>" + Format(Val(strTotalExciseDutyAmount), "#.00") + "</GrandTotalExciseDutyAmount>")
            objDocStringBuilder.Append("<GrandTotalCIFFOBAmount>" + Format(Val(strTotalCIFFOB), "#.00") + "</GrandTotalCIFFOBAmount>")
            objDocStringBuilder.Append("<GrandTotalGSTAmount>" + Format(Val(strTotalGST), "#.00") + "</GrandTotalGSTAmount>")
            objDocStringBuilder.Append("<GrandTotalAmountPaid>" + Format(Val(strTotalAmountPaid), "#.00") + "</GrandTotalAmountPaid>")
            objDocStringBuilder.Append("</ReportFooter>")
            objDocStringBuilder.Append("</SubmittedDeclarationReport>")

            'write xml to file
            strXMLFile = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "SubmittedDeclarationReport.xml"
            ' The old report is deleted only after the document has been fully built. Once this
            ' point is passed, the previous file is gone even if opening the writer then fails.
            If System.IO.File.Exists(strXMLFile) Then
                System.IO.File.Delete(strXMLFile)
            End If
            x = New System.IO.StreamWriter(strXMLFile)
            ' StreamWriter.Write(Object) writes the builder's ToString, which is the complete
            ' document in one call.
            x.Write(objDocStringBuilder)
            ' Close flushes the buffered text to disk and releases the file, so other readers can
            ' open the report after this line.
            x.Close()

        Catch ex As Exception
            ' The exception is passed on to the caller unchanged in type, and the Finally block
            ' below still runs before it leaves the method.
            Throw ex
        Finally
            ' Closing here covers every path: a normal finish, a failed query and a failed file
            ' write all release the connection.
            sqlDatabaseConnection.Close()
            ' The parameter is passed ByVal, so this clears only the method's own reference. The
            ' caller's collection and variable are untouched.
            objInPaymentPermits = Nothing
        End Try
    End Sub

End Class
