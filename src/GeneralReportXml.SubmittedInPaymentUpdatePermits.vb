' Builds an XML report of submitted declarations from a collection of InPaymentUpdatePermit
' objects and writes it to SubmittedDeclarationReport.xml in the database directory. The single
' method opens one SQL connection and looks up the company's three name lines by CR number for the
' header. It then walks the permits in enumeration order, writing one TradeNetMessage element each
' and adding five amounts to running totals, which a footer reports after the loop. The XML is
' assembled as text in a StringBuilder, with free-text fields escaped by chained Replace calls,
' and is written to disk only after every element has been built.
Imports System.Text
Imports System.IO
Imports TradEPermit.UC
Imports System.Data.SqlClient
Imports TradEConnectDC
Imports CalnoRix.Utilities.clsString

Partial Public Class GeneralReportXml

#Region "Procedure and Function"
    ''' <summary>
    ''' Takes the permits, the company CR number, the user and the report filters. The message type,
    ''' declaration type and date range are only echoed into the header and are not used to select
    ''' permits, so the caller must pass a collection that is already chosen. Nothing is returned:
    ''' the result is the file on disk, and any failure is thrown back to the caller.
    ''' </summary>
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As InPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)

        'purpose: create a xml file to store the list of inward declaration keyed in by the user.
        Dim xmlbuilder As New System.Text.StringBuilder
        Dim strLine As String = ""
        ' The running totals are kept as text and re-read with Val after each permit. Val always
        ' reads "." as the decimal point, so the sums are written back with the invariant
        ' culture, which also writes ".".
        Dim strTotal1 As String = "0.00"
        Dim strTotal2 As String = "0.00"
        Dim strTotal3 As String = "0.00"
        Dim strTotal5 As String = "0.00"
        Dim strTotal6 As String = "0.00"
        Dim intCount As Integer = 0
        Dim strItem As StringBuilder = New StringBuilder

        ' Scratch holder for each escaped value just before it is appended; it is overwritten for
        ' every field.
        Dim strMsg As String
        ' Holds each of the three company name lines in turn; every lookup below overwrites it.
        Dim strCompanyName1 As String = ""
        ' One connection serves all three name lookups and is closed in the Finally block whether
        ' the report succeeds or not.
        Dim strSQLConnection As String = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim cnSQL As New SqlConnection(strSQLConnection)
        Dim cmd As New SqlCommand
        Try
            cnSQL.Open()
            cmd.Connection = cnSQL
            ' SqlCommand.CommandTimeout is in seconds, so each lookup may run for up to two
            ' minutes before SqlClient raises a timeout.
            cmd.CommandTimeout = 120

            Dim strDateFrom As String = ""
            ' A date equal to MinDate means no start bound was given, and DateFrom is written as
            ' an empty element. Otherwise day, month and year are joined with slashes without zero
            ' padding, so a single-digit day or month keeps one digit.
            If dteDateFrom = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            Dim strDateTo As String = ""
            ' Same rule as the start date: MinDate gives an empty DateTo element.
            If dteDateTo = CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If

            xmlbuilder.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            ' Root element holding, in order, the ReportHeader, one TradeNetMessage per permit and
            ' the ReportFooter.
            xmlbuilder.Append("<SubmittedDeclarationReport>")

            'Report Header Part
            xmlbuilder.Append("<ReportHeader>")
            ' The CR number goes into the header as passed, and the same value keys the three name
            ' lookups below.
            xmlbuilder.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")

            ' The parameter is added once and stays on the command, so the three name queries
            ' reuse it by changing only CommandText.
            cmd.Parameters.AddWithValue("@CompanyCRNumber", strCompanyCRNumber)
            cmd.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' When no party row matches, ExecuteScalar gives Nothing and the empty CompanyName1
            ' element is written instead.
            strCompanyName1 = cmd.ExecuteScalar

            If Not strCompanyName1 Is Nothing Then
                ' & must be replaced first. Otherwise the entities added by the later replacements
                ' would be escaped again, and "<" would end up as "&amp;lt;".
                strCompanyName1 = strCompanyName1.Replace("&", "&amp;").Trim
                strCompanyName1 = strCompanyName1.Replace("""", "&quot;")
                strCompanyName1 = strCompanyName1.Replace("'", "&apos;")
                strCompanyName1 = strCompanyName1.Replace("<", "&lt;")
                strCompanyName1 = strCompanyName1.Replace(">", "&gt;")
                xmlbuilder.Append("<CompanyName1>" & strCompanyName1 & "</CompanyName1>")
            Else
                xmlbuilder.Append("<CompanyName1></CompanyName1>")
            End If

            cmd.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast turns both a missing row and a database null column into Nothing, so either
            ' case produces an empty CompanyName2 element.
            strCompanyName1 = TryCast(cmd.ExecuteScalar, String)

            If Not strCompanyName1 Is Nothing Then
                strCompanyName1 = strCompanyName1.Replace("&", "&amp;").Trim
                strCompanyName1 = strCompanyName1.Replace("""", "&quot;")
                strCompanyName1 = strCompanyName1.Replace("'", "&apos;")
                strCompanyName1 = strCompanyName1.Replace("<", "&lt;")
                strCompanyName1 = strCompanyName1.Replace(">", "&gt;")
                xmlbuilder.Append("<CompanyName2>" & strCompanyName1 & "</CompanyName2>")
            Else
                xmlbuilder.Append("<CompanyName2></CompanyName2>")
            End If

            ' The third name line goes through the same lookup, cast and escape steps as the
            ' second.
            cmd.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CompanyCRNumber"
            strCompanyName1 = TryCast(cmd.ExecuteScalar, String)

            If Not strCompanyName1 Is Nothing Then
                strCompanyName1 = strCompanyName1.Replace("&", "&amp;").Trim
                strCompanyName1 = strCompanyName1.Replace("""", "&quot;")
                strCompanyName1 = strCompanyName1.Replace("'", "&apos;")
                strCompanyName1 = strCompanyName1.Replace("<", "&lt;")
                strCompanyName1 = strCompanyName1.Replace(">", "&gt;")
                xmlbuilder.Append("<CompanyName3>" & strCompanyName1 & "</CompanyName3>")
            Else
                xmlbuilder.Append("<CompanyName3></CompanyName3>")
            End If

            ' The user ID is escaped the same way as the names; the message type, declaration type
            ' and dates below are appended as they are.
            strMsg = strUserID.Replace("&", "&amp;").Trim
            strMsg = strMsg.Replace("""", "&quot;")
            strMsg = strMsg.Replace("'", "&apos;")
            strMsg = strMsg.Replace("<", "&lt;")
            strMsg = strMsg.Replace(">", "&gt;")
            xmlbuilder.Append("<UserID>" & strMsg & "</UserID>")
            xmlbuilder.Append("<MessageType>" & strMessageType & "</MessageType>")
            xmlbuilder.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")
            ' These are empty when the matching date parameter was MinDate.
            xmlbuilder.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            xmlbuilder.Append("<DateTo>" & strDateTo & "</DateTo>")
            xmlbuilder.Append("</ReportHeader>")

            'end header part

            'Data Part
            For Each objTempPermit As InPaymentUpdatePermit In objInPaymentPermits
                intCount += 1


                ' Each permit becomes one TradeNetMessage element, appended in the order the
                ' collection enumerates.
                xmlbuilder.Append("<TradeNetMessage>")
                xmlbuilder.Append("<JobNumber>" & objTempPermit.HeaderJobNumber & "</JobNumber>")
                xmlbuilder.Append("<PermitNumber>" & objTempPermit.HeaderPermitNumber & "</PermitNumber>")
                xmlbuilder.Append("<PermitApprovalDate>" & objTempPermit.HeaderApprovalDate & "</PermitApprovalDate>")
                xmlbuilder.Append("<PreviousPermitNumber>" & objTempPermit.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")

                ' Trim runs after the & replacement, which adds no whitespace, so the result
                ' matches trimming first. Each name property must return a string here, because
                ' calling Replace on Nothing raises a NullReferenceException, which the Catch
                ' below passes on, and no file is written.
                strMsg = objTempPermit.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<ImporterPartyName1>" & strMsg & "</ImporterPartyName1>")
                strMsg = objTempPermit.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<ImporterPartyName2>" & strMsg & "</ImporterPartyName2>")
                strMsg = objTempPermit.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<ImporterPartyName3>" & strMsg & "</ImporterPartyName3>")

                strMsg = objTempPermit.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<ExporterPartyName1>" & strMsg & "</ExporterPartyName1>")
                strMsg = objTempPermit.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<ExporterPartyName2>" & strMsg & "</ExporterPartyName2>")
                strMsg = objTempPermit.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<ExporterPartyName3>" & strMsg & "</ExporterPartyName3>")

                strMsg = objTempPermit.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InCarrierAgentName1>" & strMsg & "</InCarrierAgentName1>")
                strMsg = objTempPermit.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InCarrierAgentName2>" & strMsg & "</InCarrierAgentName2>")
                strMsg = objTempPermit.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InCarrierAgentName3>" & strMsg & "</InCarrierAgentName3>")

                strMsg = objTempPermit.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutCarrierAgentName1>" & strMsg & "</OutCarrierAgentName1>")
                strMsg = objTempPermit.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutCarrierAgentName2>" & strMsg & "</OutCarrierAgentName2>")
                strMsg = objTempPermit.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutCarrierAgentName3>" & strMsg & "</OutCarrierAgentName3>")

                strMsg = objTempPermit.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<SupplierManufacturerName>" & strMsg & "</SupplierManufacturerName>")

                ' Vessel, flight and bill numbers are free text too, so they get the same five
                ' replacements as the party names.
                strMsg = objTempPermit.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InVesselFlightNumber>" & strMsg & "</InVesselFlightNumber>")
                strMsg = objTempPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InVesselName>" & strMsg & "</InVesselName>")
                xmlbuilder.Append("<CountryOfOrigin>" & objTempPermit.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                xmlbuilder.Append("<PortOfLoading>" & objTempPermit.HeaderInPortOfLoading & "</PortOfLoading>")

                strMsg = objTempPermit.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InMAWBOBL>" & strMsg & "</InMAWBOBL>")
                strMsg = objTempPermit.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<InHAWBHBL>" & strMsg & "</InHAWBHBL>")

                strMsg = objTempPermit.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutVesselFlightNumber>" & strMsg & "</OutVesselFlightNumber>")
                strMsg = objTempPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutVesselName>" & strMsg & "</OutVesselName>")
                xmlbuilder.Append("<CountryOfDestination>" & objTempPermit.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                xmlbuilder.Append("<PortOfDischarge>" & objTempPermit.HeaderOutPortOfDischarge & "</PortOfDischarge>")

                strMsg = objTempPermit.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutMAWBOBL>" & strMsg & "</OutMAWBOBL>")
                strMsg = objTempPermit.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<OutHAWBHBL>" & strMsg & "</OutHAWBHBL>")

                ' Place of release and place of receipt are the last escaped fields of each
                ' permit.
                strMsg = objTempPermit.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<PlaceOfRelease>" & strMsg & "</PlaceOfRelease>")
                strMsg = objTempPermit.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strMsg = strMsg.Replace("""", "&quot;")
                strMsg = strMsg.Replace("'", "&apos;")
                strMsg = strMsg.Replace("<", "&lt;")
                strMsg = strMsg.Replace(">", "&gt;")
                xmlbuilder.Append("<PlaceOfReceipt>" & strMsg & "</PlaceOfReceipt>")

                ' The five amounts are written in their own text form here. The footer totals are
                ' built from the same five properties.
                xmlbuilder.Append("<TotalCustomsDutyAmount>" & objTempPermit.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                xmlbuilder.Append("<TotalExciseDutyAmount>" & objTempPermit.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                xmlbuilder.Append("<TotalCIFFOB>" & objTempPermit.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                xmlbuilder.Append("<TotalGST>" & objTempPermit.HeaderTotalGST & "</TotalGST>")
                xmlbuilder.Append("<TotalAmountPaid>" & objTempPermit.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                xmlbuilder.Append("<TotalNumberOfItems>" & objTempPermit.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                xmlbuilder.Append("<GSTRate>" & objTempPermit.HeaderGSTRate & "</GSTRate>")
                xmlbuilder.Append("<CertificateNumber>" & objTempPermit.HeaderCertificateNumber & "</CertificateNumber>")
                ' Val reads only the leading number of each amount, so a blank or non-numeric
                ' amount adds 0. For example, a running 12.5 plus an amount of 7.25 is stored back
                ' as 19.75 for the next permit.
                strTotal1 = (Val(strTotal1) + Val(objTempPermit.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotal2 = (Val(strTotal2) + Val(objTempPermit.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotal3 = (Val(strTotal3) + Val(objTempPermit.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotal5 = (Val(strTotal5) + Val(objTempPermit.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strTotal6 = (Val(strTotal6) + Val(objTempPermit.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Closes this permit's element only after its totals are added, so the XML and the
                ' sums stay in step permit by permit.
                xmlbuilder.Append("</TradeNetMessage>")

            Next

            ' The footer is written after the loop, so each grand total covers every permit.
            ' Format with #.00 rounds to two decimals in the current culture and drops a leading
            ' zero: 19.75 stays 19.75, 0.5 becomes .50, and an empty permit collection gives .00.
            xmlbuilder.Append("<ReportFooter>")
            xmlbuilder.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strTotal1), "#.00") & "</GrandTotalCustomsDutyAmount>")
            xmlbuilder.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strTotal2), "#.00") & "</GrandTotalExciseDutyAmount>")
            xmlbuilder.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strTotal3), "#.00") & "</GrandTotalCIFFOBAmount>")
            xmlbuilder.Append("<GrandTotalGSTAmount>" & Format(Val(strTotal5), "#.00") & "</GrandTotalGSTAmount>")
            xmlbuilder.Append("<GrandTotalAmountPaid>" & Format(Val(strTotal6), "#.00") & "</GrandTotalAmountPaid>")
            xmlbuilder.Append("</ReportFooter>")
            xmlbuilder.Append("</SubmittedDeclarationReport>")

            ' The file name is fixed, so every run replaces the previous report in the database
            ' directory.
            Dim xmlfile As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "SubmittedDeclarationReport.xml"

            ' The old report is deleted first so the file holds only this run's XML.
            If File.Exists(xmlfile) Then
                File.Delete(xmlfile)
            End If
            ' A StreamWriter given only a path writes UTF-8 without a byte order mark, matching
            ' the encoding declared at the top of the XML.
            Dim IO As New IO.StreamWriter(xmlfile)
            ' The builder's accumulated text is written in one call, so the file is either
            ' produced whole or not started if building failed earlier.
            IO.Write(xmlbuilder)
            ' Close flushes the buffered text to disk and releases the file for readers of the
            ' report.
            IO.Close()

        Catch ex As Exception
            ' The exception goes on to the caller, after the Finally block has closed the
            ' connection.
            Throw ex
        Finally
            ' Runs on both the success and the failure path, so the connection opened at the start
            ' is closed either way.
            cnSQL.Close()
            objInPaymentPermits = Nothing
        End Try

    End Sub


#End Region

End Class
