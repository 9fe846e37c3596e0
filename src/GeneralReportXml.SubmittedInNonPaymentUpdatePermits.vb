' Builds an XML report of submitted declarations and writes it to one file on disk. The caller
' passes in a collection of permits plus header values. The company CR number is used to look up
' up to three company names in the local database. Each permit becomes a TradeNetMessage element,
' with its free-text fields XML-escaped, and five amount fields are summed into grand totals for
' the footer. The whole document is built in memory as a single line with no whitespace, then
' written over any earlier copy of SubmittedDeclarationReport.xml.
Imports TradEPermit.UC
Imports System.Text
Imports System.Data.SqlClient
Imports CalnoRix.Utilities
Imports System.IO
Imports System.Xml

Partial Public Class GeneralReportXml


    ''' <summary>
    ''' The only database work here is the three name lookups; every other value comes from the
    ''' arguments or from the permit objects. The report always has a header and a footer, so an
    ''' empty collection still gives a valid document with no TradeNetMessage elements and all five
    ''' grand totals formatted as ".00".
    ''' </summary>
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As InNonPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As DateTime, ByVal dteDateTo As DateTime)

        Dim strSBReport As New StringBuilder
        Dim strSql As String = ""
        Dim strConnection As String = ""
        Dim conn As SqlConnection
        Dim sqlCom As SqlCommand
        Dim iRecords As Integer = 0
        Dim strGrandTotalCusDutyAmt As String = "0.00"
        Dim strGrandTotalExeDutyAmt As String = "0.00"
        Dim strGrandTotalCIFFOBAmt As String = "0.00"
        Dim strGrandTotalGSTAmt As String = "0.00"
        Dim strGrandTotalAmtPaid As String = "0.00"
        Dim strTemp As String = ""
        Dim strName As String = ""
        Dim strDateFrom As String
        Dim strDateTo As String
        Dim intToday, intMonthToday, intYrToday As Integer
        Dim arrDate(4) As String


        ' Both arguments are passed exactly as shown. The connection opened from this string must
        ' reach a database that has the ttec_party table queried below.
        strConnection = CalnoRixRegReader.getConnString("SQLEXPRESS", "")

        conn = New SqlConnection(strConnection)
        sqlCom = New SqlCommand

        Try

            conn.Open()

            sqlCom.Connection = conn
            ' SqlCommand.CommandTimeout is in seconds, so each lookup may run for up to two
            ' minutes before it fails.
            sqlCom.CommandTimeout = 120

            strDateFrom = ""
            ' A from-date equal to CalnoRixConstant.MinDate means no lower bound was given, and it
            ' gives an empty DateFrom element.
            If dteDateFrom = CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                ' The parts are joined as day/month/year with no zero padding, so day 5 of month 3
                ' gives "5/3/" followed by the full year. The result never depends on the current
                ' culture, and it holds only digits and slashes, so it needs no escaping.
                intToday = dteDateFrom.Day
                intMonthToday = dteDateFrom.Month
                intYrToday = dteDateFrom.Year
                arrDate(0) = intToday.ToString
                arrDate(1) = "/"
                arrDate(2) = intMonthToday.ToString
                arrDate(3) = "/"
                arrDate(4) = intYrToday.ToString
                strDateFrom = String.Concat(arrDate)
            End If

            strDateTo = ""
            ' Same rule as the from-date: MinDate gives an empty DateTo element. The five-slot
            ' arrDate buffer is reused, and every slot is overwritten before the concatenation.
            If dteDateTo = CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                intToday = dteDateTo.Day
                intMonthToday = dteDateTo.Month
                intYrToday = dteDateTo.Year
                arrDate(0) = intToday.ToString
                arrDate(1) = "/"
                arrDate(2) = intMonthToday.ToString
                arrDate(3) = "/"
                arrDate(4) = intYrToday.ToString
                strDateTo = String.Concat(arrDate)
            End If

            ' The declared encoding matches the StreamWriter used at the end, which writes UTF-8
            ' by default.
            strSBReport.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            strSBReport.Append("<SubmittedDeclarationReport>")

            strSBReport.Append("<ReportHeader>")
            ' The CR number goes into the element as it is, without the escaping applied to the
            ' names below.
            strSBReport.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")

            ' The parameter is added once and stays in the command's Parameters collection, so all
            ' three lookups below reuse it while only CommandText changes.
            sqlCom.Parameters.AddWithValue("@CompanyCRNumber", strCompanyCRNumber)

            sqlCom.CommandText = "SELECT Company_Name_1 FROM ttec_party " & _
                                    "WHERE Company_CR_Number = @CompanyCRNumber"
            ' ExecuteScalar returns the first column of the first row, or Nothing when no party
            ' matches the CR number. In that case the element is written empty.
            strName = sqlCom.ExecuteScalar

            If Not strName Is Nothing Then
                ' The ampersand must be escaped first; if it came later, the "&" inside
                ' "&quot;", "&lt;" and the other entities would be escaped again into
                ' "&amp;quot;" and similar. Every escaping block in this method keeps this
                ' order.
                strName = strName.Replace("&", "&amp;").Trim
                strName = strName.Replace(Chr(34), "&quot;")
                strName = strName.Replace(Chr(39), "&apos;")
                strName = strName.Replace("<", "&lt;")
                strName = strName.Replace(">", "&gt;")

                ' The escaped name goes between the tags. Escaping quotes and apostrophes is not
                ' strictly needed in element text, but it keeps the same output rule for all
                ' names.
                strSBReport.Append("<CompanyName1>" & strName & "</CompanyName1>")
            Else
                strSBReport.Append("<CompanyName1>" & "" & "</CompanyName1>")
            End If

            sqlCom.CommandText = "SELECT Company_Name_2 FROM ttec_party " & _
                      "WHERE Company_CR_Number = @CompanyCRNumber"
            ' TryCast turns both a missing row and a database NULL, which arrives as DBNull, into
            ' Nothing. Either case ends up in the empty-element branch.
            strName = TryCast(sqlCom.ExecuteScalar, String)

            If Not strName Is Nothing Then
                ' Trim runs after the ampersand replacement, so leading and trailing spaces are
                ' dropped before the remaining entities are added.
                strName = strName.Replace("&", "&amp;").Trim
                strName = strName.Replace(Chr(34), "&quot;")
                strName = strName.Replace(Chr(39), "&apos;")
                strName = strName.Replace("<", "&lt;")
                strName = strName.Replace(">", "&gt;")

                strSBReport.Append("<CompanyName2>" & strName & "</CompanyName2>")
            Else
                strSBReport.Append("<CompanyName2>" & "" & "</CompanyName2>")
            End If

            sqlCom.CommandText = "SELECT Company_Name_3 FROM ttec_party " & _
                                   "WHERE Company_CR_Number = @CompanyCRNumber"
            ' Third name line, handled the same way as the second: a missing party or a NULL
            ' column gives an empty CompanyName3.
            strName = TryCast(sqlCom.ExecuteScalar, String)

            If Not strName Is Nothing Then
                strName = strName.Replace("&", "&amp;").Trim
                strName = strName.Replace(Chr(34), "&quot;")
                strName = strName.Replace(Chr(39), "&apos;")
                strName = strName.Replace("<", "&lt;")
                strName = strName.Replace(">", "&gt;")
                strSBReport.Append("<CompanyName3>" & strName & "</CompanyName3>")
            Else
                strSBReport.Append("<CompanyName3>" & "" & "</CompanyName3>")
            End If

            ' strUserID must not be Nothing, because calling Replace on Nothing throws a
            ' NullReferenceException. That exception would leave the Try, and no file would be
            ' written.
            strTemp = strUserID.Replace("&", "&amp;").Trim
            strTemp = strTemp.Replace(Chr(34), "&quot;")
            strTemp = strTemp.Replace(Chr(39), "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strSBReport.Append("<UserID>" & strTemp & "</UserID>")

            ' The message type, declaration type and the two date strings are appended without
            ' escaping.
            strSBReport.Append("<MessageType>" & strMessageType & "</MessageType>")
            strSBReport.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")
            strSBReport.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            strSBReport.Append("<DateTo>" & strDateTo & "</DateTo>")
            strSBReport.Append("</ReportHeader>")

            ' The permits are written in the order the collection enumerates them. Each one adds
            ' exactly one TradeNetMessage element and adds its amounts to the running grand
            ' totals.
            For Each objInPayment As InNonPaymentUpdatePermit In objInPaymentPermits

                iRecords += 1
                strSBReport.Append("<TradeNetMessage>")
                ' The job number, permit number, approval date and previous permit number are
                ' inserted as they are. The date's text form is whatever the property returns.
                strSBReport.Append("<JobNumber>" & objInPayment.HeaderJobNumber & "</JobNumber>")

                strSBReport.Append("<PermitNumber>" & objInPayment.HeaderPermitNumber & "</PermitNumber>")

                strSBReport.Append("<PermitApprovalDate>" & objInPayment.HeaderApprovalDate & "</PermitApprovalDate>")
                strSBReport.Append("<PreviousPermitNumber>" & objInPayment.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")

                ' From here to PlaceOfReceipt, each free-text field gets the same five-step escape
                ' as the company names. Every one of these properties must return a non-Nothing
                ' string, or the Replace call throws and the whole report is abandoned.
                strTemp = objInPayment.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<ImporterPartyName1>" & strTemp & "</ImporterPartyName1>")

                strTemp = objInPayment.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<ImporterPartyName2>" & strTemp & "</ImporterPartyName2>")

                strTemp = objInPayment.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<ImporterPartyName3>" & strTemp & "</ImporterPartyName3>")

                strTemp = objInPayment.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<ExporterPartyName1>" & strTemp & "</ExporterPartyName1>")

                strTemp = objInPayment.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<ExporterPartyName2>" & strTemp & "</ExporterPartyName2>")

                strTemp = objInPayment.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<ExporterPartyName3>" & strTemp & "</ExporterPartyName3>")

                strTemp = objInPayment.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InCarrierAgentName1>" & strTemp & "</InCarrierAgentName1>")

                strTemp = objInPayment.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InCarrierAgentName2>" & strTemp & "</InCarrierAgentName2>")

                strTemp = objInPayment.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InCarrierAgentName3>" & strTemp & "</InCarrierAgentName3>")

                strTemp = objInPayment.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutCarrierAgentName1>" & strTemp & "</OutCarrierAgentName1>")

                strTemp = objInPayment.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutCarrierAgentName2>" & strTemp & "</OutCarrierAgentName2>")

                strTemp = objInPayment.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutCarrierAgentName3>" & strTemp & "</OutCarrierAgentName3>")

                strTemp = objInPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<SupplierManufacturerName>" & strTemp & "</SupplierManufacturerName>")

                strTemp = objInPayment.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")

                strTemp = objInPayment.HeaderInVesselName.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InVesselName>" & strTemp & "</InVesselName>")

                ' Country and port values are appended without escaping, unlike the vessel and
                ' waybill fields around them.
                strSBReport.Append("<CountryOfOrigin>" & objInPayment.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                strSBReport.Append("<PortOfLoading>" & objInPayment.HeaderInPortOfLoading & "</PortOfLoading>")

                strTemp = objInPayment.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InMAWBOBL>" & strTemp & "</InMAWBOBL>")

                strTemp = objInPayment.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<InHAWBHBL>" & strTemp & "</InHAWBHBL>")

                strTemp = objInPayment.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")

                strTemp = objInPayment.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutVesselName>" & strTemp & "</OutVesselName>")

                strSBReport.Append("<CountryOfDestination>" & objInPayment.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                strSBReport.Append("<PortOfDischarge>" & objInPayment.HeaderOutPortOfDischarge & "</PortOfDischarge>")

                strTemp = objInPayment.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutMAWBOBL>" & strTemp & "</OutMAWBOBL>")

                strTemp = objInPayment.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<OutHAWBHBL>" & strTemp & "</OutHAWBHBL>")

                strTemp = objInPayment.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<PlaceOfRelease>" & strTemp & "</PlaceOfRelease>")

                strTemp = objInPayment.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strTemp = strTemp.Replace(Chr(34), "&quot;")
                strTemp = strTemp.Replace(Chr(39), "&apos;")
                strTemp = strTemp.Replace("<", "&lt;")
                strTemp = strTemp.Replace(">", "&gt;")
                strSBReport.Append("<PlaceOfReceipt>" & strTemp & "</PlaceOfReceipt>")

                ' The per-permit totals, item count, GST rate and certificate number are written
                ' exactly as the properties give them. The grand totals below parse these same
                ' values again instead of using the written text.
                strSBReport.Append("<TotalCustomsDutyAmount>" & objInPayment.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                strSBReport.Append("<TotalExciseDutyAmount>" & objInPayment.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                strSBReport.Append("<TotalCIFFOB>" & objInPayment.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                strSBReport.Append("<TotalGST>" & objInPayment.HeaderTotalGST & "</TotalGST>")
                strSBReport.Append("<TotalAmountPaid>" & objInPayment.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                strSBReport.Append("<TotalNumberOfItems>" & objInPayment.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                strSBReport.Append("<GSTRate>" & objInPayment.HeaderGSTRate & "</GSTRate>")
                strSBReport.Append("<CertificateNumber>" & objInPayment.HeaderCertificateNumber & "</CertificateNumber>")

                ' Each grand total is kept as a string. Val reads the leading numeric part of a
                ' string, always with a period as the decimal point, and returns 0 for an empty or
                ' non-numeric string. Writing the sum back with InvariantCulture keeps the period,
                ' so the next Val reads it correctly. For example, "0.00" plus "12.50" gives
                ' "12.5", and then plus "3" gives "15.5". Under a comma-decimal culture, "12,5"
                ' would be read back by Val as 12.
                strGrandTotalCusDutyAmt = (Val(strGrandTotalCusDutyAmt) + Val(objInPayment.HeaderTotalCustomsDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalExeDutyAmt = (Val(strGrandTotalExeDutyAmt) + Val(objInPayment.HeaderTotalExciseDutyAmount)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalCIFFOBAmt = (Val(strGrandTotalCIFFOBAmt) + Val(objInPayment.HeaderTotalCIFFOB)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGrandTotalGSTAmt = (Val(strGrandTotalGSTAmt) + Val(objInPayment.HeaderTotalGST)).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Val stops at the first character it cannot use. So an amount such as "1,234.00"
                ' adds only 1 to the total, while the per-permit element above still shows the
                ' full text.
                strGrandTotalAmtPaid = (Val(strGrandTotalAmtPaid) + Val(objInPayment.HeaderTotalAmountPaid)).ToString(System.Globalization.CultureInfo.InvariantCulture)

                strSBReport.Append("</TradeNetMessage>")

            Next objInPayment


            strSBReport.Append("<ReportFooter>")
            ' The "#.00" pattern rounds to two decimal places and drops a zero integer part. So
            ' 15.5 becomes "15.50", 0.456 becomes ".46" and 0 becomes ".00". Format uses the
            ' current culture here, unlike the invariant running totals.
            strSBReport.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strGrandTotalCusDutyAmt), "#.00") & "</GrandTotalCustomsDutyAmount>")
            strSBReport.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strGrandTotalExeDutyAmt), "#.00") & "</GrandTotalExciseDutyAmount>")
            strSBReport.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strGrandTotalCIFFOBAmt), "#.00") & "</GrandTotalCIFFOBAmount>")
            strSBReport.Append("<GrandTotalGSTAmount>" & Format(Val(strGrandTotalGSTAmt), "#.00") & "</GrandTotalGSTAmount>")
            ' The footer lists the five grand totals in the same order as the per-permit amount
            ' elements, leaving out item count, rate and certificate.
            strSBReport.Append("<GrandTotalAmountPaid>" & Format(Val(strGrandTotalAmtPaid), "#.00") & "</GrandTotalAmountPaid>")
            strSBReport.Append("</ReportFooter>")
            ' Closing the root element finishes the document. Nothing is written to disk until the
            ' whole string is built, so an exception at any earlier point leaves the previous file
            ' untouched.
            strSBReport.Append("</SubmittedDeclarationReport>")


            ' No separator is added between the directory and the file name, so the string
            ' returned by getDatabaseDirectory must already end with one for the file to land
            ' inside that directory. Every call uses the same fixed file name, so only the latest
            ' report is kept.
            Dim strPath As String = CalnoRixRegReader.getDatabaseDirectory & "SubmittedDeclarationReport.xml"

            ' Any existing report is removed before the new one is written. From this point on, an
            ' exception can leave no report file at all.
            If File.Exists(strPath) Then
                File.Delete(strPath)
            End If

            ' StreamWriter with only a path uses UTF-8 without a byte-order mark. Write receives
            ' the StringBuilder as an object and writes its ToString text. Close flushes the
            ' buffer and releases the file so other code can open it.
            Dim sw As StreamWriter = New StreamWriter(strPath)
            sw.Write(strSBReport)
            sw.Close()

        Catch ex As Exception
            ' Any exception from the database, from escaping a Nothing field or from file access
            ' goes back to the caller. The Finally block still runs first.
            Throw ex
        Finally
            ' The connection is closed whether the report succeeded or failed, including when Open
            ' itself threw.
            conn.Close()
            ' The parameter is passed ByVal, so clearing it affects only this method's local
            ' reference. The caller's collection and its permits are left as they were.
            objInPaymentPermits = Nothing
        End Try

    End Sub


End Class
