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

        ' These locals are declared once for the whole call, not once per message, so a value set
        ' for one message stays until a later Case overwrites it. The ones that reach the file
        ' (strMessageType, strStatus and strUpdateIndicatorStatus) are assigned inside each Case
        ' before that Case appends them.
        Dim strMessageType As String = ""
        Dim strDeclarationType As String = ""
        Dim strUpdateIndicator As String = ""
        Dim strStatus As String = "Not Approved"
        ' This starting text never reaches the file. Each of the four update cases replaces it
        ' with a label, a raw code or an empty string before it writes UpdateIndicator, and the
        ' other cases write an empty UpdateIndicator without reading this variable.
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
        ' Both buffers are reused for every field of every message. Each escape sequence starts by
        ' assigning a header property to the buffer, so text from an earlier field cannot leak
        ' into a later one.
        Dim strEscapedUserID As String = ""
        Dim strEscapedText As String = ""

        ' The connection is created before the Try but opened inside it, so the Finally block
        ' closes it whether the report succeeds or fails.
        Dim strConnectionString As String = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        Dim sqlConn As New SqlConnection(strConnectionString)
        Dim sqlCommand As New SqlCommand
        ' Everything from opening the connection to closing the writer sits inside this Try. A
        ' failure while connecting, loading a record, building an entry or writing the file
        ' therefore goes through the same Catch and Finally.
        Try
            ' If the server cannot be reached, Open throws before the progress bar or the output
            ' builder is touched, so a failed connection leaves no progress and no new file.
            sqlConn.Open()
            sqlCommand.Connection = sqlConn
            ' CommandTimeout is measured in seconds.
            sqlCommand.CommandTimeout = 220

            ' Maximum is the message count, matching the single PerformStep each message gets at
            ' the end of the loop.
            objProgressbar.Maximum = objTradeNetMessages.Count

            'write in tray report -
            Dim objSw As StreamWriter

            ' The whole report is built in this one StringBuilder and kept in memory until the
            ' single write after the loop, so its size grows with the number of entries.
            Dim sbOut As New StringBuilder
            ' The root element is opened once here. Each Case appends complete InTrayReport
            ' children, and the root is closed after the loop.
            sbOut.Append("<InTrayReports>")

            ' Count is read before this loop to set the progress bar. A collection that is Nothing
            ' therefore throws there, inside the Try, and the Finally still closes the connection.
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
                    ' Example: MessageType "STATUS", MessageStatus "R" and DocumentStatus "A" give
                    ' "STATUSA". The same message with DocumentStatus "R" gives "STATUSR" in the
                    ' next branch. The comparisons are joined with And rather than AndAlso, so all
                    ' three are evaluated even when the first one is false.
                    strMessageStatus = "STATUSA"
                ElseIf objMessage.MessageType = "STATUS" And objMessage.MessageStatus = "R" And objMessage.DocumentStatus = "R" Then
                    strMessageStatus = "STATUSR"
                End If

                'write update update indicator code
                If objMessage.MessageType = "IPTUPT" And (objMessage.MessageStatus = "R") Then
                    ' For an IPTUPT message with MessageStatus "R", the update permit is loaded
                    ' here only so that UpdateUpdateIndicator can be tested. The IPTUPT Case below
                    ' builds and loads its own object for the same message.
                    Dim objInPaymentUpdatePermit As New InPaymentUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTUPT")
                    objInPaymentUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTUPT")
                    ' Each of FRF, PRG and PRS sets the key to "IPTUPT", the value it already took
                    ' from MessageType. The Case chosen below is therefore IPTUPT for any
                    ' indicator, listed or not. An IPTUPT message with another MessageStatus skips
                    ' this block and reaches the same Case.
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
                    ' Keys are matched exactly. Unless Option Compare Text is set, "iptpmt", or
                    ' "IPTPMT" with a trailing space, falls through every Case, adds no entry and
                    ' only advances the progress bar.
                    Case "IPTPMT"
                        ' LoadRecord runs before any Header property is read. Keep that order when
                        ' adding fields, so that values are taken from the loaded record.
                        Dim objInPaymentPermit As New InPaymentPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTPMT")
                        objInPaymentPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "IPTPMT")
                        ' The values copied into the shared locals here are not what the entry
                        ' shows. Every append below reads the header properties again, so changing
                        ' these locals has no effect on the file.
                        strMessageType = "IPTPMT"
                        strDeclarationType = objInPaymentPermit.HeaderDeclarationType
                        strPermitApprovalDate = objInPaymentPermit.HeaderApprovalDate
                        strPermitNumber = objInPaymentPermit.HeaderPermitNumber
                        ' strStatus is shared across iterations. Every Case assigns it before
                        ' writing Status, so the previous message's value never reaches this
                        ' entry.
                        strStatus = "Approved"

                        ' The inward payment and non-payment entries write their elements in this
                        ' order: JobNumber, UserID, MessageType, DeclarationType, UpdateIndicator,
                        ' ApprovalDate, PermitNo, Status, DateReceived, Importer,
                        ' SupplierManufacturerName, InMAWBOUCRBLNumber, InHAWBHUCRHBLNumber,
                        ' InVesselFlight, Exporter, OutMAWBOUCRBLNumber, OutHAWBHUCRHBLNumber,
                        ' OutVesselFlight, MessageReferences. Put any new element at the same
                        ' position in every Case so that the entries line up.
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
                        strEscapedUserID = objInPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        ' Example: the user ID U'1 becomes "U&apos;1" here. Because "&" was
                        ' handled first, the new entity is not escaped a second time.
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        ' After this last step the text holds no raw <, >, &, quote or apostrophe,
                        ' so "A<B>C" ends as "A&lt;B&gt;C". Only these five characters change, and
                        ' every other character is written as it stands.
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        ' This is the message type stored in the loaded header, not the literal
                        ' "IPTPMT" set above, so the entry shows whatever the record holds.
                        strEscapedText = objInPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        ' An empty declaration type gives an empty DeclarationType element rather
                        ' than no element, because Replace and Trim on an empty string return an
                        ' empty string.
                        strEscapedText = objInPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        ' A payment permit has no update indicator. The element is still written,
                        ' empty, so every entry contains UpdateIndicator.
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        ' ApprovalDate is appended in the text form the & operator gives the
                        ' property, with no Trim, so any spaces around the stored value appear in
                        ' the file.
                        sbOut.Append("<ApprovalDate>" & objInPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNo>")
                        ' Status is "Approved" for every IPTPMT message, because this Case is
                        ' chosen from MessageType alone, whatever the MessageStatus.
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date comes from the TradeNetMessage nested in the loaded
                        ' permit, not from objMessage.
                        sbOut.Append("<DateReceived>" & objInPaymentPermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' Importer and every escaped field after it use the same five
                        ' replacements, so a name such as "A & B PTE LTD" is written as "A &amp; B
                        ' PTE LTD".
                        strEscapedText = objInPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        ' The supplier name is read from the nested InPayment object, not from the
                        ' permit header.
                        strEscapedText = objInPaymentPermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        ' SupplierManufacturerName sits between Importer and InMAWBOUCRBLNumber
                        ' only in the four inward cases, so a reader of the file must allow the
                        ' element to be missing from other entries.
                        sbOut.Append("<SupplierManufacturerName>" & strEscapedText.Trim & "</SupplierManufacturerName>")

                        ' The property name and the element name differ. Every Case writes the
                        ' element as InMAWBOUCRBLNumber, so keep that spelling when adding cases.
                        strEscapedText = objInPaymentPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        ' Slashes, hyphens and digits in bill numbers, for example "MAWB-123/45",
                        ' are left as they are. Only the five characters handled here change.
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        ' The inward group is written as master number, house number, then vessel.
                        ' The outward group repeats the same three fields in the same order after
                        ' Exporter.
                        strEscapedText = objInPaymentPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        ' The vessel name goes into the InVesselFlight element. The same mapping
                        ' applies to the outward vessel name further down.
                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        ' Exporter sits between the inward and the outward groups, so the order is
                        ' inward references, inward vessel, exporter, outward references, outward
                        ' vessel.
                        strEscapedText = objInPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objInPaymentPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objInPaymentPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        ' OutVesselFlight is the last escaped element of a permit entry.
                        ' MessageReferences, which follows it, is appended without escaping.
                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        ' The message reference comes from the permit header for this message
                        ' type.
                        sbOut.Append("<MessageReferences>" & objInPaymentPermit.HeaderMessageReference & "</MessageReferences>")

                        ' If any property access above throws, this entry stays half-written in
                        ' sbOut. The exception leaves the loop before the file is written, so the
                        ' partial entry is discarded along with the rest.
                        sbOut.Append("</InTrayReport>")

                        ' This only drops the local reference for the rest of the iteration. The
                        ' object is not disposed here.
                        objInPaymentPermit = Nothing
                    ' Payment update permit. Apart from its update indicator label, the entry has
                    ' the same elements and sources as the payment permit.
                    Case "IPTUPT"
                        ' As in every permit Case, the fourth argument to the constructor and to
                        ' LoadRecord is the same literal as the Case key.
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
                            ' The codes are compared as exact strings. A lower-case "prg" matches
                            ' none of them and is written as "prg".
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

                        strEscapedUserID = objInPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        ' The label is appended without escaping. The six labels contain no
                        ' special characters, but an unlisted raw code passes straight through, so
                        ' a stored code must not contain & or <.
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' For the update permit the received date is also read through its
                        ' InPayment object, the same path the payment permit uses.
                        sbOut.Append("<DateReceived>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' The importer comes from the update permit's own header, loaded by the
                        ' LoadRecord call at the start of this Case.
                        strEscapedText = objInPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        ' The supplier name is read from the nested InPayment object, as in the
                        ' payment permit case.
                        strEscapedText = objInPaymentUpdatePermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strEscapedText.Trim & "</SupplierManufacturerName>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objInPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objInPaymentUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objInPaymentUpdatePermit = Nothing

                    ' Non-payment permit. Like the payment permit, its UpdateIndicator is written
                    ' empty.
                    Case "INPPMT"
                        ' Unlike the other permit cases, this one copies no header values into
                        ' strDeclarationType, strPermitApprovalDate or strPermitNumber. The entry
                        ' does not need them, since every append reads the header directly.
                        Dim objInNonPaymentPermit As New InNonPaymentPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPPMT")
                        objInNonPaymentPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPPMT")
                        strMessageType = "INPPMT"
                        ' Status is "Approved" for every INPPMT message, because the key came from
                        ' MessageType without any test of MessageStatus.
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objInNonPaymentPermit.HeaderJobNumber & "</JobNumber>")

                        strEscapedUserID = objInNonPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objInNonPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objInNonPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInNonPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                        ' PermitNo is appended raw from the header, as in the other permit cases,
                        ' so the stored permit number must hold no & or <.
                        sbOut.Append("<PermitNo>" & objInNonPaymentPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested InNonPayment object.
                        sbOut.Append("<DateReceived>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' The importer is read from the permit header, while the supplier name
                        ' below is read through the nested InNonPayment object.
                        strEscapedText = objInNonPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        ' The supplier name comes from the nested InNonPayment object, not from
                        ' the permit header.
                        strEscapedText = objInNonPaymentPermit.InNonPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strEscapedText.Trim & "</SupplierManufacturerName>")

                        strEscapedText = objInNonPaymentPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objInNonPaymentPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objInNonPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objInNonPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objInNonPaymentPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objInNonPaymentPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objInNonPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objInNonPaymentPermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objInNonPaymentPermit = Nothing

                    ' Non-payment update permit. Both the raw code and the label are read from
                    ' UpdateInNonPayment.
                    Case "INPUPT"
                        ' The constructor and LoadRecord both receive "INPUPT", matching the Case
                        ' key.
                        Dim objInNonPaymentUpdatePermit As New InNonPaymentUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPUPT")
                        objInNonPaymentUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "INPUPT")
                        strMessageType = "INPUPT"
                        strDeclarationType = objInNonPaymentUpdatePermit.HeaderDeclarationType
                        strPermitApprovalDate = objInNonPaymentUpdatePermit.HeaderApprovalDate
                        strPermitNumber = objInNonPaymentUpdatePermit.HeaderPermitNumber
                        ' The raw code is read twice from the same property. After the mapping
                        ' below, a code "CNL" leaves strUpdateIndicator holding "CNL" and
                        ' strUpdateIndicatorStatus holding "Cancellation".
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

                        strEscapedUserID = objInNonPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        ' Trim removes only outer spaces. A code stored as " AME" does not match
                        ' "AME" in the mapping, passes through unchanged and is written here as
                        ' "AME".
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objInNonPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objInNonPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested InNonPayment object.
                        sbOut.Append("<DateReceived>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' As in the other inward cases, Importer is followed by
                        ' SupplierManufacturerName, which keeps this entry in the same shape as
                        ' the payment entries.
                        strEscapedText = objInNonPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        ' The supplier name is read from the nested InNonPayment object.
                        strEscapedText = objInNonPaymentUpdatePermit.InNonPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<SupplierManufacturerName>" & strEscapedText.Trim & "</SupplierManufacturerName>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objInNonPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        sbOut.Append("<MessageReferences>" & objInNonPaymentUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objInNonPaymentUpdatePermit = Nothing

                    ' Transhipment permit entries have no SupplierManufacturerName element. Only
                    ' the four inward payment and non-payment cases write one.
                    Case "TNPPMT"
                        ' The constructor and LoadRecord both receive "TNPPMT", matching the Case
                        ' key.
                        Dim objTranshipmentMovementPermit As New TranshipmentMovementPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPPMT")
                        objTranshipmentMovementPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPPMT")
                        strMessageType = "TNPPMT"
                        strDeclarationType = objTranshipmentMovementPermit.HeaderDeclarationType
                        strPermitApprovalDate = objTranshipmentMovementPermit.HeaderApprovalDate
                        strPermitNumber = objTranshipmentMovementPermit.HeaderPermitNumber
                        ' Status is "Approved" for every TNPPMT message, whatever its
                        ' MessageStatus.
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objTranshipmentMovementPermit.HeaderJobNumber & "</JobNumber>")

                        strEscapedUserID = objTranshipmentMovementPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objTranshipmentMovementPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objTranshipmentMovementPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested TranshipmentMovement
                        ' object.
                        sbOut.Append("<DateReceived>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' Transhipment entries go straight from Importer to InMAWBOUCRBLNumber,
                        ' with no SupplierManufacturerName between them.
                        strEscapedText = objTranshipmentMovementPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objTranshipmentMovementPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        ' This message reference is read from the nested TranshipmentMovement
                        ' object rather than from the permit header used in the other cases.
                        sbOut.Append("<MessageReferences>" & objTranshipmentMovementPermit.TranshipmentMovement.HeaderMessageReference & "</MessageReferences>")

                        ' A transhipment entry therefore has one element fewer than an inward
                        ' entry, but its other elements keep the same relative order.
                        sbOut.Append("</InTrayReport>")

                        objTranshipmentMovementPermit = Nothing

                    ' Transhipment update permit. The raw code and the label both come from
                    ' UpdateTranshipmentMovement, and there is no SupplierManufacturerName
                    ' element.
                    Case "TNPUPT"
                        ' The constructor and LoadRecord both receive "TNPUPT", matching the Case
                        ' key.
                        Dim objTranshipmentMovementUpdatePermit As New TranshipmentMovementUpdatePermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPUPT")
                        objTranshipmentMovementUpdatePermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "TNPUPT")
                        strMessageType = "TNPUPT"
                        strDeclarationType = objTranshipmentMovementUpdatePermit.HeaderDeclarationType
                        strPermitApprovalDate = objTranshipmentMovementUpdatePermit.HeaderApprovalDate
                        strPermitNumber = objTranshipmentMovementUpdatePermit.HeaderPermitNumber
                        ' strUpdateIndicator keeps the raw code, and the copy read on the next
                        ' lines becomes the label. Both come from UpdateTranshipmentMovement, not
                        ' from the permit header.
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

                        strEscapedUserID = objTranshipmentMovementUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        ' An update entry differs from the transhipment permit entry only in this
                        ' element, which holds the label or the passed-through code instead of an
                        ' empty string.
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objTranshipmentMovementUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objTranshipmentMovementUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested TranshipmentMovement
                        ' object.
                        sbOut.Append("<DateReceived>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objTranshipmentMovementUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        ' Here the message reference comes from the update permit's own header,
                        ' while the TNPPMT Case reads it through the nested TranshipmentMovement
                        ' object.
                        sbOut.Append("<MessageReferences>" & objTranshipmentMovementUpdatePermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objTranshipmentMovementUpdatePermit = Nothing

                    ' Outward permit. Like the transhipment cases, it has no
                    ' SupplierManufacturerName element.
                    Case "OUTPMT"
                        ' The constructor and LoadRecord both receive "OUTPMT", matching the Case
                        ' key.
                        Dim objOutwardPermit As New OutwardPermit(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "OUTPMT")
                        objOutwardPermit.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "OUTPMT")
                        strMessageType = "OUTPMT"
                        strDeclarationType = objOutwardPermit.HeaderDeclarationType
                        strPermitApprovalDate = objOutwardPermit.HeaderApprovalDate
                        strPermitNumber = objOutwardPermit.HeaderPermitNumber
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objOutwardPermit.HeaderJobNumber & "</JobNumber>")

                        strEscapedUserID = objOutwardPermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objOutwardPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objOutwardPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objOutwardPermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objOutwardPermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested Outward object.
                        sbOut.Append("<DateReceived>" & objOutwardPermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' Outward entries still write an Importer element from the permit header,
                        ' so every permit entry has Importer whatever its direction.
                        strEscapedText = objOutwardPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        strEscapedText = objOutwardPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objOutwardPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objOutwardPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objOutwardPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objOutwardPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objOutwardPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objOutwardPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        ' MessageReferences is appended raw from the permit header, as in the
                        ' inward cases.
                        sbOut.Append("<MessageReferences>" & objOutwardPermit.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objOutwardPermit = Nothing

                    ' Outward update permit. The raw code and the label come from UpdateOutward.
                    Case "OUTUPT"
                        ' The constructor and LoadRecord both receive "OUTUPT", matching the Case
                        ' key.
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

                        strEscapedUserID = objOutwardUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objOutwardUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objOutwardUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & strUpdateIndicatorStatus.Trim & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objOutwardUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objOutwardUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested Outward object.
                        sbOut.Append("<DateReceived>" & objOutwardUpdatePermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")

                        strEscapedText = objOutwardUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        ' Importer is appended without the final Trim used elsewhere. The text is
                        ' the same, because outer whitespace was already removed right after the &
                        ' replacement.
                        sbOut.Append("<Importer>" & strEscapedText & "</Importer>")

                        strEscapedText = objOutwardUpdatePermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objOutwardUpdatePermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objOutwardUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objOutwardUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objOutwardUpdatePermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objOutwardUpdatePermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objOutwardUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        ' The message reference comes from the outward update permit's own header.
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
                        ' The certificate values copied here are not written. The appends below
                        ' read the same header properties again.
                        strPermitNumber = objCertOfOriginApproval.HeaderPermitNumber
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objCertOfOriginApproval.HeaderJobNumber & "</JobNumber>")

                        strEscapedUserID = objCertOfOriginApproval.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")

                        strEscapedText = objCertOfOriginApproval.HeaderMessageType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<MessageType>" & strEscapedText.Trim & "</MessageType>")

                        strEscapedText = objCertOfOriginApproval.HeaderDeclarationType.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<DeclarationType>" & strEscapedText.Trim & "</DeclarationType>")
                        ' Certificate of origin entries have the transhipment shape: an empty
                        ' UpdateIndicator and no SupplierManufacturerName.
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & objCertOfOriginApproval.HeaderApprovalDate & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & objCertOfOriginApproval.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date is read through the nested CertificateOfOrigin object.
                        sbOut.Append("<DateReceived>" & objCertOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateReceived & "</DateReceived>")

                        strEscapedText = objCertOfOriginApproval.HeaderImporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Importer>" & strEscapedText.Trim & "</Importer>")

                        strEscapedText = objCertOfOriginApproval.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")


                        sbOut.Append("<InMAWBOUCRBLNumber>" & strEscapedText.Trim & "</InMAWBOUCRBLNumber>")

                        strEscapedText = objCertOfOriginApproval.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</InHAWBHUCRHBLNumber>")

                        strEscapedText = objCertOfOriginApproval.HeaderInVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<InVesselFlight>" & strEscapedText.Trim & "</InVesselFlight>")

                        strEscapedText = objCertOfOriginApproval.HeaderExporterName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<Exporter>" & strEscapedText.Trim & "</Exporter>")

                        strEscapedText = objCertOfOriginApproval.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutMAWBOUCRBLNumber>" & strEscapedText.Trim & "</OutMAWBOUCRBLNumber>")

                        strEscapedText = objCertOfOriginApproval.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutHAWBHUCRHBLNumber>" & strEscapedText.Trim & "</OutHAWBHUCRHBLNumber>")

                        strEscapedText = objCertOfOriginApproval.HeaderOutVesselName.Replace("&", "&amp;").Trim
                        strEscapedText = strEscapedText.Replace("""", "&quot;")
                        strEscapedText = strEscapedText.Replace("'", "&apos;")
                        strEscapedText = strEscapedText.Replace("<", "&lt;")
                        strEscapedText = strEscapedText.Replace(">", "&gt;")

                        sbOut.Append("<OutVesselFlight>" & strEscapedText.Trim & "</OutVesselFlight>")

                        ' MessageReferences is read from the certificate approval header and
                        ' appended raw, so the stored reference must hold no & or <.
                        sbOut.Append("<MessageReferences>" & objCertOfOriginApproval.HeaderMessageReference & "</MessageReferences>")

                        sbOut.Append("</InTrayReport>")

                        objCertOfOriginApproval = Nothing

                    ' Error messages have no permit data. Only the job number, user ID, message
                    ' type, status and received date are filled in. Every other element is written
                    ' empty, so the entry keeps the element set of the permit entries. Status
                    ' holds "ERRORM" rather than an approval word.
                    Case "ERRORM"

                        ' The error message is built and loaded with the same four arguments as
                        ' the permit cases, with "ERRORM" as the type.
                        Dim objErrorMessage As New ErrorMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "ERRORM")
                        objErrorMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "ERRORM")
                        strMessageType = "ERRORM"
                        ' Status holds the same literal as MessageType, so the two elements of an
                        ' error entry carry the same word.
                        strStatus = "ERRORM"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objErrorMessage.HeaderJobNumber & "</JobNumber>")

                        strEscapedUserID = objErrorMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")
                        ' strMessageType was set just above to a literal, so it needs no escaping.
                        sbOut.Append("<MessageType>" & strMessageType.Trim & "</MessageType>")
                        ' Each missing permit field is written as an empty pair such as
                        ' <PermitNo></PermitNo>, so an XML reader finds the element with empty
                        ' text rather than no element.
                        sbOut.Append("<DeclarationType>" & "" & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & "" & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & "" & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date comes from the error message's own TradeNetMessage,
                        ' because there is no permit record.
                        sbOut.Append("<DateReceived>" & objErrorMessage.TradeNetMessage.DateReceived & "</DateReceived>")

                        ' Error entries have no SupplierManufacturerName, so their shape matches
                        ' the transhipment, outward and certificate entries rather than the inward
                        ' ones.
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

                        ' The next message creates its own objects, so clearing this reference has
                        ' no effect on later entries.
                        objErrorMessage = Nothing

                    ' Rejection status. LoadRecord is given document status "R", the same status
                    ' that chose this key at the top of the loop.
                    Case "STATUSR"
                        ' The constructor gets the plain type "STATUS". The document status that
                        ' chose this Case goes to LoadRecord as a fifth argument.
                        Dim objRejectionMessage As New RejectionMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS")
                        objRejectionMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS", "R")
                        ' MessageType is written as plain "STATUS" for both approvals and
                        ' rejections. Only the Status element, "Rejected" or "Approved", tells
                        ' them apart in the report.
                        strMessageType = "STATUS"
                        ' "Rejected" is written only by this Case. Every other Case writes
                        ' "Approved", except the error Case, which writes "ERRORM".
                        strStatus = "Rejected"

                        sbOut.Append("<InTrayReport>")

                        sbOut.Append("<JobNumber>" & objRejectionMessage.HeaderJobNumber & "</JobNumber>")

                        strEscapedUserID = objRejectionMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")
                        ' strMessageType was just set to the literal "STATUS", so this element
                        ' needs no escaping, and Trim leaves it unchanged.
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


                        ' Like the error entry, a rejection entry has no SupplierManufacturerName
                        ' element.
                        objRejectionMessage = Nothing

                    ' Approval status. LoadRecord is given document status "A", the same status
                    ' that chose this key at the top of the loop.
                    Case "STATUSA"
                        ' As in the rejection Case, the constructor gets only "STATUS", and the
                        ' document status goes to LoadRecord.
                        Dim objApprovalMessage As New ApprovalMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS")
                        ' LoadRecord receives "A", the same DocumentStatus that turned this
                        ' message's key into STATUSA.
                        objApprovalMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID, "STATUS", "A")
                        strMessageType = "STATUS"
                        ' Approval entries use the same element set as rejections and leave every
                        ' permit field empty.
                        strStatus = "Approved"


                        sbOut.Append("<InTrayReport>")

                        ' JobNumber is appended raw, while the user ID on the next lines is
                        ' escaped, as in every Case.
                        sbOut.Append("<JobNumber>" & objApprovalMessage.HeaderJobNumber & "</JobNumber>")
                        strEscapedUserID = objApprovalMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")

                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")
                        sbOut.Append("<MessageType>" & strMessageType.Trim & "</MessageType>")
                        sbOut.Append("<DeclarationType>" & "" & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        sbOut.Append("<ApprovalDate>" & "" & "</ApprovalDate>")
                        sbOut.Append("<PermitNo>" & "" & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' The received date comes from the approval message's own TradeNetMessage,
                        ' as for rejections and errors.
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
                        ' This Case does not assign strMessageType. MessageType is written from
                        ' the loaded header instead, so whatever an earlier message left in the
                        ' shared variable is not used.
                        Dim objFeeMessage As New FeeMessage(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID)
                        objFeeMessage.LoadRecord(objMessage.JobNumber, objMessage.CRNumber, objMessage.UserID)
                        strStatus = "Approved"

                        sbOut.Append("<InTrayReport>")
                        sbOut.Append("<JobNumber>" & objFeeMessage.HeaderJobNumber & "</JobNumber>")
                        strEscapedUserID = objFeeMessage.HeaderUserID.Replace("&", "&amp;").Trim
                        strEscapedUserID = strEscapedUserID.Replace("""", "&quot;")
                        strEscapedUserID = strEscapedUserID.Replace("'", "&apos;")
                        strEscapedUserID = strEscapedUserID.Replace("<", "&lt;")
                        strEscapedUserID = strEscapedUserID.Replace(">", "&gt;")
                        sbOut.Append("<UserID>" & strEscapedUserID.Trim & "</UserID>")
                        ' Unlike every other Case, MessageType is written from the header with no
                        ' escaping and no Trim, so spaces around a stored value stay in the file.
                        sbOut.Append("<MessageType>" & objFeeMessage.HeaderMessageType & "</MessageType>")
                        ' The declaration type is read from the Header object itself and appended
                        ' without escaping, as is the message type above.
                        sbOut.Append("<DeclarationType>" & objFeeMessage.Header.DeclarationType & "</DeclarationType>")
                        sbOut.Append("<UpdateIndicator>" & "" & "</UpdateIndicator>")
                        ' PermitNo follows UpdateIndicator directly, because this entry has no
                        ' ApprovalDate.
                        sbOut.Append("<PermitNo>" & objFeeMessage.HeaderPermitNumber & "</PermitNo>")
                        sbOut.Append("<Status>" & strStatus.Trim & "</Status>")
                        ' In a fee entry, DateReceived holds the permit approval date from the
                        ' Permit object, not the received date of a TradeNetMessage as in the
                        ' other entries.
                        sbOut.Append("<DateReceived>" & objFeeMessage.Permit.PermitApprovalDate & "</DateReceived>")
                        ' The fee amount, currency and date are appended as they stand, in this
                        ' order.
                        sbOut.Append("<FeeAmount>" & objFeeMessage.HeaderFeeAmount & "</FeeAmount>")
                        sbOut.Append("<FeeCurrency>" & objFeeMessage.HeaderFeeCurrency & "</FeeCurrency>")
                        sbOut.Append("<FeeDate>" & objFeeMessage.HeaderFeeDate & "</FeeDate>")
                        ' The remaining elements are written empty in the transhipment order, with
                        ' no SupplierManufacturerName, so a fee entry ends with the same elements
                        ' as the other entries.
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
                        ' Clearing the local reference does not touch objMessage or the
                        ' collection. The progress step and the next message follow whatever this
                        ' Case wrote.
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
