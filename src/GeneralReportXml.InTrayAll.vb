#Region "Import Statement"
Imports System.Data.SQLite
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports TradEPermit.UC
Imports TradEConnectDC
Imports CalnoRix.Utilities
#End Region

Partial Public Class GeneralReportXml

#Region "In Tray Report"


#Region "Write all in tray messages"
    ''' <summary>
    ''' Builds one XML document with an InTrayReports root and one InTrayReport child for each
    ''' message whose resolved type matches a Case below. The document is then written to
    ''' InTrayReport.xml in the database directory, replacing any earlier file. Entries follow the
    ''' order in which the collection enumerates its messages. Messages with any other type add no
    ''' entry but still advance the progress bar. The file is written only after the loop, so any
    ''' exception while building entries leaves an earlier InTrayReport.xml as it was and writes
    ''' nothing new.
    ''' </summary>
    Public Shared Sub WriteInTrayXMLALL(ByVal objTradeNetMessages As TradEPermit.UC.TradeNetMessages, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strSelectedMessageStatus As String, ByVal dtePermitApprovalDateFrom As Date, ByVal dtePermitApprovalDateTo As Date, ByRef objProgressbar As ToolStripProgressBar)

        Dim strMessageType As String = ""
        Dim strDeclarationType As String = ""
        Dim strUpdateIndicator As String = ""
        Dim strStatus As String = "Not Approved"
        Dim strUpdateIndicatorStatus As String = "Not Approved"
        Dim strPermitApprovalDate As String = ""
        Dim strReceiptdatetime As String = ""
        Dim strMessageStatus As String = ""
        Dim intCount As Integer = 0
        Dim strJobNumber As String = ""
        Dim strPermitNumber As String = ""
        Dim strINMessageReferenceNumber As String = ""
        Dim strINAmendmentNumber As String = ""
        Dim dtDueDateString As String = ""
        Dim strINImporterName As String = ""

        Dim sbInTrayReport As New StringBuilder
        Dim strServiceID As String = ""
        Dim strSubServiceID As String = ""

        ' The connection is created before the Try but opened inside it, so the Finally block
        ' closes it whether the report succeeds or fails.
        Dim strConnectionString As String = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim sqlConn As New SqlConnection(strConnectionString)
        Dim sqlCommand As New SqlCommand
        Try
            sqlConn.Open()
            sqlCommand.Connection = sqlConn
            ' CommandTimeout is measured in seconds.
            sqlCommand.CommandTimeout = 220

            ' Maximum is the message count, matching the single PerformStep each message gets at
            ' the end of the loop.
            objProgressbar.Maximum = objTradeNetMessages.Count

            'write in tray report -
            Dim objSw As StreamWriter

            Dim sbOut As New StringBuilder
            ' The root element is opened once here. Each Case appends complete InTrayReport
            ' children, and the root is closed after the loop.
            sbOut.Append("<InTrayReports>")

            For Each objMessage As TradEPermit.UC.TradeNetMessage In objTradeNetMessages
                ' The raw message type is the default key for the Select Case below. Only STATUS
                ' messages get a different key.
                strMessageStatus = objMessage.MessageType

                ' STATUS messages are split by document status because approvals and rejections
                ' load different record classes. Both branches require MessageStatus "R". A STATUS
                ' message with any other MessageStatus, or with a DocumentStatus other than "A" or
                ' "R", keeps the key "STATUS". No Case handles that key, so the message adds
                ' nothing to the report, though it still advances the progress bar.
                If objMessage.MessageType = "STATUS" And objMessage.MessageStatus = "R" And objMessage.DocumentStatus = "A" Then
                    strMessageStatus = "STATUSA"
                ElseIf objMessage.MessageType = "STATUS" And objMessage.MessageStatus = "R" And objMessage.DocumentStatus = "R" Then
                    strMessageStatus = "STATUSR"
                End If

                'write update update indicator code
                If objMessage.MessageType = "IPTUPT" And (objMessage.MessageStatus = "R") Then
                    Dim objInPaymentUpdatePermit As New InPaymentUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTUPT")
                    objInPaymentUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTUPT")
                    If objInPaymentUpdatePermit.UpdateUpdateIndicator = "FRF" Then
                        strMessageStatus = "IPTUPT"
                    ElseIf objInPaymentUpdatePermit.UpdateUpdateIndicator = "PRG" Then
                        strMessageStatus = "IPTUPT"
                    ElseIf objInPaymentUpdatePermit.UpdateUpdateIndicator = "PRS" Then
                        strMessageStatus = "IPTUPT"
                    End If
                End If
                ' Each Case builds the permit or message object, loads it by job number, CR number
                ' and user ID, and appends one complete InTrayReport element. Keys not listed
                ' produce no output. The cases write their common elements in the same order, so
                ' the entries share one shape except where a Case notes a difference.
                Select Case strMessageStatus
                    Case "IPTPMT"
                        ' LoadRecord runs before any Header property is read. Keep that order when
                        ' adding fields, so that values are taken from the loaded record.
                        Dim objInPaymentPermit As New InPaymentPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTPMT")
                        objInPaymentPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTPMT")
                        strMessageType = "IPTPMT"
                        strDeclarationType = objInPaymentPermit.HeaderDeclarationType
                        strPermitApprovalDate = objInPaymentPermit.HeaderApprovalDate
                        strPermitNumber = objInPaymentPermit.HeaderPermitNumber
                        ' strStatus is shared across iterations. Every Case assigns it before
                        ' writing Status, so the previous message's value never reaches this
                        ' entry.
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        ' JobNumber, ApprovalDate, PermitNo, DateReceived and MessageReferences
                        ' are appended as they stand, with no escaping. These values must never
                        ' contain "&" or "<", or the saved file will not parse as XML. The same
                        ' rule holds for each case below.
                        sbOut.Append("<JobNumber>" & objInPaymentPermit.HeaderJobNumber & "</JobNumber>")

                        ' "&" must be replaced first. Every later replacement inserts an entity
                        ' that begins with "&", so escaping "&" afterwards would turn "&lt;" into
                        ' "&amp;lt;". In this order "A&B<C" becomes "A&amp;B&lt;C". Trim runs
                        ' right after the first Replace, so outer whitespace is gone before the
                        ' other entities go in. The second Trim when appending changes nothing,
                        ' because no entity begins or ends with whitespace. Calling Replace on a
                        ' field that is Nothing throws a NullReferenceException, and that ends the
                        ' whole report, so every escaped header field must hold a string, even if
                        ' it is empty. Escaping quotes and apostrophes is not required inside
                        ' element content, but the entities are valid there.
                        strServiceID = objInPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objInPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objInPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        ' A payment permit has no update indicator. The element is still written,
                        ' empty, so every entry contains UpdateIndicator.
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date comes from the TradeNetMessage nested in the loaded
                        ' permit, not from objMessage.
                        sbOut.Append("<DateReceived>" & objInPaymentPermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objInPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        ' The supplier name is read from the nested InPayment object, not from the
                        ' permit header.
                        strSubServiceID = objInPaymentPermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strSubServiceID.Trim & "</SupplierManufacturerName>")

                        ' The property name and the element name differ. Every Case writes the
                        ' element as InMAWBOUCRBLNumber, so keep that spelling when adding cases.
                        strSubServiceID = objInPaymentPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objInPaymentPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        ' The vessel name goes into the InVesselFlight element. The same mapping
                        ' applies to the outward vessel name further down.
                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objInPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objInPaymentPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objInPaymentPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        ' The message reference comes from the permit header for this message
                        ' type.
                        sbOut.Append("<MessageReferences>" & objInPaymentPermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        ' This only drops the local reference for the rest of the iteration. The
                        ' object is not disposed here.
                        objInPaymentPermit = Nothing
                    ' Payment update permit. Apart from its update indicator label, the entry has
                    ' the same elements and sources as the payment permit.
                    Case "IPTUPT"
                        Dim objInPaymentUpdatePermit As New InPaymentUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTUPT")
                        objInPaymentUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTUPT")
                        strMessageType = "IPTUPT"
                        strDeclarationType = objInPaymentUpdatePermit.HeaderDeclarationType
                        strPermitApprovalDate = objInPaymentUpdatePermit.HeaderApprovalDate
                        strPermitNumber = objInPaymentUpdatePermit.HeaderPermitNumber
                        ' The raw code is kept in strUpdateIndicator. Only the label derived below
                        ' is written to the file.
                        strUpdateIndicator = objInPaymentUpdatePermit.UpdateUpdateIndicator

                        strStatus = "Approved"
                        'set update indicator
                        strUpdateIndicatorStatus = objInPaymentUpdatePermit.UpdateInPayment.UpdateIndicatorCode
                        ' The raw indicator code is turned into a readable label for the report,
                        ' e.g. "PRG" becomes "Partial Refund (General)". A code not listed here is
                        ' written as the raw code unchanged. Nothing becomes an empty string, so
                        ' the Trim used when appending cannot throw.
                        If strUpdateIndicatorStatus IsNot Nothing Then
                            Select Case strUpdateIndicatorStatus
                                Case "AME"
                                    strUpdateIndicatorStatus = "Amendment"
                                Case "CNL"
                                    strUpdateIndicatorStatus = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicatorStatus = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicatorStatus = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicatorStatus = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicatorStatus = "Amendment and Refund"
                            End Select
                        Else
                            strUpdateIndicatorStatus = ""
                        End If

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objInPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objInPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        sbOut.Append("<DateReceived>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        ' The supplier name is read from the nested InPayment object, as in the
                        ' payment permit case.
                        strSubServiceID = objInPaymentUpdatePermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strSubServiceID.Trim & "</SupplierManufacturerName>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objInPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objInPaymentUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objInPaymentUpdatePermit = Nothing

                    ' Non-payment permit. Like the payment permit, its UpdateIndicator is written
                    ' empty.
                    Case "INPPMT"
                        Dim objInNonPaymentPermit As New InNonPaymentPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPPMT")
                        objInNonPaymentPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPPMT")
                        strMessageType = "INPPMT"
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objInNonPaymentPermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objInNonPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objInNonPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objInNonPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInNonPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInNonPaymentPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested InNonPayment object.
                        sbOut.Append("<DateReceived>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objInNonPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        ' The supplier name comes from the nested InNonPayment object, not from
                        ' the permit header.
                        strSubServiceID = objInNonPaymentPermit.InNonPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strSubServiceID.Trim & "</SupplierManufacturerName>")

                        strSubServiceID = objInNonPaymentPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objInNonPaymentPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objInNonPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objInNonPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objInNonPaymentPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objInNonPaymentPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objInNonPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objInNonPaymentPermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objInNonPaymentPermit = Nothing

                    ' Non-payment update permit. Both the raw code and the label are read from
                    ' UpdateInNonPayment.
                    Case "INPUPT"
                        Dim objInNonPaymentUpdatePermit As New InNonPaymentUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPUPT")
                        objInNonPaymentUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPUPT")
                        strMessageType = "INPUPT"
                        strDeclarationType = objInNonPaymentUpdatePermit.HeaderDeclarationType
                        strPermitApprovalDate = objInNonPaymentUpdatePermit.HeaderApprovalDate
                        strPermitNumber = objInNonPaymentUpdatePermit.HeaderPermitNumber
                        strUpdateIndicator = objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode
                        strStatus = "Approved"
                        'set update indicator
                        strUpdateIndicatorStatus = objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode
                        ' The same code-to-label mapping as the payment update case. Unknown codes
                        ' pass through unchanged, and Nothing becomes an empty string.
                        If strUpdateIndicatorStatus IsNot Nothing Then
                            Select Case strUpdateIndicatorStatus
                                Case "AME"
                                    strUpdateIndicatorStatus = "Amendment"
                                Case "CNL"
                                    strUpdateIndicatorStatus = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicatorStatus = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicatorStatus = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicatorStatus = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicatorStatus = "Amendment and Refund"
                            End Select
                        Else
                            strUpdateIndicatorStatus = ""
                        End If

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objInNonPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objInNonPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInNonPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInNonPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested InNonPayment object.
                        sbOut.Append("<DateReceived>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        ' The supplier name is read from the nested InNonPayment object.
                        strSubServiceID = objInNonPaymentUpdatePermit.InNonPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strSubServiceID.Trim & "</SupplierManufacturerName>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objInNonPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objInNonPaymentUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objInNonPaymentUpdatePermit = Nothing

                    ' Transhipment permit entries have no SupplierManufacturerName element. Only
                    ' the four inward payment and non-payment cases write one.
                    Case "TNPPMT"
                        Dim objTranshipmentMovementPermit As New TranshipmentMovementPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPPMT")
                        objTranshipmentMovementPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPPMT")
                        strMessageType = "TNPPMT"
                        strDeclarationType = objTranshipmentMovementPermit.HeaderDeclarationType
                        strPermitApprovalDate = objTranshipmentMovementPermit.HeaderApprovalDate
                        strPermitNumber = objTranshipmentMovementPermit.HeaderPermitNumber
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objTranshipmentMovementPermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objTranshipmentMovementPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objTranshipmentMovementPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objTranshipmentMovementPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested TranshipmentMovement
                        ' object.
                        sbOut.Append("<DateReceived>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objTranshipmentMovementPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        ' This message reference is read from the nested TranshipmentMovement
                        ' object rather than from the permit header used in the other cases.
                        sbOut.Append("<MessageReferences>" & objTranshipmentMovementPermit.TranshipmentMovement.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objTranshipmentMovementPermit = Nothing

                    ' Transhipment update permit. The raw code and the label both come from
                    ' UpdateTranshipmentMovement, and there is no SupplierManufacturerName
                    ' element.
                    Case "TNPUPT"
                        Dim objTranshipmentMovementUpdatePermit As New TranshipmentMovementUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPUPT")
                        objTranshipmentMovementUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPUPT")
                        strMessageType = "TNPUPT"
                        strDeclarationType = objTranshipmentMovementUpdatePermit.HeaderDeclarationType
                        strPermitApprovalDate = objTranshipmentMovementUpdatePermit.HeaderApprovalDate
                        strPermitNumber = objTranshipmentMovementUpdatePermit.HeaderPermitNumber
                        strUpdateIndicator = objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode
                        strStatus = "Approved"
                        'set update indicator
                        strUpdateIndicatorStatus = objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode
                        ' The same code-to-label mapping as the other update cases. An unknown
                        ' code is written as it stands.
                        If strUpdateIndicatorStatus IsNot Nothing Then
                            Select Case strUpdateIndicatorStatus
                                Case "AME"
                                    strUpdateIndicatorStatus = "Amendment"
                                Case "CNL"
                                    strUpdateIndicatorStatus = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicatorStatus = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicatorStatus = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicatorStatus = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicatorStatus = "Amendment and Refund"
                            End Select
                        Else
                            strUpdateIndicatorStatus = ""
                        End If

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objTranshipmentMovementUpdatePermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objTranshipmentMovementUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objTranshipmentMovementUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objTranshipmentMovementUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested TranshipmentMovement
                        ' object.
                        sbOut.Append("<DateReceived>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objTranshipmentMovementUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objTranshipmentMovementUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objTranshipmentMovementUpdatePermit = Nothing

                    ' Outward permit. Like the transhipment cases, it has no
                    ' SupplierManufacturerName element.
                    Case "OUTPMT"
                        Dim objOutwardPermit As New OutwardPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "OUTPMT")
                        objOutwardPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "OUTPMT")
                        strMessageType = "OUTPMT"
                        strDeclarationType = objOutwardPermit.HeaderDeclarationType
                        strPermitApprovalDate = objOutwardPermit.HeaderApprovalDate
                        strPermitNumber = objOutwardPermit.HeaderPermitNumber
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objOutwardPermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objOutwardPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objOutwardPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objOutwardPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objOutwardPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objOutwardPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested Outward object.
                        sbOut.Append("<DateReceived>" & objOutwardPermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objOutwardPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        strSubServiceID = objOutwardPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objOutwardPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objOutwardPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objOutwardPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objOutwardPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objOutwardPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objOutwardPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objOutwardPermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objOutwardPermit = Nothing

                    ' Outward update permit. The raw code and the label come from UpdateOutward.
                    Case "OUTUPT"
                        Dim objOutwardUpdatePermit As New OutwardUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "OUTUPT")
                        objOutwardUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "OUTUPT")
                        strMessageType = "OUTUPT"
                        strDeclarationType = objOutwardUpdatePermit.HeaderDeclarationType
                        strPermitApprovalDate = objOutwardUpdatePermit.HeaderApprovalDate
                        strPermitNumber = objOutwardUpdatePermit.HeaderPermitNumber
                        strStatus = "Approved"
                        ' strUpdateIndicator keeps the raw code, while strUpdateIndicatorStatus
                        ' becomes the label. Only the label is written.
                        strUpdateIndicator = objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode
                        'set update indicator
                        strUpdateIndicatorStatus = objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode
                        ' The same code-to-label mapping as the other update cases. Nothing
                        ' becomes an empty string.
                        If strUpdateIndicatorStatus IsNot Nothing Then
                            Select Case strUpdateIndicatorStatus
                                Case "AME"
                                    strUpdateIndicatorStatus = "Amendment"
                                Case "CNL"
                                    strUpdateIndicatorStatus = "Cancellation"
                                Case "FRF"
                                    strUpdateIndicatorStatus = "Full Refund"
                                Case "PRG"
                                    strUpdateIndicatorStatus = "Partial Refund (General)"
                                Case "PRS"
                                    strUpdateIndicatorStatus = "Partial Refund (Specific)"
                                Case "AMR"
                                    strUpdateIndicatorStatus = "Amendment and Refund"
                            End Select
                        Else
                            strUpdateIndicatorStatus = ""
                        End If


                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objOutwardUpdatePermit.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objOutwardUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objOutwardUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objOutwardUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested Outward object.
                        sbOut.Append("<DateReceived>" & objOutwardUpdatePermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID & "</Importer>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objOutwardUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objOutwardUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objOutwardUpdatePermit = Nothing

                    ' Certificate of origin approval. The constructor takes an extra "COO"
                    ' argument before the message type, while LoadRecord takes the same four
                    ' arguments as the other cases.
                    Case "COODCI"
                        Dim objCertOfOriginApproval As New CertificateOfOriginApproval(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "COO", "COODCI")
                        objCertOfOriginApproval.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "COODCI")
                        strMessageType = "COODCI"
                        strDeclarationType = objCertOfOriginApproval.HeaderDeclarationType
                        strPermitApprovalDate = objCertOfOriginApproval.HeaderApprovalDate
                        strPermitNumber = objCertOfOriginApproval.HeaderPermitNumber
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objCertOfOriginApproval.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objCertOfOriginApproval.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")

                        strSubServiceID = objCertOfOriginApproval.HeaderMessageType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strSubServiceID.Trim & "</MessageType>")

                        strSubServiceID = objCertOfOriginApproval.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strSubServiceID.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objCertOfOriginApproval.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objCertOfOriginApproval.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested CertificateOfOrigin object.
                        sbOut.Append("<DateReceived>" & objCertOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateReceived & "</DateReceived>")

                        strSubServiceID = objCertOfOriginApproval.HeaderImporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strSubServiceID.Trim & "</Importer>")

                        strSubServiceID = objCertOfOriginApproval.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</InMAWBOUCRBLNumber>")

                        strSubServiceID = objCertOfOriginApproval.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</InHAWBHUCRHBLNumber>")

                        strSubServiceID = objCertOfOriginApproval.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strSubServiceID.Trim & "</InVesselFlight>")

                        strSubServiceID = objCertOfOriginApproval.HeaderExporterName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strSubServiceID.Trim & "</Exporter>")

                        strSubServiceID = objCertOfOriginApproval.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strSubServiceID.Trim & "</OutMAWBOUCRBLNumber>")

                        strSubServiceID = objCertOfOriginApproval.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strSubServiceID.Trim & "</OutHAWBHUCRHBLNumber>")

                        strSubServiceID = objCertOfOriginApproval.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strSubServiceID = strSubServiceID.Replace("""", "&quot;")
                        strSubServiceID = strSubServiceID.Replace("'", "&apos;")
                        strSubServiceID = strSubServiceID.Replace("<", "&lt;")
                        strSubServiceID = strSubServiceID.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strSubServiceID.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objCertOfOriginApproval.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objCertOfOriginApproval = Nothing

                    ' Error messages have no permit data. Only the job number, user ID, message
                    ' type, status and received date are filled in. Every other element is written
                    ' empty, so the entry keeps the element set of the permit entries. Status
                    ' holds "ERRORM" rather than an approval word.
                    Case "ERRORM"

                        Dim objErrorMessage As New ErrorMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "ERRORM")
                        objErrorMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "ERRORM")
                        strMessageType = "ERRORM"
                        strStatus = "ERRORM"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objErrorMessage.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objErrorMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")
                        ' strMessageType was set just above to a literal, so it needs no escaping.
                        sbOut.Append("<MessageType>" & strMessageType.Trim & "</MessageType>")
                        sbOut.Append("<DeclarationType>" & "" & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & "" & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & "" & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date comes from the error message's own TradeNetMessage,
                        ' because there is no permit record.
                        sbOut.Append("<DateReceived>" & objErrorMessage.TradeNetMessage.DateReceived & "</DateReceived>")

                        sbOut.Append("<Importer>" & "" & "</Importer>")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & "" & "</InMAWBOUCRBLNumber>")


                        sbOut.Append("<InHAWBHUCRHBLNumber>" & "" & "</InHAWBHUCRHBLNumber>")


                        sbOut.Append("<InVesselFlight>" & "" & "</InVesselFlight>")


                        sbOut.Append("<Exporter>" & "" & "</Exporter>")


                        sbOut.Append("<OutMAWBOUCRBLNumber>" & "" & "</OutMAWBOUCRBLNumber>")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & "" & "</OutHAWBHUCRHBLNumber>")


                        sbOut.Append("<OutVesselFlight>" & "" & "</OutVesselFlight>")


                        sbOut.Append("<MessageReferences>" & "" & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objErrorMessage = Nothing

                    ' Rejection status. LoadRecord is given document status "R", the same status
                    ' that chose this key at the top of the loop.
                    Case "STATUSR"
                        Dim objRejectionMessage As New RejectionMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS")
                        objRejectionMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS", "R")
                        ' MessageType is written as plain "STATUS" for both approvals and
                        ' rejections. Only the Status element, "Rejected" or "Approved", tells
                        ' them apart in the report.
                        strMessageType = "STATUS"
                        strStatus = "Rejected"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objRejectionMessage.HeaderJobNumber & "</JobNumber>")

                        strServiceID = objRejectionMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")
                        sbOut.Append("<MessageType>" & strMessageType.Trim & "</MessageType>")
                        sbOut.Append("<DeclarationType>" & "" & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & "" & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & "" & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date comes from the rejection message's own
                        ' TradeNetMessage.
                        sbOut.Append("<DateReceived>" & objRejectionMessage.TradeNetMessage.DateReceived & "</DateReceived>")

                        sbOut.Append("<Importer>" & "" & "</Importer>")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & "" & "</InMAWBOUCRBLNumber>")


                        sbOut.Append("<InHAWBHUCRHBLNumber>" & "" & "</InHAWBHUCRHBLNumber>")


                        sbOut.Append("<InVesselFlight>" & "" & "</InVesselFlight>")


                        sbOut.Append("<Exporter>" & "" & "</Exporter>")


                        sbOut.Append("<OutMAWBOUCRBLNumber>" & "" & "</OutMAWBOUCRBLNumber>")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & "" & "</OutHAWBHUCRHBLNumber>")


                        sbOut.Append("<OutVesselFlight>" & "" & "</OutVesselFlight>")


                        sbOut.Append("<MessageReferences>" & "" & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")


                        objRejectionMessage = Nothing

                    ' Approval status. LoadRecord is given document status "A", the same status
                    ' that chose this key at the top of the loop.
                    Case "STATUSA"
                        Dim objApprovalMessage As New ApprovalMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS")
                        objApprovalMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS", "A")
                        strMessageType = "STATUS"
                        ' Approval entries use the same element set as rejections and leave every
                        ' permit field empty.
                        strStatus = "Approved"


                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objApprovalMessage.HeaderJobNumber & "</JobNumber>")
                        strServiceID = objApprovalMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")
                        sbOut.Append("<MessageType>" & strMessageType.Trim & "</MessageType>")
                        sbOut.Append("<DeclarationType>" & "" & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & "" & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & "" & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        sbOut.Append("<DateReceived>" & objApprovalMessage.TradeNetMessage.DateReceived & "</DateReceived>")

                        sbOut.Append("<Importer>" & "" & "</Importer>")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & "" & "</InMAWBOUCRBLNumber>")


                        sbOut.Append("<InHAWBHUCRHBLNumber>" & "" & "</InHAWBHUCRHBLNumber>")


                        sbOut.Append("<InVesselFlight>" & "" & "</InVesselFlight>")


                        sbOut.Append("<Exporter>" & "" & "</Exporter>")


                        sbOut.Append("<OutMAWBOUCRBLNumber>" & "" & "</OutMAWBOUCRBLNumber>")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & "" & "</OutHAWBHUCRHBLNumber>")


                        sbOut.Append("<OutVesselFlight>" & "" & "</OutVesselFlight>")


                        sbOut.Append("<MessageReferences>" & "" & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")


                        objApprovalMessage = Nothing

                    ' Fee message. The constructor and LoadRecord take no message-type argument.
                    ' The entry adds FeeAmount, FeeCurrency and FeeDate after DateReceived and has
                    ' no ApprovalDate element, so its shape differs from the other entries.
                    Case "FEEMSG"
                        Dim objFeeMessage As New FeeMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID)
                        objFeeMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID)
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")
                        sbOut.Append("<JobNumber>" & objFeeMessage.HeaderJobNumber & "</JobNumber>")
                        strServiceID = objFeeMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strServiceID = strServiceID.Replace("""", "&quot;")
                        strServiceID = strServiceID.Replace("'", "&apos;")
                        strServiceID = strServiceID.Replace("<", "&lt;")
                        strServiceID = strServiceID.Replace(">", "&gt;")
                        sbOut.Append("<UserID>" & strServiceID.Trim & "</UserID>")
                        sbOut.Append("<MessageType>" & objFeeMessage.HeaderMessageType & "</MessageType>")
                        ' The declaration type is read from the Header object itself and appended
                        ' without escaping, as is the message type above.
                        sbOut.Append("<DeclarationType>" & objFeeMessage.Header.DeclarationType & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<PermitNo>" & objFeeMessage.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        sbOut.Append("<DateReceived>" & objFeeMessage.Permit.PermitApprovalDate & "</DateReceived>")
                        ' The fee amount, currency and date are appended as they stand, in this
                        ' order.
                        sbOut.Append("<FeeAmount>" & objFeeMessage.HeaderFeeAmount & "</FeeAmount>")
                        sbOut.Append("<FeeCurrency>" & objFeeMessage.HeaderFeeCurrency & "</FeeCurrency>")
                        sbOut.Append("<FeeDate>" & objFeeMessage.HeaderFeeDate & "</FeeDate>")
                        sbOut.Append("<Importer>" & "" & "</Importer>")
                        sbOut.Append("<InMAWBOUCRBLNumber>" & "" & "</InMAWBOUCRBLNumber>")
                        sbOut.Append("<InHAWBHUCRHBLNumber>" & "" & "</InHAWBHUCRHBLNumber>")
                        sbOut.Append("<InVesselFlight>" & "" & "</InVesselFlight>")
                        sbOut.Append("<Exporter>" & "" & "</Exporter>")
                        sbOut.Append("<OutMAWBOUCRBLNumber>" & "" & "</OutMAWBOUCRBLNumber>")
                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & "" & "</OutHAWBHUCRHBLNumber>")
                        sbOut.Append("<OutVesselFlight>" & "" & "</OutVesselFlight>")
                        sbOut.Append("<MessageReferences>" & "" & "</MessageReferences>")
                        sbOut.Append("</InTrayReport>")
                        objFeeMessage = Nothing
                End Select

                ' One step is taken per message, whether or not it produced an entry. The number
                ' of steps therefore equals objTradeNetMessages.Count, which was set as Maximum
                ' before the loop.
                objProgressbar.PerformStep()

            Next



            ' The root is closed only after the loop, so an empty collection still gives a
            ' well-formed document, "<InTrayReports></InTrayReports>".
            sbOut.Append("</InTrayReports>")

            ' The directory and the file name are joined by plain concatenation.
            ' getDatabaseDirectory must therefore return a path that ends in a separator, or the
            ' file name is glued onto the last folder name.
            Dim strOutput As String = CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml"

            ' StreamWriter would overwrite the file anyway. Deleting it first means any failure to
            ' remove it, for example because another process has it open, reaches the caller
            ' before anything is written.
            If File.Exists(strOutput) Then File.Delete(strOutput)
            ' This StreamWriter constructor encodes as UTF-8 without a byte-order mark. That
            ' matches XML's default encoding, so the document can be read as UTF-8 without an XML
            ' declaration.
            objSw = New StreamWriter(strOutput)
            ' Write is given the StringBuilder itself, and the writer writes the text of its
            ' ToString result.
            objSw.Write(sbOut)

            ' Close flushes the buffered text to disk. Until it runs, the file on disk may be
            ' empty or hold only part of the report.
            objSw.Close()

        Catch ex As Exception
            ' The exception is passed on to the caller, and the Finally block still closes the
            ' connection.
            Throw ex
        Finally
            ' This runs on success and on failure. Closing a connection that never opened does
            ' nothing.
            sqlConn.Close()
            ' The parameter is passed ByVal, so this clears only the local copy of the reference.
            ' The caller's collection and its contents are unchanged.
            objTradeNetMessages = Nothing
        End Try
    End Sub


#End Region




#End Region
End Class
