' Builds a submitted-declaration report as one XML string and writes it to
' SubmittedDeclarationReport.xml in the database directory. The method first reads the company's
' three name lines from ttec_party by CR number over a SQL Server connection. It then writes a
' ReportHeader with those names, the user ID, the message and declaration types and the optional
' date range, followed by one TradeNetMessage element per permit in the collection. While looping,
' it keeps running sums of several per-permit totals as strings, and these become the ReportFooter
' grand totals. Because the XML is assembled by concatenation, free-text fields pass through a
' five-step entity replacement before they are appended, and the connection is closed in Finally
' whether or not an error occurs.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Xml
Imports CalnoRix.Utilities
Imports TradEConnectUC
Imports TradEConnectDC
Imports TradEConnectShared
Imports TradEPermit.UC

Partial Public Class GeneralReportXml
    ''' <summary>
    ''' The method returns nothing, and its only output is the file on disk. Any exception from the
    ''' lookups, the loop or the file write reaches the Catch block and is thrown again to the
    ''' caller, so the file is only recreated when every earlier step succeeds.
    ''' </summary>
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As TradEPermit.UC.OutwardUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)
        Dim sbReportXML As New System.Text.StringBuilder
        Dim strDBConnectionstring, strTemp, strDateFrom, strDateTo, strCompanyName As String
        Dim sqlConnection As SqlConnection
        Dim sqlCommand As SqlCommand
        ' The grand totals are kept as strings rather than numbers. Each loop pass parses the
        ' current string with Val, adds the permit's value and stores the result back as a string,
        ' so each total starts as "0.00" and is rewritten once per permit.
        Dim strGrandTotalCustomsDutyAmount, strGrandTotalExciseDutyAmount, strGrandTotalGrossWeight, strGrandTotalGSTAmount, strGrandTotalCIFFOBAmount As String
        Dim intCounter As Integer
        Dim builder As New StringBuilder
        strTemp = ""
        strGrandTotalCustomsDutyAmount = "0.00"
        strGrandTotalExciseDutyAmount = "0.00"
        strGrandTotalGrossWeight = "0.00"
        strGrandTotalGSTAmount = "0.00"
        strGrandTotalCIFFOBAmount = "0.00"
        intCounter = 0
        ' The connection string comes from the registry reader, and the connection object is
        ' created here. It is only opened inside the Try block, so a failure to open still reaches
        ' the Finally block that closes it.
        strDBConnectionstring = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        sqlConnection = New SqlConnection(strDBConnectionstring)
        sqlCommand = New SqlCommand
        strCompanyName = ""
        Try
            sqlConnection.Open()
            sqlCommand.Connection = sqlConnection
            ' This 120-second limit applies separately to each of the three company-name queries
            ' that reuse this command object.
            sqlCommand.CommandTimeout = 120
            strDateFrom = ""
            ' MinDate acts as an "unset" marker. A date equal to it becomes an empty string, and
            ' an empty DateFrom element is written instead of a date.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                strDateFrom = ""
            Else
                ' Day and month are not zero-padded and the order is day/month/year. For example,
                ' day 5, month 3 and year Y give "5/3/Y".
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If
            ' The To date is handled the same way as the From date: the MinDate marker gives an
            ' empty DateTo element, and any other value gives the unpadded day/month/year text.
            strDateTo = ""
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If
            ' The declaration says UTF-8. The StreamWriter opened from a path further down also
            ' writes UTF-8 by default, so the bytes match the declared encoding.
            sbReportXML.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sbReportXML.Append("<SubmittedDeclarationReport>")
            '-- Report Details
            sbReportXML.Append("<ReportHeader>")
            '-- Company Code
            sbReportXML.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")
            ' The parameter is added once and stays in the command's Parameters collection while
            ' only CommandText changes, so all three name queries bind the same value. A Nothing
            ' CR number is sent as an empty string, because AddWithValue with Nothing would leave
            ' the parameter without a value and the query would fail.
            sqlCommand.Parameters.AddWithValue("@CompanyCRNumber", If(strCompanyCRNumber, ""))
            '-- Company Name 1
            sqlCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' If no party row matches, ExecuteScalar returns Nothing and the Else branch writes an
            ' empty CompanyName1 element.
            strCompanyName = sqlCommand.ExecuteScalar
            If (Not strCompanyName Is Nothing) Then
                ' "&" must be replaced before the other characters. Otherwise the "&" inside
                ' each added "&quot;", "&apos;", "&lt;" or "&gt;" would be escaped again,
                ' giving "&amp;lt;". Trim only removes whitespace at the ends, so it does not
                ' affect the escaping.
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace(Chr(60), "&lt;")
                strCompanyName = strCompanyName.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                sbReportXML.Append("<CompanyName1></CompanyName1>")
            End If

            '-- Company Name 2
            sqlCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast yields Nothing both when no row matches and when the column holds a database
            ' null, so either case produces an empty CompanyName2 element.
            strCompanyName = TryCast(sqlCommand.ExecuteScalar, String)
            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace(Chr(60), "&lt;")
                strCompanyName = strCompanyName.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                sbReportXML.Append("<CompanyName2></CompanyName2>")
            End If

            '-- Company Name 3
            sqlCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' This is the same pattern for the third name line. A missing row or a null column
            ' value produces an empty CompanyName3 element.
            strCompanyName = TryCast(sqlCommand.ExecuteScalar, String)
            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace(Chr(60), "&lt;")
                strCompanyName = strCompanyName.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                sbReportXML.Append("<CompanyName3></CompanyName3>")
            End If
            '-- User ID
            strTemp = strUserID.Replace("&", "&amp;").Trim
            strTemp = strTemp.Replace(Chr(34), "&quot;")
            strTemp = strTemp.Replace(Chr(39), "&apos;")
            strTemp = strTemp.Replace(Chr(60), "&lt;")
            strTemp = strTemp.Replace(Chr(62), "&gt;")
            ' The user ID has gone through the same five replacements as the company names.
            ' strUserID must not be Nothing, because Replace is called on it directly with no null
            ' check.
            sbReportXML.Append("<UserID>" & strTemp & "</UserID>")

            '-- Message type
            sbReportXML.Append("<MessageType>" & strMessageType & "</MessageType>")

            '-- Declaration Type
            sbReportXML.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")

            ' These elements are empty when the corresponding argument equalled the MinDate
            ' marker, so the consumer of the XML has to treat an empty element as "no limit".
            sbReportXML.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            sbReportXML.Append("<DateTo>" & strDateTo & "</DateTo>")


            sbReportXML.Append("</ReportHeader>")


            '-- Header Data    
            For Each sheetShipment As TradEPermit.UC.OutwardUpdatePermit In objInPaymentPermits
                ' The loop produces one TradeNetMessage element per permit, in the collection's
                ' enumeration order. An empty collection gives a report with a header and a footer
                ' whose totals are all zero.
                intCounter = intCounter + 1
                sbReportXML.Append("<TradeNetMessage>")
                ' Job number, permit number, approval date and previous permit number are written
                ' as the property values convert to text, with no entity replacement.
                sbReportXML.Append("<JobNumber>" & sheetShipment.HeaderJobNumber & "</JobNumber>")
                sbReportXML.Append("<PermitNumber>" & sheetShipment.HeaderPermitNumber & "</PermitNumber>")
                sbReportXML.Append("<PermitApprovalDate>" & sheetShipment.HeaderApprovalDate & "</PermitApprovalDate>")
                sbReportXML.Append("<PreviousPermitNumber>" & sheetShipment.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")
                ' Each free-text header field below follows the same order: replace "&" first,
                ' then trim, then the quote, apostrophe and angle-bracket replacements. Every one
                ' of these properties must be non-Nothing, since Replace is called on it directly.
                strTemp = sheetShipment.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<ImporterPartyName1>" & strTemp & "</ImporterPartyName1>")
                strTemp = sheetShipment.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<ImporterPartyName2>" & strTemp & "</ImporterPartyName2>")
                strTemp = sheetShipment.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<ImporterPartyName3>" & strTemp & "</ImporterPartyName3>")
                strTemp = sheetShipment.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<ExporterPartyName1>" & strTemp & "</ExporterPartyName1>")
                strTemp = sheetShipment.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<ExporterPartyName2>" & strTemp & "</ExporterPartyName2>")
                strTemp = sheetShipment.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<ExporterPartyName3>" & strTemp & "</ExporterPartyName3>")
                ' The in-carrier and out-carrier agent names follow the same three-line pattern as
                ' the importer and exporter names. Each line gets its own element, with the suffix
                ' 1 to 3 taken from the property name.
                strTemp = sheetShipment.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InCarrierAgentName1>" & strTemp & "</InCarrierAgentName1>")
                strTemp = sheetShipment.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InCarrierAgentName2>" & strTemp & "</InCarrierAgentName2>")
                strTemp = sheetShipment.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InCarrierAgentName3>" & strTemp & "</InCarrierAgentName3>")
                strTemp = sheetShipment.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutCarrierAgentName1>" & strTemp & "</OutCarrierAgentName1>")
                strTemp = sheetShipment.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutCarrierAgentName2>" & strTemp & "</OutCarrierAgentName2>")
                strTemp = sheetShipment.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutCarrierAgentName3>" & strTemp & "</OutCarrierAgentName3>")
                ' Vessel or flight numbers and vessel names are escaped like the party names.
                ' Country of origin and port of loading, just below, are appended as they are.
                strTemp = sheetShipment.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                strTemp = sheetShipment.HeaderInVesselName.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InVesselName>" & strTemp & "</InVesselName>")
                sbReportXML.Append("<CountryOfOrigin>" & sheetShipment.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                sbReportXML.Append("<PortOfLoading>" & sheetShipment.HeaderInPortOfLoading & "</PortOfLoading>")
                ' The master and house bill fields for the inbound leg are escaped here. The
                ' outbound leg repeats the same pattern further down.
                strTemp = sheetShipment.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InMAWBOBL>" & strTemp & "</InMAWBOBL>")
                strTemp = sheetShipment.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<InHAWBHBL>" & strTemp & "</InHAWBHBL>")
                strTemp = sheetShipment.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                strTemp = sheetShipment.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutVesselName>" & strTemp & "</OutVesselName>")
                sbReportXML.Append("<CountryOfDestination>" & sheetShipment.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                sbReportXML.Append("<PortOfDischarge>" & sheetShipment.HeaderOutPortOfDischarge & "</PortOfDischarge>")
                strTemp = sheetShipment.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutMAWBOBL>" & strTemp & "</OutMAWBOBL>")
                strTemp = sheetShipment.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<OutHAWBHBL>" & strTemp & "</OutHAWBHBL>")
                ' Place of release and place of receipt are the last escaped text fields in each
                ' message. Everything after them in the message is a total, a count, a rate or a
                ' certificate number.
                strTemp = sheetShipment.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<PlaceOfRelease>" & strTemp & "</PlaceOfRelease>")
                strTemp = sheetShipment.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace(Chr(60), "&lt;")
                strTemp = strTemp.Replace(Chr(62), "&gt;")
                sbReportXML.Append("<PlaceOfReceipt>" & strTemp & "</PlaceOfReceipt>")
                ' These per-permit totals are copied into the XML as given. The same strings are
                ' also parsed with Val just below to build the grand totals, so no rounding is
                ' applied to them here.
                sbReportXML.Append("<TotalCustomsDutyAmount>" & sheetShipment.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                sbReportXML.Append("<TotalExciseDutyAmount>" & sheetShipment.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                sbReportXML.Append("<TotalCIFFOB>" & sheetShipment.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                sbReportXML.Append("<TotalGST>" & sheetShipment.HeaderTotalGST & "</TotalGST>")
                sbReportXML.Append("<TotalAmountPaid>" & sheetShipment.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                sbReportXML.Append("<TotalNumberOfItems>" & sheetShipment.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                sbReportXML.Append("<GSTRate>" & sheetShipment.HeaderGSTRate & "</GSTRate>")
                sbReportXML.Append("<CertificateNumber>" & sheetShipment.HeaderCertificateNumber & "</CertificateNumber>")

                ' Val reads only the leading number in a string, always with "." as the decimal
                ' point, and gives 0 for an empty or non-numeric string. Converting the sum back
                ' with InvariantCulture keeps "." as the decimal point, so the next pass can parse
                ' it again. Example: "0.00" plus "12.5" gives "12.5", and then adding "7.25" gives
                ' "19.75".
                strGrandTotalCustomsDutyAmount = (Val(strGrandTotalCustomsDutyAmount) + Val(sheetShipment.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalExciseDutyAmount = (Val(strGrandTotalExciseDutyAmount) + Val(sheetShipment.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalCIFFOBAmount = (Val(strGrandTotalCIFFOBAmount) + Val(sheetShipment.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalGSTAmount = (Val(strGrandTotalGSTAmount) + Val(sheetShipment.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' This running sum adds HeaderTotalAmountPaid into the variable named
                ' strGrandTotalGrossWeight. The footer writes that variable out as
                ' GrandTotalAmountPaid.
                strGrandTotalGrossWeight = (Val(strGrandTotalGrossWeight) + Val(sheetShipment.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                sbReportXML.Append("</TradeNetMessage>")
            Next

            '-- Report Footer
            sbReportXML.Append("<ReportFooter>")
            ' The "#.00" format always shows two decimals but drops a leading zero. So 19.75 gives
            ' "19.75", 1234.5 gives "1234.50", 0.5 gives ".50" and a zero total gives ".00".
            sbReportXML.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strGrandTotalCustomsDutyAmount), "#.00") & "</GrandTotalCustomsDutyAmount>")
            sbReportXML.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strGrandTotalExciseDutyAmount), "#.00") & "</GrandTotalExciseDutyAmount>")
            sbReportXML.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strGrandTotalCIFFOBAmount), "#.00") & "</GrandTotalCIFFOBAmount>")
            sbReportXML.Append("<GrandTotalGSTAmount>" & Format(Val(strGrandTotalGSTAmount), "#.00") & "</GrandTotalGSTAmount>")
            ' GrandTotalAmountPaid is taken from the sum of each permit's HeaderTotalAmountPaid,
            ' which was accumulated in strGrandTotalGrossWeight.
            sbReportXML.Append("<GrandTotalAmountPaid>" & Format(Val(strGrandTotalGrossWeight), "#.00") & "</GrandTotalAmountPaid>")
            sbReportXML.Append("</ReportFooter>")
            sbReportXML.Append("</SubmittedDeclarationReport>")

            '-- Write to XML file first
            Dim strPath As String

            ' The directory string is joined to the file name with no separator added, so it has
            ' to end with a path separator for the file to land inside that directory. The fixed
            ' file name means each run replaces the previous report.
            strPath = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "SubmittedDeclarationReport.xml"
            ' Any earlier report is removed before writing. A delete failure, such as the file
            ' being locked, is thrown to the caller, and no new report is written in that case.
            If File.Exists(strPath) Then
                File.Delete(strPath)
            End If

            ' The StreamWriter creates the file and writes UTF-8 by default. Write receives the
            ' StringBuilder itself, and its full text goes to the file in a single call.
            Dim objWriter As New System.IO.StreamWriter(strPath)
            objWriter.Write(sbReportXML)
            ' Close flushes the buffered text to disk and releases the file handle. The report is
            ' only complete on disk after this line runs.
            objWriter.Close()
        Catch ex As Exception
            ' The exception is thrown again after the connection is closed in Finally, so callers
            ' see the same failure that stopped the report.
            Throw ex
        Finally
            ' This Close runs on success and on any exception, including a failed Open. Closing a
            ' connection that was never opened does nothing.
            sqlConnection.Close()
            objInPaymentPermits = Nothing
        End Try
    End Sub


End Class
