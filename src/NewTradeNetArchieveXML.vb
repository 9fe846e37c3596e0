' Exports a batch of stored messages as XML archive files, one file per message. For each message
' the routine builds a TradenetResponse document by hand in a StringBuilder. The document holds a
' shared header (version, sender, recipient, batch count) and then an OutboundMessage body chosen
' by the message type code. Each type code loads its record through the matching class's
' LoadRecord, then hands the body fragments to the Archieve*, UpdateXML, RefundOnlyXML and
' PermitXML writers. The finished text is saved under the job number, and the caller's progress
' bar advances one step per file.
Imports TradEPermit.UC
Imports TradEConnect
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Public Class NewTradeNetArchieveXML
    ''' <summary>
    ''' strFilePath is the output folder and is created if missing. strContentID becomes the
    ''' instanceIdentifier attribute of every file. intTotalNoOfDeclaration is written unchanged
    ''' into each file's header, so every file carries the batch total rather than a count of its
    ''' own single declaration. The caller must configure objProgressbar, because this routine only
    ''' calls PerformStep on it.
    ''' </summary>
    Public Shared Sub WriteNewTradeNetArchieve(ByVal strMessageVersion As String, ByVal strSenderID As String, ByVal strRecipientID As String, ByVal intTotalNoOfDeclaration As Integer, ByVal objTradeNetMessages As TradeNetMessages, ByVal strFilePath As String, ByVal strContentID As String, ByRef objProgressbar As ToolStripProgressBar)

        Dim strResponse As String = ""
        ' There is one variable per record kind, declared outside the loop. Every iteration that
        ' matches a kind assigns a fresh instance, so after the loop each variable holds only the
        ' last record of that kind that was loaded.
        Dim objInPayment As InPaymentPermit = Nothing
        Dim objNonPayment As InNonPaymentPermit = Nothing
        Dim objOutward As OutwardPermit = Nothing
        Dim objTranshipment As TranshipmentMovementPermit = Nothing
        Dim objCertificateOfOrigin As CertificateOfOriginApproval = Nothing
        Dim objErrorMessage As ErrorMessage = Nothing
        Dim objApprovalMessage As ApprovalMessage = Nothing
        Dim objRejectionMessage As RejectionMessage = Nothing
        Dim objFeeMessage As FeeMessage = Nothing
        Dim objInPaymentUpdate As InPaymentUpdatePermit = Nothing
        Dim objInNonPaymentUpdate As InNonPaymentUpdatePermit = Nothing
        Dim objOutwardUpdate As OutwardUpdatePermit = Nothing
        Dim objTranshipmentUpdate As TranshipmentMovementUpdatePermit = Nothing

        ' Messages are handled in collection order, and each one produces exactly one file.
        For Each objTradeNetMessage As TradeNetMessage In objTradeNetMessages
            ' A new builder is made per message, so each file holds a single complete
            ' TradenetResponse document.
            Dim sbResponse As New StringBuilder
            ' The routine pauses half a second before each message, so a batch of n messages takes
            ' at least n × 0.5 seconds. For example, 40 messages add 20 seconds on top of loading
            ' and file writes.
            System.Threading.Thread.Sleep(500)

            ' STATUS messages are split by DocumentStatus into STATUSA and STATUSR, which lets the
            ' Select Case below send approvals and rejections to different writers. A STATUS
            ' message with any other DocumentStatus keeps the code STATUS and matches no case.
            If objTradeNetMessage.MessageType = "STATUS" And objTradeNetMessage.DocumentStatus = "A" Then
                objTradeNetMessage.MessageType = "STATUSA"
            ElseIf objTradeNetMessage.MessageType = "STATUS" And objTradeNetMessage.DocumentStatus = "R" Then
                objTradeNetMessage.MessageType = "STATUSR"
            End If

            ' The dateTime attribute is read from the current clock as the year followed by
            ' zero-padded month, day, hour and minute. For example, month 7, day 5 at 09:04 ends
            ' in 07050904, so a four-digit year gives 12 characters. It has no seconds, unlike the
            ' 14-character yyyyMMddHHmmss dates in the body. The prefixes declared here are the
            ' ones the body fragments use.
            sbResponse.Append("<?xml version=""1.0"" encoding=""UTF-8""?>" & _
                                      "<TradenetResponse xmlns=""urn:crimsonlogic:tn:schema:xsd:TradenetDeclaration"" xmlns:cbc=""urn:crimsonlogic:tn:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:crimsonlogic:tn:schema:xsd:CommonAggregateComponents-2"" xmlns:inp=""urn:crimsonlogic:tn:schema:xsd:InNonPayment"" xmlns:ipt=""urn:crimsonlogic:tn:schema:xsd:InPayment"" xmlns:out=""urn:crimsonlogic:tn:schema:xsd:OutwardDeclaration"" xmlns:tnp=""urn:crimsonlogic:tn:schema:xsd:TranshipmentMovement"" xmlns:coo=""urn:crimsonlogic:tn:schema:xsd:CertificateOfOrigin"" dateTime=""" & Year(Date.Now) & Format(Month(Date.Now), "00") & Format(DateAndTime.Day(Date.Now), "00") & Format(Hour(Date.Now), "00") & Format(Minute(Date.Now), "00") & """ instanceIdentifier=""" & strContentID & """>")
            ' Header values are concatenated as given, and the same four values appear in every
            ' file of the batch.
            sbResponse.Append("<cbc:MessageVersion>" & strMessageVersion & "</cbc:MessageVersion>" & _
                                "<cbc:SenderID>" & strSenderID & "</cbc:SenderID>" & _
                                "<cbc:RecipientID>" & strRecipientID & "</cbc:RecipientID>" & _
                                "<cbc:TotalNumberOfDeclaration>" & intTotalNoOfDeclaration & "</cbc:TotalNumberOfDeclaration>")

            ' OutboundMessage always wraps the type-specific body. If no case matches, it is
            ' written empty and the file is still produced.
            sbResponse.Append("<OutboundMessage>")

            ' Trim removes surrounding spaces so that padded type codes still match the cases.
            Select Case Trim(objTradeNetMessage.MessageType)
                Case "IPTPMT"
                    'In Payment Permit

                    objInPayment = New InPaymentPermit
                    ' LoadRecord fills the permit object from the job number, CR number, user and
                    ' type code. The writers below read its InPayment, Permit and TradeNetMessage
                    ' members, so it must run first.
                    objInPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTPMT")
                    ' The fragment order is declaration, then permit section, then the original
                    ' received and submitted timestamps in yyyyMMddHHmmss form. The next three
                    ' permit cases repeat this layout with their own prefix and record member.
                    sbResponse.Append("<ipt:InPaymentPermit><ipt:Declaration>" & _
                                      ArchieveInPaymentXML.WriteArchieveInPayment(objInPayment.InPayment) & _
                                      "</ipt:Declaration>" & _
                                      PermitXML.WritePermitArchive(objInPayment.Permit, "") & _
                                      "<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objInPayment.InPayment.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objInPayment.InPayment.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>" & _
                                      "</ipt:InPaymentPermit>")

                Case "INPPMT"
                    'In Non-Payment Permit

                    objNonPayment = New InNonPaymentPermit
                    objNonPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPPMT")
                    sbResponse.Append("<inp:InNonPaymentPermit><inp:Declaration>" & _
                                      ArchieveInNonPaymentXML.WriteArchieveInNonPayment(objNonPayment.InNonPayment) & _
                                      "</inp:Declaration>" & _
                                      PermitXML.WritePermitArchive(objNonPayment.Permit, "") & _
                                      "<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objNonPayment.InNonPayment.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objNonPayment.InNonPayment.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>" & _
                                      "</inp:InNonPaymentPermit>")

                Case "OUTPMT"
                    'Outward Permit

                    objOutward = New OutwardPermit
                    objOutward.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTPMT")
                    sbResponse.Append("<out:OutwardPermit><out:Declaration>" & _
                                      ArchieveOutwardXML.WriteArchieveOutward(objOutward.Outward) & _
                                      "</out:Declaration>" & _
                                      PermitXML.WritePermitArchive(objOutward.Permit, "") & _
                                      "<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objOutward.Outward.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objOutward.Outward.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>" & _
                                      "</out:OutwardPermit>")

                Case "TNPPMT"

                    'Transhipment Movement Permit

                    objTranshipment = New TranshipmentMovementPermit
                    objTranshipment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPPMT")
                    sbResponse.Append("<tnp:TranshipmentMovementPermit><tnp:Declaration>" & _
                                      ArchieveTranshipmentMovementXML.WriteArchieveTranshipmentMovement(objTranshipment.TranshipmentMovement) & _
                                      "</tnp:Declaration>" & _
                                      PermitXML.WritePermitArchive(objTranshipment.Permit, "") & _
                                      "<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objTranshipment.TranshipmentMovement.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objTranshipment.TranshipmentMovement.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>" & _
                                      "</tnp:TranshipmentMovementPermit>")

                Case "COODCI"

                    'Certificate of Origin
                    objCertificateOfOrigin = New CertificateOfOriginApproval
                    objCertificateOfOrigin.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODCI")
                    ' This case differs from the permit cases in two ways. The application goes
                    ' under OriginalApplication, and WritePermitArchive receives the Header object
                    ' with COODCI as its second argument instead of Permit with an empty string.
                    sbResponse.Append("<coo:CertificateOfOriginApproval><coo:OriginalApplication>" & _
                                      ArchieveCertificateOfOriginXML.WriteArchieveCertificateOfOrigin(objCertificateOfOrigin.CertificateOfOrigin) & _
                                      "</coo:OriginalApplication>" & _
                                      PermitXML.WritePermitArchive(objCertificateOfOrigin.Header, "COODCI") & _
                                      "<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objCertificateOfOrigin.CertificateOfOrigin.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objCertificateOfOrigin.CertificateOfOrigin.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>" & _
                                      "</coo:CertificateOfOriginApproval>")

                Case "IPTUPT"
                    'Updates

                    objInPaymentUpdate = New InPaymentUpdatePermit
                    objInPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPT")

                    ' Three layouts are chosen by UpdateIndicatorCode. CNL appends only the output
                    ' of WriteInPaymentUpdate, with no wrapper, permit or original dates added
                    ' here. FRF, PRG or PRS add the update details and a refund-only section in
                    ' place of the full declaration. Any other code adds the update details and
                    ' the full declaration.
                    If objInPaymentUpdate.UpdateInPayment.UpdateIndicatorCode = "CNL" Then
                        ' Parties(0) takes the first party, so the loaded InPayment must hold at
                        ' least one party here and in the refund-only branch.
                        sbResponse.Append(InPaymentUpdateXML.WriteInPaymentUpdate(objInPaymentUpdate.UpdateInPayment, objInPaymentUpdate.InPayment.Header, objInPaymentUpdate.InPayment.Parties(0)))
                    ElseIf objInPaymentUpdate.UpdateInPayment.UpdateIndicatorCode = "FRF" Or objInPaymentUpdate.UpdateInPayment.UpdateIndicatorCode = "PRG" Or objInPaymentUpdate.UpdateInPayment.UpdateIndicatorCode = "PRS" Then
                        sbResponse.Append("<ipt:InPaymentUpdatePermit>")
                        sbResponse.Append(UpdateXML.WriteUpdate(objInPaymentUpdate.UpdateInPayment))
                        ' The refund-only section is built from the header, first party,
                        ' supporting document references, items and summary rather than from the
                        ' whole declaration.
                        sbResponse.Append(RefundOnlyXML.WriteRefundOnly(objInPaymentUpdate.InPayment.Header, objInPaymentUpdate.InPayment.Parties(0), objInPaymentUpdate.InPayment.SupportingDocRefs, objInPaymentUpdate.InPayment.Items, objInPaymentUpdate.InPayment.Summary))
                        sbResponse.Append(PermitXML.WritePermitArchive(objInPaymentUpdate.Permit, ""))
                        sbResponse.Append("<cac:OriginalDateDetails>" & _
                                          "<cbc:DateReceived>" & Format(objInPaymentUpdate.InPayment.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                          "<cbc:DateSubmitted>" & Format(objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                          "</cac:OriginalDateDetails>")
                        sbResponse.Append("</ipt:InPaymentUpdatePermit>")
                    Else
                        ' This fallback covers every other indicator code, including an empty one,
                        ' and uses the same layout as the INPUPT, OUTUPT and TNPUPT cases below.
                        sbResponse.Append("<ipt:InPaymentUpdatePermit>")
                        sbResponse.Append(UpdateXML.WriteUpdate(objInPaymentUpdate.UpdateInPayment))
                        sbResponse.Append("<ipt:Declaration>")
                        sbResponse.Append(ArchieveInPaymentXML.WriteArchieveInPayment(objInPaymentUpdate.InPayment))
                        sbResponse.Append("</ipt:Declaration>")
                        sbResponse.Append(PermitXML.WritePermitArchive(objInPaymentUpdate.Permit, ""))
                        sbResponse.Append("<cac:OriginalDateDetails>" & _
                                          "<cbc:DateReceived>" & Format(objInPaymentUpdate.InPayment.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                          "<cbc:DateSubmitted>" & Format(objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                          "</cac:OriginalDateDetails>")
                        sbResponse.Append("</ipt:InPaymentUpdatePermit>")
                    End If

                Case "INPUPT"
                    'Updates
                    objInNonPaymentUpdate = New InNonPaymentUpdatePermit
                    ' Each update case follows one order: update details, declaration, permit,
                    ' then original dates. The dates come from the loaded declaration's
                    ' TradeNetMessage, not from the update record.
                    objInNonPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPT")

                    sbResponse.Append("<inp:InNonPaymentUpdatePermit>")
                    sbResponse.Append(UpdateXML.WriteUpdate(objInNonPaymentUpdate.UpdateInNonPayment))
                    sbResponse.Append("<inp:Declaration>")
                    sbResponse.Append(ArchieveInNonPaymentXML.WriteArchieveInNonPayment(objInNonPaymentUpdate.InNonPayment))
                    sbResponse.Append("</inp:Declaration>")
                    sbResponse.Append(PermitXML.WritePermitArchive(objInNonPaymentUpdate.Permit, ""))
                    sbResponse.Append("<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>")
                    sbResponse.Append("</inp:InNonPaymentUpdatePermit>")

                Case "OUTUPT"
                    'Updates

                    objOutwardUpdate = New OutwardUpdatePermit
                    objOutwardUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPT")

                    sbResponse.Append("<out:OutwardUpdatePermit>")
                    sbResponse.Append(UpdateXML.WriteUpdate(objOutwardUpdate.UpdateOutward))
                    sbResponse.Append("<out:Declaration>")
                    sbResponse.Append(ArchieveOutwardXML.WriteArchieveOutward(objOutwardUpdate.Outward))
                    sbResponse.Append("</out:Declaration>")
                    sbResponse.Append(PermitXML.WritePermitArchive(objOutwardUpdate.Permit, ""))

                    sbResponse.Append("<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objOutwardUpdate.Outward.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objOutwardUpdate.Outward.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>")

                    sbResponse.Append("</out:OutwardUpdatePermit>")

                Case "TNPUPT"
                    'Updates

                    objTranshipmentUpdate = New TranshipmentMovementUpdatePermit
                    objTranshipmentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPT")

                    ' The wrapper element here is named TranshipmentUpdatePermit.
                    sbResponse.Append("<tnp:TranshipmentUpdatePermit>")
                    sbResponse.Append(UpdateXML.WriteUpdate(objTranshipmentUpdate.UpdateTranshipmentMovement))
                    sbResponse.Append("<tnp:Declaration>")
                    sbResponse.Append(ArchieveTranshipmentMovementXML.WriteArchieveTranshipmentMovement(objTranshipmentUpdate.TranshipmentMovement))
                    sbResponse.Append("</tnp:Declaration>")
                    sbResponse.Append(PermitXML.WritePermitArchive(objTranshipmentUpdate.Permit, ""))


                    sbResponse.Append("<cac:OriginalDateDetails>" & _
                                      "<cbc:DateReceived>" & Format(objTranshipmentUpdate.TranshipmentMovement.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>" & _
                                      "<cbc:DateSubmitted>" & Format(objTranshipmentUpdate.TranshipmentMovement.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>" & _
                                      "</cac:OriginalDateDetails>")

                    sbResponse.Append("</tnp:TranshipmentUpdatePermit>")

                Case "ERRORM"
                    'Error Message
                    objErrorMessage = New ErrorMessage
                    ' The error, approval, rejection and fee cases pass the whole loaded object to
                    ' a single writer that returns the complete fragment.
                    objErrorMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "ERRORM")
                    sbResponse.Append(ArchieveErrorMessageXML.WriteArchieveErrorMessageXML(objErrorMessage))
                Case "STATUSA"
                    'Approval Message
                    objApprovalMessage = New ApprovalMessage
                    ' LoadRecord receives the plain STATUS code with A as a separate status
                    ' argument, not the STATUSA code set at the top of the loop.
                    objApprovalMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS", "A")
                    sbResponse.Append(ArchieveApprovalMessageXML.WriteArchieveApprovalMessageXML(objApprovalMessage))
                Case "STATUSR"
                    'Rejection Message
                    objRejectionMessage = New RejectionMessage
                    ' Rejections are loaded the same way, with R as the status argument.
                    objRejectionMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS", "R")
                    sbResponse.Append(ArchieveRejectionMessageXML.WriteArchieveRejectionMessageXML(objRejectionMessage))
                Case "FEEMSG"
                    objFeeMessage = New FeeMessage
                    ' FeeMessage.LoadRecord takes no type code, unlike the other cases.
                    objFeeMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID)
                    sbResponse.Append(ArchieveFeeMessageXML.WriteArchieveFeeMessageXML(objFeeMessage))

            End Select


            ' This closes the two elements opened before the Select Case, so every file ends
            ' well-formed at the outer level whichever case ran.
            sbResponse.Append("</OutboundMessage></TradenetResponse>")


            ' The check runs on every iteration. CreateDirectory also creates any missing parent
            ' folders.
            If Not Directory.Exists(strFilePath) Then
                Directory.CreateDirectory(strFilePath)
            End If
            ' The file name is the trimmed job number plus .xml. Two messages in one batch with
            ' the same job number therefore write to the same path, and the later one replaces the
            ' earlier. StreamWriter encodes UTF-8 by default, which matches the encoding declared
            ' in the XML prolog.
            Dim sw As New StreamWriter(strFilePath & "\" & Trim(objTradeNetMessage.JobNumber) & ".xml")
            sw.Write(sbResponse.ToString)
            ' Dispose flushes and closes the file before the progress step, so each step follows a
            ' finished write.
            sw.Dispose()
            ' There is one step per message, including messages whose type matched no case, so a
            ' bar whose maximum is the message count ends full.
            objProgressbar.PerformStep()
        Next

        ' Because each matching iteration replaced these variables, they hold only the last record
        ' of each kind. Clearing them drops those final references before the routine returns.
        If Not objInPayment Is Nothing Then
            objInPayment = Nothing
        End If

        If Not objNonPayment Is Nothing Then
            objNonPayment = Nothing
        End If

        If Not objOutward Is Nothing Then
            objOutward = Nothing
        End If

        If Not objTranshipment Is Nothing Then
            objTranshipment = Nothing
        End If

        If Not objCertificateOfOrigin Is Nothing Then
            objCertificateOfOrigin = Nothing
        End If

        If Not objInPaymentUpdate Is Nothing Then
            objInPaymentUpdate = Nothing
        End If

        If Not objInNonPaymentUpdate Is Nothing Then
            objInNonPaymentUpdate = Nothing
        End If

        If Not objOutwardUpdate Is Nothing Then
            objOutwardUpdate = Nothing
        End If

        If Not objTranshipmentUpdate Is Nothing Then
            objTranshipmentUpdate = Nothing
        End If

        If Not objErrorMessage Is Nothing Then
            objErrorMessage = Nothing
        End If

        If Not objApprovalMessage Is Nothing Then
            objApprovalMessage = Nothing
        End If

        If Not objRejectionMessage Is Nothing Then
            objRejectionMessage = Nothing
        End If

        If Not objFeeMessage Is Nothing Then
            objFeeMessage = Nothing
        End If



    End Sub


End Class
