' Both routines build an XML report as plain text in a StringBuilder and write it to a fixed file
' name in the directory given by CalnoRixRegReader, replacing any earlier copy.
' writeSubmittedDeclaration turns a collection of certificate approvals into a header, one
' TradeNetMessage element per approval, and a footer of five grand totals summed while the body is
' written. writeAuditTrail turns a collection of audit entries into a header and one AuditTrail
' element per entry, and can read from either SQL Server or SQLite depending on the configured
' database type. Both headers look up three company name columns in ttec_party by CR number. Each
' call opens and closes its own connection, and the two routines share no state.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.NET
Imports System.IO
Imports System.Xml
Imports System.Data.SQLite
Imports System.Math
Imports CalnoRix.Utilities

Imports TradEConnectUC
Imports TradEConnectDC
Imports TradEConnectShared
Imports TradEPermit.UC

Partial Public Class GeneralReportXml
#Region "public pyamentpermit"
    ''' <summary>
    ''' Builds SubmittedDeclarationReport.xml with a header (CR number, company names, user, message
    ''' and declaration type, date range), one TradeNetMessage per approval, and a footer of grand
    ''' totals. Its only output is the file; nothing is returned. Errors are passed to the caller
    ''' after the connection is closed.
    ''' </summary>
    Public Shared Sub writeSubmittedDeclaration(ByVal objInPaymentPermits As CertificateOfOriginApprovals, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDeclarationType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)
        Dim strSQL As String
        Dim strConn As String
        Dim cmd As SqlCommand
        Dim conn As SqlConnection
        Dim strParse As String = ""
        Dim strDateFrom As String
        Dim strDateTo As String
        Dim strXML As New StringBuilder
        Dim chargeList As String = ""
        Dim IDCount As Integer
        Dim strDutyChargeTotal As String = "0.00"
        Dim strExciseChargeTotal As String = "0.00"
        Dim strCIF_FOBTotal As String = "0.00"
        Dim strGSTTotal As String = "0.00"
        Dim strAmountPaidTotal As String = "0.00"
        Dim strCompanyName As String = ""
        IDCount = 0
        Dim xmlNodes As StringBuilder = New StringBuilder

        ' This routine always connects with the SQLEXPRESS connection string, whatever database
        ' type is configured, unlike writeAuditTrail, which picks the provider at run time.
        strConn = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        conn = New SqlConnection(strConn)
        cmd = New SqlCommand

        Try
            conn.Open()
            cmd.Connection = conn
            ' The 120-second timeout applies to each of the three company name queries below,
            ' because they all run on this one command object.
            cmd.CommandTimeout = 120


            strDateFrom = ""
            ' CalnoRixConstant.MinDate marks an open end of the range and produces an empty
            ' DateFrom element. Otherwise the date is written as day/month/year with no zero
            ' padding: day 5 of month 3 gives "5/3/" followed by the four-digit year.
            If dteDateFrom = CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            strDateTo = ""
            If dteDateTo = CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If

            ' The document is assembled by concatenation, so the element order written here is
            ' exactly the order readers of the file will see. Only values passed through the
            ' Replace chain are entity-escaped.
            strXML.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            strXML.Append("<SubmittedDeclarationReport>")
            strXML.Append("<ReportHeader>")
            ' The CR number is written as passed, without escaping, and is then reused below as
            ' the query parameter.
            strXML.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")

            'Company Name
            cmd.Parameters.AddWithValue("@CRNumber", If(strCompanyCRNumber, ""))
            ' The @CRNumber parameter is added once and stays in the command's Parameters
            ' collection, so the three queries for Company_Name_1, _2 and _3 reuse it by changing
            ' only CommandText. Adding it again would raise a duplicate-parameter error. A Nothing
            ' CR number is sent as an empty string.
            cmd.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
            ' ExecuteScalar returns the first column of the first matching row, so extra rows for
            ' the same CR number are ignored. When no party matches it returns Nothing, which
            ' leads to an empty CompanyName1 element.
            strCompanyName = cmd.ExecuteScalar
            If (Not strCompanyName Is Nothing) Then
                ' Ampersands must be replaced before the other entities are added, or the "&" they
                ' introduce would be escaped again: "A<B" becomes "A&lt;B" in this order, but
                ' "A&amp;lt;B" if this step came last. Trim runs after the ampersand step, so
                ' leading and trailing spaces are dropped from the value that gets written.
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXML.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                strXML.Append("<CompanyName1></CompanyName1>")
            End If
            cmd.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
            ' TryCast yields Nothing for any result that is not a String, including DBNull from a
            ' NULL column, so a missing second or third name gives an empty element rather than an
            ' error.
            strCompanyName = TryCast(cmd.ExecuteScalar, String)
            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXML.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                strXML.Append("<CompanyName2></CompanyName2>")
            End If
            cmd.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
            strCompanyName = TryCast(cmd.ExecuteScalar, String)
            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXML.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                strXML.Append("<CompanyName3></CompanyName3>")
            End If


            ' strUserID must not be Nothing, since Replace is called on it directly. It goes
            ' through the same escape chain as the company names, with ampersands first.
            strParse = strUserID.Replace("&", "&amp;").Trim
            strParse = strParse.Replace(Chr(34), "&quot;")
            strParse = strParse.Replace(Chr(39), "&apos;")
            strParse = strParse.Replace("<", "&lt;")
            strParse = strParse.Replace(">", "&gt;")
            strXML.Append("<UserID>" & strParse & "</UserID>")
            ' Message type, declaration type and the two date strings are appended without
            ' escaping.
            strXML.Append("<MessageType>" & strMessageType & "</MessageType>")
            strXML.Append("<DeclarationType>" & strDeclarationType & "</DeclarationType>")
            strXML.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            strXML.Append("<DateTo>" & strDateTo & "</DateTo>")

            strXML.Append("</ReportHeader>")

            ' Append Body..
            For Each objCertificateOfOriginApproval As CertificateOfOriginApproval In objInPaymentPermits


                IDCount = IDCount + 1
                ' Each approval in the collection becomes one TradeNetMessage element. With an
                ' empty collection the report holds only the header and a footer whose totals all
                ' print as ".00".
                strXML.Append("<TradeNetMessage>")
                ' Job, permit, approval date and previous permit values are written as the
                ' properties return them, without escaping.
                strXML.Append("<JobNumber>" & objCertificateOfOriginApproval.HeaderJobNumber & "</JobNumber>")
                strXML.Append("<PermitNumber>" & objCertificateOfOriginApproval.HeaderPermitNumber & "</PermitNumber>")
                strXML.Append("<PermitApprovalDate>" & objCertificateOfOriginApproval.HeaderApprovalDate & "</PermitApprovalDate>")
                strXML.Append("<PreviousPermitNumber>" & objCertificateOfOriginApproval.HeaderPreviousPermitNumber & "</PreviousPermitNumber>")

                ' Each name, vessel, bill and place property in this block must be non-Nothing,
                ' because Replace is called on it directly. Each is escaped with the same
                ' ampersand-first chain, and surrounding spaces are trimmed.
                strParse = objCertificateOfOriginApproval.HeaderImporterPartyName1.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<ImporterPartyName1>" & strParse & "</ImporterPartyName1>")

                strParse = objCertificateOfOriginApproval.HeaderImporterPartyName2.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<ImporterPartyName2>" & strParse & "</ImporterPartyName2>")

                strParse = objCertificateOfOriginApproval.HeaderImporterPartyName3.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<ImporterPartyName3>" & strParse & "</ImporterPartyName3>")

                strParse = objCertificateOfOriginApproval.HeaderExporterPartyName1.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<ExporterPartyName1>" & strParse & "</ExporterPartyName1>")

                strParse = objCertificateOfOriginApproval.HeaderExporterPartyName2.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<ExporterPartyName2>" & strParse & "</ExporterPartyName2>")

                strParse = objCertificateOfOriginApproval.HeaderExporterPartyName3.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<ExporterPartyName3>" & strParse & "</ExporterPartyName3>")

                strParse = objCertificateOfOriginApproval.HeaderInCarrierAgentName1.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InCarrierAgentName1>" & strParse & "</InCarrierAgentName1>")

                strParse = objCertificateOfOriginApproval.HeaderInCarrierAgentName2.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InCarrierAgentName2>" & strParse & "</InCarrierAgentName2>")

                strParse = objCertificateOfOriginApproval.HeaderInCarrierAgentName3.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InCarrierAgentName3>" & strParse & "</InCarrierAgentName3>")

                strParse = objCertificateOfOriginApproval.HeaderOutCarrierAgentName1.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutCarrierAgentName1>" & strParse & "</OutCarrierAgentName1>")

                strParse = objCertificateOfOriginApproval.HeaderOutCarrierAgentName2.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutCarrierAgentName2>" & strParse & "</OutCarrierAgentName2>")

                strParse = objCertificateOfOriginApproval.HeaderOutCarrierAgentName3.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutCarrierAgentName3>" & strParse & "</OutCarrierAgentName3>")

                strParse = objCertificateOfOriginApproval.HeaderInVesselFlightNumber.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InVesselFlightNumber>" & strParse & "</InVesselFlightNumber>")

                strParse = objCertificateOfOriginApproval.HeaderInVesselName.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InVesselName>" & strParse & "</InVesselName>")

                ' Country and port values are appended as returned, without escaping.
                strXML.Append("<CountryOfOrigin>" & objCertificateOfOriginApproval.HeaderInCountryOfOrigin & "</CountryOfOrigin>")
                strXML.Append("<PortOfLoading>" & objCertificateOfOriginApproval.HeaderInPortOfLoading & "</PortOfLoading>")

                strParse = objCertificateOfOriginApproval.HeaderInMAWBOBL.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InMAWBOBL>" & strParse & "</InMAWBOBL>")

                strParse = objCertificateOfOriginApproval.HeaderInHAWBHBL.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<InHAWBHBL>" & strParse & "</InHAWBHBL>")

                strParse = objCertificateOfOriginApproval.HeaderOutVesselFlightNumber.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutVesselFlightNumber>" & strParse & "</OutVesselFlightNumber>")

                strParse = objCertificateOfOriginApproval.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutVesselName>" & strParse & "</OutVesselName>")

                strXML.Append("<CountryOfDestination>" & objCertificateOfOriginApproval.HeaderOutCountryOfDestination & "</CountryOfDestination>")
                strXML.Append("<PortOfDischarge>" & objCertificateOfOriginApproval.HeaderOutPortOfDischarge & "</PortOfDischarge>")


                strParse = objCertificateOfOriginApproval.HeaderOutMAWBOBL.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutMAWBOBL>" & strParse & "</OutMAWBOBL>")

                strParse = objCertificateOfOriginApproval.HeaderOutHAWBHBL.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<OutHAWBHBL>" & strParse & "</OutHAWBHBL>")

                strParse = objCertificateOfOriginApproval.HeaderPlaceOfRelease.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<PlaceOfRelease>" & strParse & "</PlaceOfRelease>")

                strParse = objCertificateOfOriginApproval.HeaderPlaceOfReceipt.Replace("&", "&amp;").Trim
                strParse = strParse.Replace(Chr(34), "&quot;")
                strParse = strParse.Replace(Chr(39), "&apos;")
                strParse = strParse.Replace("<", "&lt;")
                strParse = strParse.Replace(">", "&gt;")
                strXML.Append("<PlaceOfReceipt>" & strParse & "</PlaceOfReceipt>")

                ' The per-message amounts are written as the properties return them; the same five
                ' values are added into the running totals below.
                strXML.Append("<TotalCustomsDutyAmount>" & objCertificateOfOriginApproval.HeaderTotalCustomsDutyAmount & "</TotalCustomsDutyAmount>")
                strXML.Append("<TotalExciseDutyAmount>" & objCertificateOfOriginApproval.HeaderTotalExciseDutyAmount & "</TotalExciseDutyAmount>")
                strXML.Append("<TotalCIFFOB>" & objCertificateOfOriginApproval.HeaderTotalCIFFOB & "</TotalCIFFOB>")
                strXML.Append("<TotalGST>" & objCertificateOfOriginApproval.HeaderTotalGST & "</TotalGST>")
                strXML.Append("<TotalAmountPaid>" & objCertificateOfOriginApproval.HeaderTotalAmountPaid & "</TotalAmountPaid>")
                strXML.Append("<TotalNumberOfItems>" & objCertificateOfOriginApproval.HeaderTotalNumberOfItems & "</TotalNumberOfItems>")
                strXML.Append("<GSTRate>" & objCertificateOfOriginApproval.HeaderGSTRate & "</GSTRate>")

                strXML.Append("<CertificateNumber>" & objCertificateOfOriginApproval.HeaderCertificateNumber & "</CertificateNumber>")

                ' The running totals are kept as strings. Each step parses the current total and
                ' the new amount with Val, adds them, and writes the sum back using the invariant
                ' culture so the next Val call reads a period as the decimal point. For example,
                ' "0.00" plus "12.50" gives "12.5", then plus "7.25" gives "19.75". Val stops at
                ' the first character it cannot read, so "1,234.50" counts as 1 and a non-numeric
                ' value counts as 0.
                strDutyChargeTotal = (Val(strDutyChargeTotal) + (Val(objCertificateOfOriginApproval.HeaderTotalCustomsDutyAmount))).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strExciseChargeTotal = (Val(strExciseChargeTotal) + (Val(objCertificateOfOriginApproval.HeaderTotalExciseDutyAmount))).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strCIF_FOBTotal = (Val(strCIF_FOBTotal) + (Val(objCertificateOfOriginApproval.HeaderTotalCIFFOB))).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strGSTTotal = (Val(strGSTTotal) + (Val(objCertificateOfOriginApproval.HeaderTotalGST))).ToString(System.Globalization.CultureInfo.InvariantCulture)
                strAmountPaidTotal = (Val(strAmountPaidTotal) + (Val(objCertificateOfOriginApproval.HeaderTotalAmountPaid))).ToString(System.Globalization.CultureInfo.InvariantCulture)

                strXML.Append("</TradeNetMessage>")

            Next

            ' Append Footer
            strXML.Append("<ReportFooter>")
            ' Format with "#.00" rounds each grand total to two decimals. The "#" suppresses a
            ' leading zero, so a total of 0 prints as ".00" and 0.5 prints as ".50", while 19.75
            ' prints as "19.75".
            strXML.Append("<GrandTotalCustomsDutyAmount>" & Format(Val(strDutyChargeTotal), "#.00") & "</GrandTotalCustomsDutyAmount>")
            strXML.Append("<GrandTotalExciseDutyAmount>" & Format(Val(strExciseChargeTotal), "#.00") & "</GrandTotalExciseDutyAmount>")
            strXML.Append("<GrandTotalCIFFOBAmount>" & Format(Val(strCIF_FOBTotal), "#.00") & "</GrandTotalCIFFOBAmount>")
            strXML.Append("<GrandTotalGSTAmount>" & Format(Val(strGSTTotal), "#.00") & "</GrandTotalGSTAmount>")
            strXML.Append("<GrandTotalAmountPaid>" & Format(Val(strAmountPaidTotal), "#.00") & "</GrandTotalAmountPaid>")

            strXML.Append("</ReportFooter>")
            strXML.Append("</SubmittedDeclarationReport>")

            Dim strOutputFileName As String
            ' No path separator is inserted, so the directory from getDatabaseDirectory must
            ' already end with one for the file to land inside it.
            strOutputFileName = CalnoRixRegReader.getDatabaseDirectory & "SubmittedDeclarationReport.xml"

            ' The earlier report is removed so the file holds only this run's output.
            If File.Exists(strOutputFileName) Then
                System.IO.File.Delete(strOutputFileName)
            End If

            ' A StreamWriter opened on a path writes UTF-8 without a byte-order mark, matching the
            ' encoding named in the XML declaration. Write receives the StringBuilder and writes
            ' its text, and Close flushes it to disk.
            Dim swb As System.IO.StreamWriter = New System.IO.StreamWriter(strOutputFileName)
            swb.Write(strXML)
            swb.Close()

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is created before the Try block, so it is never Nothing here and is
            ' closed on both success and failure.
            conn.Close()
            objInPaymentPermits = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds AuditTrail.xml with a header (CR number, company names, user and date range) and one
    ''' AuditTrail element per entry. It reads company names through SQL Server or SQLite according
    ''' to the configured database type. The file is its only output.
    ''' </summary>
    Public Shared Sub writeAuditTrail(ByVal objAuditTrails As AuditTrails, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date)
        Dim strSQL As String
        Dim strConnSS As String
        Dim strConnSL As String
        Dim cmdSS As SqlCommand
        Dim cmdSL As SQLiteCommand
        Dim connSS As SqlConnection
        Dim connSL As SQLiteConnection
        Dim strParse As String = ""
        Dim strDateFrom As String
        Dim strDateTo As String
        Dim strXML As New StringBuilder
        Dim chargeList As String = ""
        Dim IDCount As Integer
        Dim xmlNodes As StringBuilder = New StringBuilder
        Dim strCompanyName As String = ""

        Dim reader As SqlDataReader
        Dim dTable As DataTable

        IDCount = 0
        Dim strUserName As String = ""
        Dim strNRIC As String = ""

        ' Both provider variables start as Nothing so the Finally block can tell which connection,
        ' if any, was opened.
        connSS = Nothing
        cmdSS = Nothing
        connSL = Nothing
        cmdSL = Nothing

        ' The database type is read once and reused by every Select Case below, so the lookups and
        ' the cleanup always use the same provider. A value matching neither case opens no
        ' connection and skips every company name query.
        Dim strDatabaseType = CalnoRixRegReader.getDatabaseType()
        Try
            ' Only one of the two connections is ever opened, and the command objects for the
            ' other provider stay Nothing.
            Select Case strDatabaseType
                Case "SQLEXPRESS"
                    strConnSS = CalnoRixRegReader.getConnString(strDatabaseType, "")
                    connSS = New SqlConnection(strConnSS)
                    cmdSS = New SqlCommand

                    connSS.Open()
                    cmdSS.Connection = connSS
                    cmdSS.CommandTimeout = 120

                Case "SQLite"
                    strConnSL = CalnoRixRegReader.getConnString(strDatabaseType, "")
                    connSL = New SQLiteConnection(strConnSL)
                    cmdSL = New SQLiteCommand

                    connSL.Open()
                    cmdSL.Connection = connSL
                    cmdSL.CommandTimeout = 120
            End Select



            ' Same date handling as in writeSubmittedDeclaration: MinDate gives an empty element,
            ' and any other date is written as unpadded day/month/year.
            strDateFrom = ""
            If dteDateFrom = CalnoRixConstant.MinDate Then
                strDateFrom = ""
            Else
                strDateFrom = dteDateFrom.Day.ToString & "/" & dteDateFrom.Month.ToString & "/" & dteDateFrom.Year.ToString
            End If

            strDateTo = ""
            If dteDateTo = CalnoRixConstant.MinDate Then
                strDateTo = ""
            Else
                strDateTo = dteDateTo.Day.ToString & "/" & dteDateTo.Month.ToString & "/" & dteDateTo.Year.ToString
            End If

            ' The root element is AuditTrailReport; its name matters for the empty-report check
            ' further down.
            strXML.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            strXML.Append("<AuditTrailReport>")
            strXML.Append("<ReportHeader>")
            strXML.Append("<CompanyCRNumber>" & strCompanyCRNumber & "</CompanyCRNumber>")

            'Company Name

            Select Case strDatabaseType
                ' As in writeSubmittedDeclaration, @CRNumber is added once per command and reused
                ' by the later queries, which change only CommandText.
                Case "SQLEXPRESS"
                    cmdSS.Parameters.AddWithValue("@CRNumber", If(strCompanyCRNumber, ""))
                    cmdSS.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
                    strCompanyName = cmdSS.ExecuteScalar

                Case "SQLite"
                    cmdSL.Parameters.AddWithValue("@CRNumber", If(strCompanyCRNumber, ""))
                    cmdSL.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
                    strCompanyName = cmdSL.ExecuteScalar

            End Select

            ' If the database type matched neither case, strCompanyName keeps its initial empty
            ' string, so an empty CompanyName1 element is written. That empty value also carries
            ' over into the Name2 and Name3 checks, which then write empty elements as well.
            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXML.Append("<CompanyName1>" & strCompanyName & "</CompanyName1>")
            Else
                strXML.Append("<CompanyName1></CompanyName1>")
            End If

            Select Case strDatabaseType
                Case "SQLEXPRESS"
                    cmdSS.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
                    ' TryCast turns a NULL column or any non-string result into Nothing, which
                    ' produces an empty CompanyName2 element.
                    strCompanyName = TryCast(cmdSS.ExecuteScalar, String)

                Case "SQLite"
                    cmdSL.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
                    strCompanyName = TryCast(cmdSL.ExecuteScalar, String)

            End Select


            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXML.Append("<CompanyName2>" & strCompanyName & "</CompanyName2>")
            Else
                strXML.Append("<CompanyName2></CompanyName2>")
            End If

            Select Case strDatabaseType
                Case "SQLEXPRESS"
                    cmdSS.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
                    ' Same TryCast handling for the third name column.
                    strCompanyName = TryCast(cmdSS.ExecuteScalar, String)

                Case "SQLite"
                    cmdSL.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
                    strCompanyName = TryCast(cmdSL.ExecuteScalar, String)

            End Select

            If (Not strCompanyName Is Nothing) Then
                strCompanyName = strCompanyName.Replace("&", "&amp;").Trim
                strCompanyName = strCompanyName.Replace(Chr(34), "&quot;")
                strCompanyName = strCompanyName.Replace(Chr(39), "&apos;")
                strCompanyName = strCompanyName.Replace("<", "&lt;")
                strCompanyName = strCompanyName.Replace(">", "&gt;")
                strXML.Append("<CompanyName3>" & strCompanyName & "</CompanyName3>")
            Else
                strXML.Append("<CompanyName3></CompanyName3>")
            End If


            ' strUserID must not be Nothing. It is escaped here, as are the per-entry UserID
            ' values in the body.
            strParse = strUserID.Replace("&", "&amp;").Trim
            strParse = strParse.Replace(Chr(34), "&quot;")
            strParse = strParse.Replace(Chr(39), "&apos;")
            strParse = strParse.Replace("<", "&lt;")
            strParse = strParse.Replace(">", "&gt;")
            strXML.Append("<UserID>" & strParse & "</UserID>")
            strXML.Append("<DateFrom>" & strDateFrom & "</DateFrom>")
            strXML.Append("<DateTo>" & strDateTo & "</DateTo>")

            strXML.Append("</ReportHeader>")

            ' Append Body..
            For Each objAuditTrail As AuditTrail In objAuditTrails


                ' Each entry becomes one AuditTrail element, which is opened here and closed on
                ' the ExecutionDateTime line.
                strXML.Append("<AuditTrail>")
                ' User ID, function name and action are entity-escaped before being appended.
                strXML.Append("<UserID>" & System.Security.SecurityElement.Escape(objAuditTrail.UserID) & "</UserID>")
                strXML.Append("<FunctionName>" & System.Security.SecurityElement.Escape(objAuditTrail.FunctionName) & "</FunctionName>")
                strXML.Append("<Action>" & System.Security.SecurityElement.Escape(objAuditTrail.Action) & "</Action>")
                ' ExecutionDateTime is converted to text by concatenation and is not escaped.
                strXML.Append("<ExecutionDateTime>" & objAuditTrail.ExecutionDateTime & "</ExecutionDateTime></AuditTrail>")

            Next

            ' The search is for the literal "<AuditTrail>". The root tag "<AuditTrailReport>" does
            ' not match it, because "R" follows the name instead of ">". So the placeholder is
            ' added only when the collection produced no entries, which keeps at least one
            ' AuditTrail element in every report.
            If strXML.ToString.IndexOf("<AuditTrail>") < 0 Then
                strXML.Append("<AuditTrail><UserID></UserID><ExecutionDateTime></ExecutionDateTime><FunctionName></FunctionName><Action></Action></AuditTrail>")
            End If


            strXML.Append("</AuditTrailReport>")

            Dim strOutputFileName As String
            ' This uses the same directory concatenation as the declaration report, so the
            ' directory string must end with a separator.
            strOutputFileName = CalnoRixRegReader.getDatabaseDirectory & "AuditTrail.xml"

            ' Any existing AuditTrail.xml is deleted so the file reflects only this run.
            If File.Exists(strOutputFileName) Then
                System.IO.File.Delete(strOutputFileName)
            End If

            ' The writer creates the file as UTF-8 without a byte-order mark, and Close flushes
            ' the built text to disk.
            Dim swb As System.IO.StreamWriter = New System.IO.StreamWriter(strOutputFileName)
            swb.Write(strXML)
            swb.Close()

        Catch ex As Exception
            Throw ex
        Finally
            ' Cleanup branches on the same database type used to open the connection. The Nothing
            ' checks cover a failure before the connection was created, and an unknown type leaves
            ' nothing to close.
            Select Case strDatabaseType
                Case "SQLEXPRESS"
                    If connSS IsNot Nothing Then connSS.Close()
                Case "SQLite"
                    If connSL IsNot Nothing Then connSL.Close()
            End Select
            objAuditTrails = Nothing
        End Try
    End Sub

#End Region


End Class
