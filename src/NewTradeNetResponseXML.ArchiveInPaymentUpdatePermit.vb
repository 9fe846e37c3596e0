Imports CalnoRix.Utilities
Imports System.Xml

Partial Public Class NewTradeNetResponseXML
#Region "IPT : In Payment Response Update Permit"
    ''' <summary>
    ''' Reads one customs response for an in-payment update permit into objInPaymentUpdatePermit,
    ''' saves it, then reloads and updates the matching IPTUPT message and header records and writes
    ''' an audit-trail entry. xmlBase2 holds the top-level nodes of the response, and each one is
    ''' dispatched on its qualified name, prefix included, so "cac:Update" and "ipt:Declaration"
    ''' only match with exactly those prefixes. Nothing is saved until every node has been read, so
    ''' a conversion error anywhere in the parse (CInt, CDbl, CBool, Substring or a DateTime
    ''' constructor on malformed text) raises before any record is written. The object is passed
    ''' ByRef because the Update branch replaces its UpdateInPayment member with a new instance. The
    ''' returned message is the reloaded record, not the one held inside the permit object.
    ''' </summary>
    Private Shared Function saveArchiveInPaymentUpdatePermit _
                                    (ByRef objInPaymentUpdatePermit As TradEPermit.UC.InPaymentUpdatePermit, _
                                    ByVal strUserID As String, ByVal strJobNumber As String, _
                                    ByVal strCRNumber As String, _
                                    ByVal strRecipientID As String, _
                                    ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        ' Index of the item being filled in InPayment.Items while an ipt:Item node is read, and
        ' the source of its default SequenceNumber, which is this value plus one. The
        ' ipt:Transport branch uses the same counter as its Transports index. The declaration,
        ' refund-only and permit branches each set it back to 0 when they finish, so the next
        ' top-level block begins with it at 0.
        Dim intItemCount As Integer = 0
        ' Index into InPayment.Items for cac:RefundItem nodes inside a refund-only block. It
        ' advances only when a refund item is accepted, so the limit of 50 counts stored refund
        ' items. It returns to 0 when the refund-only block ends.
        Dim intRefundItemCount As Integer = 0
        ' Index of the transport-equipment record being filled inside ipt:Cargo. It advances once
        ' per cac:TransportEquipment block and gates field writes at 99. The cargo, refund-only
        ' and permit branches set it back to 0 when they end.
        Dim intCargoTransportEquipmentCount As Integer = 0
        ' Shared by two lists. Header remarks use it as their index, numbered afresh within each
        ' cac:Remarks block. Refund approval conditions under cac:Permit use it as their index as
        ' well, and are capped at 20. Nothing in the permit branch resets it.
        Dim intTariffCount As Integer = 0
        ' Per-item index of CASC products. The limit test accepts five products per item. The
        ' counter is zeroed after each accepted ipt:Item, so the next item's products start again
        ' at index 0 and sequence 1.
        Dim intCASCProductCount As Integer = 0
        ' Per-item index of shipping-mark records. The limit of 31 is tested once at the start of
        ' each cac:ShippingMarksInformation block, not once per mark. The counter advances once
        ' for each cbc:ShippingMarks element read.
        Dim intShippingMarkCount As Integer = 0
        ' Index of the next description record in the current item's ItemDescriptions. It advances
        ' once per cbc:GoodsDescription element. It is zeroed after each accepted item and again
        ' when a declaration ends.
        Dim intItemDescriptionCount As Integer = 0
        ' This counter starts at 1 while the licence cap below is 5. At most four licences are
        ' kept, numbered 2 to 5, because SequenceNumber is the counter plus one.
        Dim intLicenceCount As Integer = 1
        ' Supporting-document counter shared by the declaration and refund-only branches. No
        ' statement in this method sets it back to 0, so the cap of ten references applies to the
        ' whole response rather than to each block.
        Dim intSupportingDocRefCount As Integer = 0
        ' Invoice index and sequence source within one declaration. Only the first 20 cac:Invoice
        ' nodes are accepted. The counter is zeroed when the ipt:Declaration branch finishes, so a
        ' later declaration counts from 0 again.
        Dim intInvoiceCount As Integer = 0
        Dim inttransportEqipment As Integer = 0
        ' Index of CA approval conditions under cac:Permit, capped at 20. It is zeroed when each
        ' permit block ends, so a later permit block starts indexing from 0.
        Dim intHeaderRemarkCount As Integer = 0
        ' Index of the procedure-code record being filled in the current ipt:Header. It advances
        ' once per cac:CustomsProcedureCodeInformation block after that block's children are read,
        ' even when the block holds no cbc:CustomsProcedureCode child.
        Dim intCustomsProcedureCodCount As Integer = 0
        ' Index of the processing-code record within the current procedure-code block. It advances
        ' once per cac:CPCProcessingCode and restarts at 0 for every new procedure-code block, so
        ' processing-code numbering is local to its parent.
        Dim intCustomsProcessingCodCount As Integer = 0
        ' Counts the amendment reasons accepted in the current cac:Amendment. It serves as the
        ' list index and, plus one, as the SequenceNumber. It is also what the limit of four is
        ' tested against.
        Dim intAmendmentReasonsCount As Integer = 0
        ' Counts the extension reasons accepted in the current cac:Amendment. Like the
        ' amendment-reason counter, it gives the list index and the SequenceNumber less one, and
        ' it is restarted when the amendment node ends.
        Dim intExtesionReasonsCount As Integer = 0
        ' Index of additional CASC identifications within the current CASC product, capped at 50
        ' per product. It is restarted when each product ends and again when each item ends.
        Dim intCASCProductAdditionalCount As Integer = 0
        ' Index of summary-code records within the current cac:Amendment. It advances once per
        ' cbc:UpdateSummaryCode and returns to 0 when the amendment node is finished.
        Dim inCodeCount As Integer = 0
        ' Both stay at the default DateTime when the response has no cac:OriginalDateDetails node.
        ' The save step tests dtmSubmit for that case but uses dtmReceive as it stands.
        Dim dtmSubmit, dtmReceive As DateTime
        ' Audit-trail writer. It is created only after every record has been saved, and it is used
        ' for a single entry.
        Dim objReports As CalnoRix.Reports.Reports
        ' Header record that is loaded by the job, CR and user keys under type IPTUPT and saved
        ' again after the message record is updated.
        Dim objHeader As TradEPermit.UC.Header
        ' Party being assembled in the ipt:Party branch. Each party element assigns a fresh
        ' instance, fills it from its children and then appends it to InPayment.Parties. The
        ' variable is reused for the next party element.
        Dim objParty As TradEPermit.UC.Party
        ' Message record loaded from storage by the job, CR and user keys once the permit has been
        ' saved. It receives the dates and the received status and is the method's return value.
        Dim objResultTradeNetMessage As TradEPermit.UC.TradeNetMessage

        ' Child lists include text, comment and whitespace nodes. Their names start with "#", so
        ' no case matches them and they are passed over throughout the parse.
        For Each element As XmlNode In xmlBase2
            ' Children of the current top-level node. Every top-level branch walks this list, so
            ' at the next level only direct children of cac:Update, ipt:Declaration,
            ' cac:RefundOnly, cac:OriginalDateDetails or cac:Permit are dispatched.
            Dim xmlname2 As XmlNodeList = element.ChildNodes
            Dim objValue As String
            ' Nodes with an empty name are skipped before dispatch. Every branch below compares
            ' the trimmed qualified name.
            If element.Name.Length > 0 Then
                objValue = Trim(element.Name)
                ' A top-level node whose name matches none of the cases below is passed over. Its
                ' children are never visited and it changes no state.
                Select Case Trim(element.Name)
                    Case "cac:Update"
                        ' Each cac:Update node replaces UpdateInPayment with a fresh object, so a
                        ' second cac:Update discards everything read from the first. A cac:Permit
                        ' node that comes before this one loses the UpdatePermitNumber it copied
                        ' in, because that value lived on the replaced object.
                        objInPaymentUpdatePermit.UpdateInPayment = New TradEPermit.UC.Update(strJobNumber, strCRNumber, strUserID, False)
                        ' The children of cac:Update are handled in document order. A repeated
                        ' single-value element such as cbc:UpdatePermit or cbc:CertificateNumber
                        ' therefore overwrites the value read before it.
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' The indicator is stored as trimmed text. Nothing here checks it
                                ' against a list of allowed codes.
                                Case "cbc:UpdateIndicatorCode" : objInPaymentUpdatePermit.UpdateInPayment.UpdateIndicatorCode = Trim(element1.InnerText)
                                ' CInt throws InvalidCastException on empty or non-numeric text.
                                ' Fractional text is rounded to the nearest even integer, so "2.5"
                                ' becomes 2 and "3.5" becomes 4.
                                Case "cbc:UpdateRequestNumber" : objInPaymentUpdatePermit.UpdateInPayment.UpdateRequestNumber = CInt(Trim(element1.InnerText))
                                ' This writes the same UpdatePermitNumber field that a cac:Permit
                                ' node also copies into. Within one UpdateInPayment instance,
                                ' whichever of the two is read later keeps its value.
                                Case "cbc:UpdatePermit" : objInPaymentUpdatePermit.UpdateInPayment.UpdatePermitNumber = Trim(element1.InnerText)
                                ' The certificate and replacement numbers are copied as trimmed
                                ' text. When an element is absent, the field keeps whatever the
                                ' Update constructor gave it.
                                Case "cbc:CertificateNumber" : objInPaymentUpdatePermit.UpdateInPayment.CertificateNumber = Trim(element1.InnerText)
                                Case "cbc:ReplacementPermitNumber" : objInPaymentUpdatePermit.UpdateInPayment.ReplacementPermitNumber = Trim(element1.InnerText)
                                ' Refund fields are set on the Refund member of the
                                ' UpdateInPayment created at the top of this case. A second
                                ' cac:Refund in the same update writes into the same member,
                                ' overwriting its single values and filling any reason slots that
                                ' are still empty.
                                Case "cac:Refund"
                                    ' The refund record is keyed with the job, CR and user values
                                    ' before its children are read, whether or not any refund
                                    ' fields follow.
                                    objInPaymentUpdatePermit.UpdateInPayment.Refund.JobNumber = strJobNumber
                                    objInPaymentUpdatePermit.UpdateInPayment.Refund.CRNumber = strCRNumber
                                    objInPaymentUpdatePermit.UpdateInPayment.Refund.UserID = strUserID
                                    ' For Each over an XmlNode enumerates that node's child nodes,
                                    ' the same nodes ChildNodes would return. Only
                                    ' cbc:RefundReferenceNumber, cbc:ReasonCode and cbc:Reason are
                                    ' acted on.
                                    For Each element2 As XmlNode In element1
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' A repeated cbc:RefundReferenceNumber overwrites the
                                            ' earlier value.
                                            Case "cbc:RefundReferenceNumber" : objInPaymentUpdatePermit.UpdateInPayment.Refund.RefundReferenceNumber = Trim(element2.InnerText)
                                            ' The code must be non-empty for later cbc:Reason
                                            ' elements to be kept. An empty code element stores an
                                            ' empty string, and VB treats an unset Nothing string
                                            ' as equal to one, so neither case lets reasons
                                            ' through.
                                            Case "cbc:ReasonCode" : objInPaymentUpdatePermit.UpdateInPayment.Refund.ReasonCode = Trim(element2.InnerText)
                                            Case "cbc:Reason"
                                                ' A reason is accepted only after a reason code has
                                                ' been read. cbc:ReasonCode must therefore come
                                                ' before the cbc:Reason elements in document order,
                                                ' or the reasons are silently dropped.
                                                If objInPaymentUpdatePermit.UpdateInPayment.Refund.ReasonCode <> "" Then
                                                    ' Reasons fill the first empty slot of Reason1 to
                                                    ' Reason4. A fifth reason finds no empty slot and is
                                                    ' discarded.
                                                    If Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason1) = 0 Then
                                                        ' Len returns 0 for a Nothing string, so a reason
                                                        ' slot that was never written counts as empty just
                                                        ' like one holding an empty string.
                                                        objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason1 = Trim(element2.InnerText)
                                                    ElseIf Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason2) = 0 Then
                                                        ' For example, with ReasonCode set and reasons "A",
                                                        ' "B" and "C" in that order, Reason1 becomes "A",
                                                        ' Reason2 "B" and Reason3 "C", and Reason4 stays as
                                                        ' it was.
                                                        objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason2 = Trim(element2.InnerText)
                                                    ElseIf Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason3) = 0 Then
                                                        objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason3 = Trim(element2.InnerText)
                                                    ElseIf Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason4) = 0 Then
                                                        objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason4 = Trim(element2.InnerText)
                                                    End If
                                                End If
                                        End Select
                                    Next
                                ' The amendment lives on the UpdateInPayment built by the
                                ' enclosing cac:Update. Its keys are stamped even when the
                                ' amendment node has no children.
                                Case "cac:Amendment"
                                    ' The amendment is keyed the same way before its fields and
                                    ' reason lists are filled.
                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.JobNumber = strJobNumber
                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.CRNumber = strCRNumber
                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.UserID = strUserID
                                    ' Each child is dispatched by name. The amended-field count,
                                    ' summary-code blocks, the extension flag and both reason
                                    ' lists are handled here, and any other child is ignored.
                                    For Each element2 As XmlNode In element1
                                        ' Grandchildren of the amendment. Only the
                                        ' cac:SCUpdateInformation case reads this list.
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' The amended-field count passes through CInt, so
                                            ' empty or non-numeric text throws here.
                                            Case "cbc:NumberOfAmendedFields" : objInPaymentUpdatePermit.UpdateInPayment.Amendment.NumberOfAmendedFields = CInt(Trim(element2.InnerText))
                                            ' Only cbc:UpdateSummaryCode children are read. Each
                                            ' one becomes its own record, so one
                                            ' cac:SCUpdateInformation block can yield several
                                            ' summary-code records.
                                            Case "cac:SCUpdateInformation"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:UpdateSummaryCode"
                                                            ' One summary-code record is added for each
                                                            ' cbc:UpdateSummaryCode. The index assumes the list
                                                            ' was empty when this amendment began, and sequence
                                                            ' numbers are 1-based.
                                                            objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations.Add(New TradEPermit.UC.UpdatePermitSCInformation)
                                                            objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(inCodeCount).JobNumber = strJobNumber
                                                            objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(inCodeCount).CRNumber = strCRNumber
                                                            objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(inCodeCount).UserID = strUserID
                                                            objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(inCodeCount).SequenceNumber = inCodeCount + 1
                                                            ' UpdateSummaryCode1 holds the trimmed element text,
                                                            ' and UpdateType comes from the attribute tested
                                                            ' next. A summary code without a qualifying
                                                            ' attribute leaves UpdateType unset.
                                                            objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(inCodeCount).UpdateSummaryCode1 = Trim(element3.InnerText)
                                                            ' The type is taken only from the first attribute.
                                                            ' If "type" appears in any other position it is
                                                            ' ignored.
                                                            If element3.Attributes.Count > 0 Then
                                                                ' The attribute name is compared in full, prefix
                                                                ' included. An attribute named with a namespace
                                                                ' prefix in front of type would therefore not match.
                                                                If element3.Attributes(0).Name = "type" Then
                                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(inCodeCount).UpdateType = Trim(element3.Attributes(0).Value)
                                                                End If
                                                            End If
                                                            ' The counter advances once the record is complete.
                                                            ' For example, two summary codes in one amendment
                                                            ' land at indexes 0 and 1 with sequence numbers 1
                                                            ' and 2.
                                                            inCodeCount = inCodeCount + 1
                                                    End Select
                                                Next
                                            Case "cbc:PermitValidityExtensionIndicator"
                                                ' Y, T or TRUE in any case set the flag, and N, F or
                                                ' FALSE clear it. Any other value, including an
                                                ' empty element, leaves the flag as it was.
                                                If Trim(element2.InnerText).ToUpper = "Y" Or _
                                                    Trim(element2.InnerText).ToUpper = "T" Or _
                                                    Trim(element2.InnerText).ToUpper = "TRUE" Then
                                                    ' Comparison is made on the upper-cased trimmed
                                                    ' text, so "yes" in lower case does not match
                                                    ' because only "Y", "T" and "TRUE" are listed.
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.PermitValidityExtensionIndicator = True
                                                ElseIf Trim(element2.InnerText).ToUpper = "N" Or _
                                                    Trim(element2.InnerText).ToUpper = "F" Or _
                                                    Trim(element2.InnerText).ToUpper = "FALSE" Then
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.PermitValidityExtensionIndicator = False
                                                End If
                                            Case "cbc:ExtensionReason"
                                                ' At most four extension reasons are kept per
                                                ' amendment, with qualifier "EXT" and sequence
                                                ' numbers 1 to 4. A fifth is dropped.
                                                If intExtesionReasonsCount < 4 Then
                                                    ' For example, two cbc:ExtensionReason elements "X"
                                                    ' then "Y" become records with sequence 1 holding
                                                    ' "X" and sequence 2 holding "Y", both with
                                                    ' qualifier EXT.
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).JobNumber = strJobNumber
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).CRNumber = strCRNumber
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).UserID = strUserID
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).SequenceNumber = intExtesionReasonsCount + 1
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).Qualifier = "EXT"
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).Reason = Trim(element2.InnerText)
                                                    ' The counter advances only when a reason was
                                                    ' accepted, so the limit test counts stored
                                                    ' extension reasons and not elements seen.
                                                    intExtesionReasonsCount = intExtesionReasonsCount + 1
                                                End If
                                            Case "cbc:AmendmentReason"
                                                ' Amendment reasons follow the same four-entry
                                                ' limit, with qualifier "AME".
                                                If intAmendmentReasonsCount < 4 Then
                                                    ' For example, five cbc:AmendmentReason elements
                                                    ' keep the first four with sequence numbers 1 to 4
                                                    ' and qualifier AME. The fifth fails the limit test
                                                    ' and adds nothing.
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).JobNumber = strJobNumber
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).CRNumber = strCRNumber
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).UserID = strUserID
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).SequenceNumber = intAmendmentReasonsCount + 1
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).Qualifier = "AME"
                                                    objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).Reason = Trim(element2.InnerText)
                                                    ' The counter advances only for an accepted reason.
                                                    ' Skipped reasons do not move it, so the fifth and
                                                    ' any later ones are all refused.
                                                    intAmendmentReasonsCount = intAmendmentReasonsCount + 1
                                                End If
                                        End Select
                                    Next
                                    ' The reason and summary-code counters restart for the next
                                    ' cac:Amendment node.
                                    intExtesionReasonsCount = 0
                                    intAmendmentReasonsCount = 0
                                    inCodeCount = 0
                            End Select
                        Next
                    ' Declaration children are dispatched by qualified name. The header, cargo,
                    ' transport, party and summary sections fill single objects or their own
                    ' lists. Licences, supporting documents, invoices and items each add one
                    ' record per node, subject to their caps.
                    Case "ipt:Declaration"
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' Header fields are single values, so a repeated element
                                ' overwrites the earlier one. Remarks, additional recipients and
                                ' procedure codes are the exceptions, because they accumulate
                                ' records or fill slots.
                                Case "ipt:Header"
                                    For Each element2 As XmlNode In xmlname
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        ' This runs for every child of ipt:Header, before the
                                        ' child's own case is handled. DeclarantID therefore
                                        ' always ends up as strRecipientID, and the
                                        ' IssuingAuthorityID test below can only succeed when
                                        ' strRecipientID is empty.
                                        objInPaymentUpdatePermit.InPayment.Header.DeclarantID = strRecipientID
                                        Select Case Trim(element2.Name)
                                            ' The reference is copied as trimmed text. A
                                            ' cac:RefundOnly block later in the same response
                                            ' writes to the same Header and replaces it.
                                            Case "cbc:MessageReference" : objInPaymentUpdatePermit.InPayment.Header.MessageReference = Trim(element2.InnerText)
                                            ' The unique reference number's ID, date and sequence
                                            ' are stored as text without parsing. UCRDate
                                            ' therefore keeps whatever format the message uses and
                                            ' never throws here.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:ID" : objInPaymentUpdatePermit.InPayment.Header.UCRID = Trim(element3.InnerText)
                                                        Case "cbc:Date" : objInPaymentUpdatePermit.InPayment.Header.UCRDate = Trim(element3.InnerText)
                                                        Case "cbc:SequenceNumeric" : objInPaymentUpdatePermit.InPayment.Header.UCRSequence = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                            Case "cbc:IssuingAuthorityID"
                                                ' DeclarantID is set from strRecipientID just before
                                                ' this test, so the issuing authority is recorded
                                                ' only when the recipient passed in was empty.
                                                If Len(objInPaymentUpdatePermit.InPayment.Header.DeclarantID) <= 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.IssuingAuthorityID = Trim(element2.InnerText)
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The reference text becomes the message type on
                                                ' both the declaration's message record and its
                                                ' header, so the two always match after parsing.
                                                objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageType = Trim(element2.InnerText)
                                                objInPaymentUpdatePermit.InPayment.Header.MessageType = Trim(element2.InnerText)
                                            ' DeclarationType also gates cbc:ApplicationType
                                            ' further down. Once it holds text, no application
                                            ' type is stored.
                                            Case "cbc:DeclarationType" : objInPaymentUpdatePermit.InPayment.Header.DeclarationType = Trim(element2.InnerText)
                                            ' ApplicationType is kept only while DeclarationType
                                            ' is still empty. Element order matters: if
                                            ' cbc:DeclarationType comes first, a later
                                            ' cbc:ApplicationType is ignored.
                                            Case "cbc:ApplicationType" : If Len(objInPaymentUpdatePermit.InPayment.Header.DeclarationType) <= 0 Then objInPaymentUpdatePermit.InPayment.Header.ApplicationType = Trim(element2.InnerText)
                                            Case "cbc:DeclarationIndicator"
                                                ' CBool on a string accepts "True" or "False" in any
                                                ' letter case, or a number, where zero is False and
                                                ' anything else is True. Text such as "Y" or an
                                                ' empty element throws InvalidCastException.
                                                objInPaymentUpdatePermit.InPayment.Header.DeclarationIndicator = CBool(Trim(element2.InnerText))
                                            Case "cbc:PreviousPermitNumber" : objInPaymentUpdatePermit.InPayment.Header.PreviousPermitNumber = Trim(element2.InnerText)
                                            ' Each cbc:FreeText child becomes its own remarks
                                            ' record. Any other child of cac:Remarks is ignored.
                                            Case "cac:Remarks"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:FreeText"
                                                            ' One remarks record is added for each cbc:FreeText,
                                                            ' numbered from 1 within this remarks block.
                                                            objInPaymentUpdatePermit.InPayment.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks)
                                                            ' For example, a remarks block holding FreeText "A"
                                                            ' then "B" yields records with sequence 1 "A" and
                                                            ' sequence 2 "B", both keyed with the job, CR and
                                                            ' user values.
                                                            objInPaymentUpdatePermit.InPayment.HeaderRemarks(intTariffCount).JobNumber = strJobNumber
                                                            objInPaymentUpdatePermit.InPayment.HeaderRemarks(intTariffCount).CRNumber = strCRNumber
                                                            objInPaymentUpdatePermit.InPayment.HeaderRemarks(intTariffCount).UserID = strUserID
                                                            objInPaymentUpdatePermit.InPayment.HeaderRemarks(intTariffCount).Remarks = Trim(element3.InnerText)
                                                            objInPaymentUpdatePermit.InPayment.HeaderRemarks(intTariffCount).SequenceNumber = intTariffCount + 1
                                                            ' The counter advances once per FreeText, so
                                                            ' sequence numbers follow document order within the
                                                            ' block.
                                                            intTariffCount = intTariffCount + 1
                                                    End Select
                                                Next
                                                ' intTariffCount is reset here because the refund
                                                ' approval conditions under cac:Permit use the same
                                                ' counter for their index and sequence number.
                                                intTariffCount = 0
                                            Case "AdditionalRecipientID"
                                                ' Up to three additional recipients fill the first
                                                ' empty slot in order. Any more are discarded.
                                                If Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1 = Trim(element2.InnerText)
                                                ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2 = Trim(element2.InnerText)
                                                ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3 = Trim(element2.InnerText)
                                                End If
                                            ' The code is stored as trimmed text, and a repeated
                                            ' element overwrites it.
                                            Case "cbc:BankerGuaranteeCode" : objInPaymentUpdatePermit.InPayment.Header.BankerGuaranteeCode = Trim(element2.InnerText)
                                            ' The text must be at least 14 characters in the form
                                            ' yyyyMMddHHmmss: characters 0-3 year, 4-5 month, 6-7
                                            ' day, 8-9 hour, 10-11 minute and 12-13 second.
                                            ' Anything beyond 14 characters is ignored. Shorter
                                            ' text throws ArgumentOutOfRangeException from
                                            ' Substring, and an out-of-range part such as month 13
                                            ' throws from the DateTime constructor. The result is
                                            ' tagged as local time.
                                            Case "cbc:SubmissionDatetime" : objInPaymentUpdatePermit.InPayment.Header.SubmissionDatetime = New DateTime(CInt(Trim(element2.InnerText).Substring(0, 4)), CInt(Trim(element2.InnerText).Substring(4, 2)), CInt(Trim(element2.InnerText).Substring(6, 2)), CInt(Trim(element2.InnerText).Substring(8, 2)), CInt(Trim(element2.InnerText).Substring(10, 2)), CInt(Trim(element2.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                            Case "cac:CustomsProcedureCodeInformation"
                                                ' One procedure-code record is added per block
                                                ' before its children are read. The indexed writes
                                                ' below therefore always have a target, even when
                                                ' the block has no cbc:CustomsProcedureCode child.
                                                objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode)
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        ' The keys and SequenceNumber are written only when
                                                        ' this child is read. A block without
                                                        ' cbc:CustomsProcedureCode therefore leaves its
                                                        ' record without keys or a sequence number.
                                                        Case "cbc:CustomsProcedureCode"
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).JobNumber = strJobNumber
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).CRNumber = strCRNumber
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).UserID = strUserID
                                                            ' For example, the second procedure-code block in a
                                                            ' header is at index 1 and gets SequenceNumber 2.
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).SequenceNumber = intCustomsProcedureCodCount + 1
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).CustomsProcedureCode = Trim(element3.InnerText)
                                                        ' Each cac:CPCProcessingCode adds one
                                                        ' processing-code record under the procedure-code
                                                        ' record at the current index. The record is keyed
                                                        ' before its three code children are read.
                                                        Case "cac:CPCProcessingCode"
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode)
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).JobNumber = strJobNumber
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).CRNumber = strCRNumber
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).UserID = strUserID
                                                            ' Each processing code takes the SequenceNumber of
                                                            ' its parent procedure code. That number is set only
                                                            ' when cbc:CustomsProcedureCode is read, so a
                                                            ' cac:CPCProcessingCode that comes before it in the
                                                            ' same block copies the parent's unset value.
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).SequenceNumber = objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).SequenceNumber
                                                            ' For example, the third processing code in a block
                                                            ' gets AdditionalSequenceNumber 3 while sharing its
                                                            ' parent's SequenceNumber. The pair of numbers
                                                            ' identifies it within the header.
                                                            objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).AdditionalSequenceNumber = intCustomsProcessingCodCount + 1
                                                            ' The three processing codes are matched by name
                                                            ' among the block's children. A code that is absent
                                                            ' stays unset, and a repeated one overwrites the
                                                            ' earlier value.
                                                            For Each element4 As XmlNode In element3
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:ProcessingCodeOne"
                                                                        objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).ProcessingCodeOne = Trim(element4.InnerText)
                                                                    Case "cbc:ProcessingCodeTwo"
                                                                        objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).ProcessingCodeTwo = Trim(element4.InnerText)
                                                                    Case "cbc:ProcessingCodeThree"
                                                                        objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intCustomsProcedureCodCount).HeaderCustomsProcessingCodes(intCustomsProcessingCodCount).ProcessingCodeThree = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                            ' The counter advances after the processing code's
                                                            ' children are read, so all three codes of one block
                                                            ' land on the same record.
                                                            intCustomsProcessingCodCount = intCustomsProcessingCodCount + 1
                                                    End Select
                                                Next
                                                ' This advances to the next procedure-code record
                                                ' and restarts processing-code numbering at 1 for
                                                ' the next block. For example, two blocks with two
                                                ' processing codes each give additional sequence
                                                ' numbers 1, 2 and then 1, 2.
                                                intCustomsProcedureCodCount = intCustomsProcedureCodCount + 1
                                                intCustomsProcessingCodCount = 0
                                        End Select
                                    Next
                                    ' Both procedure counters return to zero when the header ends,
                                    ' so a later ipt:Header inside the same declaration starts
                                    ' indexing from 0 again.
                                    intCustomsProcedureCodCount = 0
                                    intCustomsProcessingCodCount = 0
                                ' Cargo children fill the single Cargo object. The exception is
                                ' cac:TransportEquipment, which adds list records.
                                Case "ipt:Cargo"
                                    For Each element2 As XmlNode In xmlname
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' Cargo fields are single values, so a repeated
                                            ' element overwrites the earlier one.
                                            Case "cbc:CargoPackingType" : objInPaymentUpdatePermit.InPayment.Cargo.CargoPackingType = Trim(element2.InnerText)
                                            ' Repeated location children overwrite one another, so
                                            ' the last cbc:LocationCode and the last
                                            ' cbc:LocationName in the block are the ones kept.
                                            Case "cac:ReleaseLocation"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:LocationCode"
                                                            ' Release, receipt and storage locations each keep
                                                            ' one code. The name is kept only for release and
                                                            ' receipt locations.
                                                            objInPaymentUpdatePermit.InPayment.Cargo.ReleaseLocationCode = Trim(element3.InnerText)
                                                        Case "cbc:LocationName"
                                                            objInPaymentUpdatePermit.InPayment.Cargo.ReleaseLocationNameAddress = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                            Case "cac:ReceiptLocation"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:LocationCode"
                                                            objInPaymentUpdatePermit.InPayment.Cargo.ReceiptLocationCode = Trim(element3.InnerText)
                                                        Case "cbc:LocationName"
                                                            objInPaymentUpdatePermit.InPayment.Cargo.ReceiptLocationNameAddress = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                            Case "cac:StorageLocation"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:LocationCode"
                                                            objInPaymentUpdatePermit.InPayment.Cargo.StorageLocationCode = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                            Case "cac:TransportEquipment"
                                                ' One equipment record is added per
                                                ' cac:TransportEquipment block, and each child
                                                ' selects its field by name inside the Case Else.
                                                ' The key fields and default sequence number are
                                                ' rewritten for every child, so the record is
                                                ' stamped even when only one child is present.
                                                objInPaymentUpdatePermit.InPayment.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment)
                                                ' Each child of the equipment block goes through
                                                ' Case Else. That branch applies the cap test and
                                                ' the stamping before matching the child's name in
                                                ' the inner Select.
                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case Else
                                                            ' The test uses the block counter, so only the first
                                                            ' 99 equipment blocks of a cargo section have their
                                                            ' fields written.
                                                            If intCargoTransportEquipmentCount < 99 Then
                                                                objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).JobNumber = strJobNumber
                                                                objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).CRNumber = strCRNumber
                                                                objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).UserID = strUserID
                                                                objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).SequenceNumber = intCargoTransportEquipmentCount + 1
                                                                Select Case Trim(element3.Name)
                                                                    Case "cbc:SequenceNumeric" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).SequenceNumber = CInt(Trim(element3.InnerText))
                                                                    ' EquipmentID is kept as trimmed text, and a
                                                                    ' repeated element overwrites it.
                                                                    Case "cbc:EquipmentID" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).EquipmentID = Trim(element3.InnerText)
                                                                    Case "cbc:SizeTypeCode"
                                                                        ' The three code fields are cleared before being
                                                                        ' split again, so a repeated cbc:SizeTypeCode
                                                                        ' element replaces rather than mixes the earlier
                                                                        ' values.
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).SizeTypeCode = String.Empty
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).SizeCode = String.Empty
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).TypeCode = String.Empty
                                                                        ' TypeCode is the first three characters and
                                                                        ' SizeCode is the rest from the fourth, up to five
                                                                        ' characters. For example, "ABCDE" gives TypeCode
                                                                        ' "ABC" and SizeCode "DE". Mid returns an empty
                                                                        ' string when the text is shorter than its start
                                                                        ' position, so "AB" gives SizeCode "".
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).TypeCode = Mid(Trim(element3.InnerText), 1, 3)
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).SizeCode = Mid(Trim(element3.InnerText), 4, 5)
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).SizeTypeCode = Trim(element3.InnerText)
                                                                    Case "cbc:EquipmentWeightMeasureNumeric"
                                                                        ' The weight is stored as an integer through CInt,
                                                                        ' so fractional weights are rounded to even. For
                                                                        ' example, "12.5" becomes 12 and "13.5" becomes 14.
                                                                        ' Empty text throws.
                                                                        objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).EquipmentWeightMeasureNumeric = CInt(Trim(element3.InnerText))
                                                                    ' Seal IDs are read from cbc:SealID children. When
                                                                    ' there are several seals, only the last one stays
                                                                    ' in TransportEquipmentSealID.
                                                                    Case "cac:TransportEquipmentSeal"
                                                                        For Each element4 As XmlNode In xmlname4
                                                                            objValue = Trim(element4.Name)
                                                                            Select Case Trim(element4.Name)
                                                                                Case "cbc:SealID" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intCargoTransportEquipmentCount).TransportEquipmentSealID = Trim(element4.InnerText)
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            End If
                                                    End Select
                                                Next
                                                ' The equipment counter advances once per block,
                                                ' after all of its children, so every child of a
                                                ' block writes to the same record.
                                                intCargoTransportEquipmentCount = intCargoTransportEquipmentCount + 1
                                            ' This uses the same CBool conversion as
                                            ' cbc:DeclarationIndicator. Text such as "Y" throws,
                                            ' which stops the whole parse before anything is
                                            ' saved.
                                            Case "cbc:SupplyIndicator" : objInPaymentUpdatePermit.InPayment.Cargo.SupplyIndicator = CBool(Trim(element2.InnerText))
                                        End Select
                                    Next
                                    ' The count restarts when the cargo section ends. Equipment in
                                    ' a later ipt:Cargo node is numbered from 1 again.
                                    intCargoTransportEquipmentCount = 0
                                ' Only cac:InwardTransport children are read from the transport
                                ' section. Other transport children are ignored.
                                Case "ipt:Transport"
                                    For Each element2 As XmlNode In xmlname
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            Case "cac:InwardTransport"
                                                ' The new transport is keyed with the job, CR and
                                                ' user values and given its direction before any of
                                                ' its children are read.
                                                objInPaymentUpdatePermit.InPayment.Transports.Add(New TradEPermit.UC.Transport)
                                                objInPaymentUpdatePermit.InPayment.Transports(intItemCount).JobNumber = strJobNumber
                                                objInPaymentUpdatePermit.InPayment.Transports(intItemCount).CRNumber = strCRNumber
                                                objInPaymentUpdatePermit.InPayment.Transports(intItemCount).UserID = strUserID
                                                ' Every transport read here is tagged as inward with
                                                ' "IN".
                                                objInPaymentUpdatePermit.InPayment.Transports(intItemCount).Direction = "IN"
                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        ' The transport-means block carries the mode
                                                        ' sub-block and the master reference number.
                                                        Case "cac:TransportMeans"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    ' The mode code, conveyance reference and identifier
                                                                    ' come from the cac:TransportMode children. The
                                                                    ' conveyance reference is stored in TransportID and
                                                                    ' the identifier in VesselName.
                                                                    Case "cac:TransportMode"
                                                                        For Each element5 As XmlNode In xmlname5
                                                                            Dim xmlname6 As XmlNodeList = element5.ChildNodes
                                                                            objValue = Trim(element5.Name)
                                                                            Select Case Trim(element5.Name)
                                                                                Case "cbc:ModeCode" : objInPaymentUpdatePermit.InPayment.Transports(intItemCount).TransportModeCode = Trim(element5.InnerText)
                                                                                Case "cbc:ConveyanceReferenceNumber" : objInPaymentUpdatePermit.InPayment.Transports(intItemCount).TransportID = Trim(element5.InnerText)
                                                                                Case "cbc:TransportIdentifier" : objInPaymentUpdatePermit.InPayment.Transports(intItemCount).VesselName = Trim(element5.InnerText)
                                                                            End Select
                                                                        Next
                                                                    ' The master reference is stored as trimmed text,
                                                                    ' and a repeated element overwrites it.
                                                                    Case "cbc:MAWBOUCROBLNumber" : objInPaymentUpdatePermit.InPayment.Transports(intItemCount).MAWBOUCROBLNumber = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                        ' The arrival date is read from the first 8
                                                        ' characters as yyyyMMdd. Time digits after them are
                                                        ' ignored, and fewer than 8 characters throws.
                                                        Case "cbc:ArrivalDate" : objInPaymentUpdatePermit.InPayment.Transports(intItemCount).ArrivalDate = New Date(CInt(Trim(element3.InnerText).Substring(0, 4)), CInt(Trim(element3.InnerText).Substring(4, 2)), CInt(Trim(element3.InnerText).Substring(6, 2)))
                                                        ' The loading port is copied as trimmed text.
                                                        Case "cbc:LoadingPort" : objInPaymentUpdatePermit.InPayment.Transports(intItemCount).LoadingPort = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                        End Select
                                    Next
                                    ' intItemCount served as the transport index in this section.
                                    ' It is zeroed before any ipt:Item node uses it.
                                    intItemCount = 0
                                ' Each recognised party element creates a new Party, fills it from
                                ' its children and appends it. A repeated party element therefore
                                ' yields two parties of the same type with the same key.
                                Case "ipt:Party"
                                    For Each element2 As XmlNode In xmlname
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            Case "cac:DeclarantParty"
                                                ' The party key is the job, CR and user values
                                                ' joined with the two-letter party type. For
                                                ' example, job "J1", CR "C2", user "U3" and type
                                                ' "DT" give "J1C2U3DT".
                                                objParty = New TradEPermit.UC.Party(String.Concat(strJobNumber, strCRNumber, strUserID, "DT"))
                                                ' The job, CR and user values are copied to their
                                                ' own fields as well as into the concatenated key
                                                ' passed to the constructor.
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "DT"

                                                ' Only cac:PersonInformation and cbc:Telephone are
                                                ' read for the declarant. Other children are
                                                ' ignored.
                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cac:PersonInformation"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    ' The code is stored as ICNumber, and a repeated
                                                                    ' cbc:CodeValue overwrites it.
                                                                    Case "cbc:CodeValue" : objParty.ICNumber = Trim(element4.InnerText)
                                                                    ' Only the first non-empty name is kept as Name1.
                                                                    ' Empty names are skipped so that a later non-empty
                                                                    ' one can still fill the field.
                                                                    Case "cbc:Name" : If Len(objParty.Name1) <= 0 And Len(Trim(element4.InnerText)) > 0 Then objParty.Name1 = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                        Case "cbc:Telephone"
                                                            objParty.TelephoneNumber = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                                ' The party is appended only after all its children
                                                ' are read, so this branch never appends a
                                                ' half-filled declarant.
                                                objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
                                            ' Declaring agents use type code AE. For example, job
                                            ' "J1", CR "C2" and user "U3" give the key "J1C2U3AE".
                                            Case "cac:DeclaringAgentParty"
                                                objParty = New TradEPermit.UC.Party(String.Concat(strJobNumber, strCRNumber, strUserID, "AE"))
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "AE"
                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        ' The agent's cbc:ID is stored as PartyCRNumber
                                                        ' rather than ICNumber, and a repeated ID overwrites
                                                        ' it.
                                                        Case "cac:PartyIdentification"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:ID" : objParty.PartyCRNumber = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                        ' A second cbc:Name fills PartyName2, and any
                                                        ' further names are dropped once both fields hold
                                                        ' text.
                                                        Case "cac:PartyName"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:Name" : If Len(objParty.PartyName1) <= 0 Then
                                                                            ' The first declaring-agent name is cut to 50
                                                                            ' characters. For example, a 60-character name keeps
                                                                            ' characters 1 to 50.
                                                                            If (Len(Trim(element4.InnerText)) > 50) Then
                                                                                objParty.PartyName1 = Mid(Trim(element4.InnerText), 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = Trim(element4.InnerText)
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If (Len(Trim(element4.InnerText)) > 50) Then
                                                                                objParty.PartyName2 = Mid(Trim(element4.InnerText), 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = Trim(element4.InnerText)
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
                                            ' Freight forwarders use type code FW. Identification
                                            ' and names follow the same rules as for declaring
                                            ' agents, including the 50-character cut of the first
                                            ' name.
                                            Case "cac:FreightForwarderParty"
                                                objParty = New TradEPermit.UC.Party(String.Concat(strJobNumber, strCRNumber, strUserID, "FW"))
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "FW"

                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cac:PartyIdentification"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:ID" : objParty.PartyCRNumber = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If (Len(Trim(element4.InnerText)) > 50) Then
                                                                                objParty.PartyName1 = Mid(Trim(element4.InnerText), 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = Trim(element4.InnerText)
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If (Len(Trim(element4.InnerText)) > 50) Then
                                                                                objParty.PartyName2 = Mid(Trim(element4.InnerText), 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = Trim(element4.InnerText)
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
                                            ' Inward carrier agents use type code CG, with the
                                            ' same identification and name handling as declaring
                                            ' agents.
                                            Case "cac:InwardCarrierAgentParty"
                                                objParty = New TradEPermit.UC.Party(String.Concat(strJobNumber, strCRNumber, strUserID, "CG"))
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CG"

                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cac:PartyIdentification"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:ID" : objParty.PartyCRNumber = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If (Len(Trim(element4.InnerText)) > 50) Then
                                                                                objParty.PartyName1 = Mid(Trim(element4.InnerText), 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = Trim(element4.InnerText)
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If (Len(Trim(element4.InnerText)) > 50) Then
                                                                                objParty.PartyName2 = Mid(Trim(element4.InnerText), 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = Trim(element4.InnerText)
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
                                            ' Importers use type code IM. For example, job "J1",
                                            ' CR "C2" and user "U3" give the key "J1C2U3IM".
                                            Case "cac:ImporterParty"
                                                objParty = New TradEPermit.UC.Party(String.Concat(strJobNumber, strCRNumber, strUserID, "IM"))
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "IM"

                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cac:PartyIdentification"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                ' This compares the untrimmed element name with
                                                                ' Equals, which is case-sensitive.
                                                                If element4.Name.Equals("cbc:ID") Then objParty.PartyCRNumber = Trim(element4.InnerText)
                                                            Next

                                                        Case "cac:PartyName"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' Importer names use a 35-character limit, not the
                                                                            ' 50 used for the other party types.
                                                                            If (Len(Trim(element4.InnerText)) > 35) Then
                                                                                ' For example, a 40-character first importer name
                                                                                ' keeps characters 1 to 35.
                                                                                objParty.PartyName1 = Mid(Trim(element4.InnerText), 1, 35)
                                                                            Else
                                                                                objParty.PartyName1 = Trim(element4.InnerText)
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If (Len(Trim(element4.InnerText)) > 35) Then
                                                                                objParty.PartyName2 = Mid(Trim(element4.InnerText), 36, 35)
                                                                            Else
                                                                                objParty.PartyName2 = Trim(element4.InnerText)
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
                                            ' Claimants use type code CC. Their identification and
                                            ' first name are read one level deeper, inside
                                            ' cac:PartyDetail.
                                            Case "cac:ClaimantParty"
                                                objParty = New TradEPermit.UC.Party(String.Concat(strJobNumber, strCRNumber, strUserID, "CC"))
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CC"

                                                For Each element3 As XmlNode In xmlname3
                                                    Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        ' The party detail holds the identification and name
                                                        ' blocks. Names follow the same 50-character rule
                                                        ' for PartyName1 as the agent parties.
                                                        Case "cac:PartyDetail"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    Case "cac:PartyIdentification"
                                                                        For Each element5 As XmlNode In xmlname5
                                                                            Dim xmlname6 As XmlNodeList = element5.ChildNodes
                                                                            objValue = Trim(element5.Name)
                                                                            ' Only an element named exactly cbc:ID fills
                                                                            ' PartyCRNumber. Text, comment and whitespace nodes
                                                                            ' fail the Equals test and are passed over.
                                                                            If element5.Name.Equals("cbc:ID") Then objParty.PartyCRNumber = Trim(element5.InnerText)
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each element5 As XmlNode In xmlname5
                                                                            Dim xmlname6 As XmlNodeList = element5.ChildNodes
                                                                            objValue = Trim(element5.Name)
                                                                            Select Case Trim(element5.Name)
                                                                                Case "cbc:Name"
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If (Len(Trim(element5.InnerText)) > 50) Then
                                                                                            objParty.PartyName1 = Mid(Trim(element5.InnerText), 1, 50)
                                                                                        Else
                                                                                            objParty.PartyName1 = Trim(element5.InnerText)
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                        If (Len(Trim(element5.InnerText)) > 50) Then
                                                                                            objParty.PartyName2 = Mid(Trim(element5.InnerText), 51, 50)
                                                                                        Else
                                                                                            objParty.PartyName2 = Trim(element5.InnerText)
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        ' Claimant information supplies the IC code and, as
                                                        ' a fallback, the name when the party detail gave
                                                        ' none.
                                                        Case "cac:ClaimantInformation"
                                                            For Each element4 As XmlNode In xmlname4
                                                                Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                objValue = Trim(element4.Name)
                                                                Select Case Trim(element4.Name)
                                                                    ' A repeated cbc:CodeValue overwrites ICNumber.
                                                                    Case "cbc:CodeValue" : objParty.ICNumber = Trim(element4.InnerText)
                                                                    ' The claimant's name from cac:ClaimantInformation
                                                                    ' is used only if cac:PartyDetail has not already
                                                                    ' supplied one, and only when it is non-empty.
                                                                    Case "cbc:Name" : If Len(objParty.PartyName1) <= 0 Then If Len(Trim(element4.InnerText)) > 0 Then objParty.PartyName1 = Trim(element4.InnerText)
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                ' The claimant is appended once both inner blocks
                                                ' have been read, so a name from either source is
                                                ' already in place.
                                                objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
                                        End Select
                                    Next
                                Case "cac:Licence"
                                    ' Licences past the cap are skipped, but the counter still
                                    ' advances so later ones stay skipped. Each licence takes its
                                    ' ID from the whole inner text of the cac:Licence node,
                                    ' including the text of all its descendants.
                                    If intLicenceCount < 5 Then
                                        ' Each accepted licence is appended as a new record before
                                        ' its fields are written.
                                        objInPaymentUpdatePermit.InPayment.Licences.Add(New TradEPermit.UC.Licence)
                                        ' The new licence is addressed as the last list entry
                                        ' rather than by counter. It is filled correctly whatever
                                        ' the list held before.
                                        objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).UserID = strUserID
                                        objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).IDNumber = Trim(element1.InnerText)
                                        objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).SequenceNumber = intLicenceCount + 1
                                    End If
                                    intLicenceCount = intLicenceCount + 1
                                Case "cac:SupportingDocumentReference"
                                    ' At most ten supporting document references are kept. Each is
                                    ' built in full and then appended, so its position does not
                                    ' depend on the list's previous length.
                                    If intSupportingDocRefCount < 10 Then
                                        ' The reference is built in a local object and appended
                                        ' only after its children are read, so the list holds only
                                        ' complete references.
                                        Dim objSupportingDocRef As New TradEPermit.UC.SupportingDocRef
                                        objSupportingDocRef.JobNumber = strJobNumber
                                        objSupportingDocRef.CRNumber = strCRNumber
                                        objSupportingDocRef.UserID = strUserID
                                        ' For example, with two references already counted, this
                                        ' one gets SequenceNumber 3.
                                        objSupportingDocRef.SequenceNumber = intSupportingDocRefCount + 1

                                        For Each element2 As XmlNode In xmlname
                                            Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                            objValue = Trim(element2.Name)
                                            Select Case Trim(element2.Name)
                                                ' The document ID and file name are trimmed text,
                                                ' and a repeated element overwrites.
                                                Case "cbc:DocumentID" : objSupportingDocRef.DocumentID = Trim(element2.InnerText)
                                                Case "cbc:Filename" : objSupportingDocRef.FileName = Trim(element2.InnerText)
                                            End Select
                                        Next
                                        objInPaymentUpdatePermit.InPayment.SupportingDocRefs.Add(objSupportingDocRef)
                                        intSupportingDocRefCount = intSupportingDocRefCount + 1
                                    End If
                                Case "cac:Invoice"
                                    ' At most 20 invoices are read. Further cac:Invoice nodes are
                                    ' skipped without touching the counter.
                                    If intInvoiceCount < 20 Then
                                        objInPaymentUpdatePermit.InPayment.Invoices.Add(New TradEPermit.UC.Invoice)
                                        ' The new invoice is addressed by intInvoiceCount, and the
                                        ' same index is used for every child written below.
                                        objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).UserID = strUserID
                                        objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).SequenceNumber = intInvoiceCount + 1

                                        For Each element2 As XmlNode In xmlname
                                            Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                            objValue = Trim(element2.Name)
                                            Select Case Trim(element2.Name)
                                                Case "cbc:InvoiceNumber"
                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InvoiceNumber = Trim(element2.InnerText)
                                                Case "cbc:InvoiceDate"
                                                    ' The invoice date uses the first 8 characters,
                                                    ' yyyyMMdd. Text shorter than that throws
                                                    ' ArgumentOutOfRangeException.
                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InvoiceDate = New Date(CInt(Trim(element2.InnerText).Substring(0, 4)), CInt(Trim(element2.InnerText).Substring(4, 2)), CInt(Trim(element2.InnerText).Substring(6, 2)))
                                                ' The supplier or manufacturer code and up to two
                                                ' names are read from this block.
                                                Case "cac:SupplierManufacturerParty"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:CodeValue"
                                                                objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).SupplierManufacturerCode = Trim(element3.InnerText)
                                                            Case "cbc:Name"
                                                                ' The first two supplier or manufacturer names fill
                                                                ' Name1 and Name2. Any further name is dropped.
                                                                If Len(objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).SupplierManufacturerName1) <= 0 Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).SupplierManufacturerName1 = Trim(element3.InnerText)
                                                                ElseIf Len(objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).SupplierManufacturerName2) <= 0 Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).SupplierManufacturerName2 = Trim(element3.InnerText)
                                                                End If
                                                        End Select
                                                    Next
                                                Case "cbc:UnitPriceTermType"
                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).UnitPriceTermType = Trim(element2.InnerText)
                                                Case "cac:TotalInvoiceValue"
                                                    For Each element3 As XmlNode In xmlname3
                                                        Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:Amount"
                                                                ' The length is used as a Boolean: any non-empty
                                                                ' text converts with CDbl, and empty text stores
                                                                ' 0.00 instead of throwing. CDbl follows the
                                                                ' thread's culture, so the decimal separator must
                                                                ' match it.
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).TotalInvoiceAmount = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).TotalInvoiceAmount = 0.00
                                                                End If
                                                                ' Every attribute is scanned by name, so currencyID
                                                                ' is found in any position. The item-level amounts
                                                                ' below check only the first attribute.
                                                                For Each element4 As XmlAttribute In element3.Attributes
                                                                    If element4.Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).TotalInvoiceCurrencyCode = Trim(element4.Value)
                                                                Next
                                                            ' An empty exchange rate becomes 0.00, the same rule
                                                            ' the amount follows.
                                                            Case "cbc:ExchangeRate"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).TotalInvoiceExchangeRate = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).TotalInvoiceExchangeRate = 0.00
                                                                End If
                                                        End Select
                                                    Next
                                                ' Freight charges read the amount, currency,
                                                ' exchange rate and percent, with the same
                                                ' empty-to-zero rule as the invoice total.
                                                Case "cac:FreightCharge"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:Amount"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargeAmount = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargeAmount = 0.00
                                                                End If
                                                                For Each element4 As XmlAttribute In element3.Attributes
                                                                    If element4.Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargeCurrencyCode = Trim(element4.Value)
                                                                Next
                                                            Case "cbc:ExchangeRate"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargeExchangeRate = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargeExchangeRate = 0.00
                                                                End If
                                                            ' An empty percent becomes 0.00. Otherwise CDbl
                                                            ' parses it, so "5" is stored as 5.0.
                                                            Case "cbc:ChargePercent"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargePercent = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).FreightChargePercent = 0.00
                                                                End If
                                                        End Select
                                                    Next
                                                ' Insurance charges follow the same amount,
                                                ' currency, rate and percent handling as freight
                                                ' charges.
                                                Case "cac:InsuranceCharge"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:Amount"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargeAmount = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargeAmount = 0.00
                                                                End If
                                                                For Each element4 As XmlAttribute In element3.Attributes
                                                                    If element4.Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargeCurrencyCode = Trim(element4.Value)
                                                                Next
                                                            Case "cbc:ExchangeRate"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargeExchangeRate = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargeExchangeRate = 0.00
                                                                End If
                                                            Case "cbc:ChargePercent"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargePercent = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).InsuranceChargePercent = 0.00
                                                                End If
                                                        End Select
                                                    Next
                                                ' Other taxable charges use the same four fields and
                                                ' the same empty-to-zero and currencyID rules.
                                                Case "cac:OtherTaxableCharge"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:Amount"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargeAmount = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargeAmount = 0.00
                                                                End If
                                                                For Each element4 As XmlAttribute In element3.Attributes
                                                                    If element4.Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargeCurrencyCode = Trim(element4.Value)
                                                                Next
                                                            Case "cbc:ExchangeRate"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargeExchangeRate = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargeExchangeRate = 0.00
                                                                End If
                                                            Case "cbc:ChargePercent"
                                                                If Len(Trim(element3.InnerText)) Then
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargePercent = CDbl(Trim(element3.InnerText))
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Invoices(intInvoiceCount).OtherTaxableChargePercent = 0.00
                                                                End If
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' The counter advances after the invoice's children are
                                        ' read, so every child of one cac:Invoice writes to the
                                        ' same record.
                                        intInvoiceCount = intInvoiceCount + 1
                                    End If
                                ' Items are matched by the ipt: prefix, while their child elements
                                ' use cac: and cbc: names.
                                Case "ipt:Item"
                                    ' At most 50 items are read per declaration. Once intItemCount
                                    ' reaches 50, the whole node is skipped and the per-item
                                    ' counters are not reset.
                                    If intItemCount < 50 Then
                                        ' The item is appended and keyed with the job, CR and user
                                        ' values before its children are read.
                                        objInPaymentUpdatePermit.InPayment.Items.Add(New TradEPermit.UC.Item)
                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).UserID = strUserID
                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).SequenceNumber = intItemCount + 1

                                        For Each element2 As XmlNode In xmlname
                                            Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                            objValue = Trim(element2.Name)
                                            Select Case Trim(element2.Name)
                                                ' An explicit sequence number in the message
                                                ' replaces the default position-based one set above.
                                                Case "cbc:ItemSequenceNumeric" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).SequenceNumber = CInt(Trim(element2.InnerText))
                                                ' HSCode is trimmed text, and a repeated element
                                                ' overwrites it.
                                                Case "cbc:ItemHarmonizedSystemCode" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).HSCode = Trim(element2.InnerText)
                                                Case "cbc:GoodsDescription"
                                                    ' Each cbc:GoodsDescription element gets its own
                                                    ' description record, typed "GDS" and tied to the
                                                    ' item by its 1-based position.
                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription)
                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).JobNumber = strJobNumber
                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).CRNumber = strCRNumber
                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).UserID = strUserID
                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).DescriptionType = "GDS"
                                                    ' ItemNumber always uses the item's position plus
                                                    ' one, not any cbc:ItemSequenceNumeric value read
                                                    ' for it. For example, the third item has ItemNumber
                                                    ' 3 even if its message sequence is 7.
                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).ItemNumber = intItemCount + 1

                                                    ' The text goes into the first of Description1 to
                                                    ' Description11 that is empty on the record at
                                                    ' intItemDescriptionCount, checked in that order.
                                                    If Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description1) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 50) Then
                                                            ' Description1 is cut to 50 characters. A
                                                            ' 70-character text keeps its first 50.
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description1 = Mid(Trim(element2.InnerText), 1, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description1 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description2) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 100) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description2 = Mid(Trim(element2.InnerText), 51, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description2 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description3) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 150) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description3 = Mid(Trim(element2.InnerText), 101, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description3 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description4) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 200) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description4 = Mid(Trim(element2.InnerText), 151, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description4 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description5) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 250) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description5 = Mid(Trim(element2.InnerText), 201, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description5 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description6) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 300) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description6 = Mid(Trim(element2.InnerText), 251, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description6 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description7) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 350) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description7 = Mid(Trim(element2.InnerText), 301, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description7 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description8) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 400) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description8 = Mid(Trim(element2.InnerText), 351, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description8 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description9) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 450) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description9 = Mid(Trim(element2.InnerText), 401, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description9 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description10) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 500) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description10 = Mid(Trim(element2.InnerText), 451, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description10 = Trim(element2.InnerText)
                                                        End If
                                                    ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description11) <= 0 Then
                                                        If (Len(Trim(element2.InnerText)) > 500) Then
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description11 = Mid(Trim(element2.InnerText), 501, 50)
                                                        Else
                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemDescriptions(intItemDescriptionCount).Description11 = Trim(element2.InnerText)
                                                        End If
                                                    End If
                                                    ' The description counter advances once per
                                                    ' cbc:GoodsDescription element, so each element's
                                                    ' record sits at the next index.
                                                    intItemDescriptionCount = intItemDescriptionCount + 1
                                                ' Quantities are read as Double with CDbl, and an
                                                ' empty quantity element throws.
                                                Case "cac:ItemQuantity"
                                                    For Each element3 As XmlNode In xmlname3
                                                        Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemQuantity = CDbl(Trim(element3.InnerText))
                                                                ' Only the first attribute is checked. The unit is
                                                                ' taken only when that attribute is unitCode.
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemUOM = Trim(element3.Attributes(0).Value)
                                                                End If
                                                            ' The total dutiable quantity and its unit follow
                                                            ' the same first-attribute rule as the
                                                            ' harmonized-system quantity.
                                                            Case "cbc:TotalDutiableQuantity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).TotalDutiableQuantity = CDbl(Trim(element3.InnerText))
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).TotalDutiableUOM = Trim(element3.Attributes(0).Value)
                                                                End If
                                                            ' The dutiable quantity and its unit follow the same
                                                            ' rule.
                                                            Case "cbc:DutiableQuantity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).DutiableQuantity = CDbl(Trim(element3.InnerText))
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).DutiableUOM = Trim(element3.Attributes(0).Value)
                                                                End If
                                                            ' The alcohol percentage is read as a Double with no
                                                            ' unit.
                                                            Case "cbc:AlcoholPercent"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).AlcoholPercentQuantity = CDbl(Trim(element3.InnerText))
                                                        End Select
                                                    Next
                                                ' The origin country is trimmed text, and a repeated
                                                ' element overwrites it.
                                                Case "cbc:OriginCountry" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).CountryOrigin = Trim(element2.InnerText)
                                                ' Transaction values, unit prices and optional
                                                ' charges are all parsed with CDbl.
                                                Case "cac:TransactionValue"
                                                    For Each element3 As XmlNode In xmlname3
                                                        Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            ' Item values pass through CDbl with no empty check,
                                                            ' so an empty value element throws, unlike the
                                                            ' invoice totals.
                                                            Case "cbc:ItemCIFFOBValue" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).CIFFOBAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:LastSellingPriceValue" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).LastSellingPriceAmount = CDbl(Trim(element3.InnerText))
                                                            ' The unit price amount, currency and exchange rate
                                                            ' come from this block's children.
                                                            Case "cac:UnitPriceValue"
                                                                For Each element4 As XmlNode In xmlname4
                                                                    objValue = Trim(element4.Name)
                                                                    Select Case Trim(element4.Name)
                                                                        Case "cbc:Amount"
                                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).UnitPriceAmount = CDbl(Trim(element4.InnerText))
                                                                            ' The currency is read only when currencyID is the
                                                                            ' element's first attribute. An amount element with
                                                                            ' no attributes throws.
                                                                            If element4.Attributes(0).Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).UnitPriceCurrencyCode = Trim(element4.Attributes(0).Value)
                                                                        Case "cbc:ExchangeRate"
                                                                            ' An empty exchange rate throws here, unlike the
                                                                            ' invoice-level rates, which fall back to 0.00.
                                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).UnitPriceExchangeRate = CDbl(Trim(element4.InnerText))
                                                                    End Select
                                                                Next
                                                            ' Optional item charges use the same amount,
                                                            ' first-attribute currency and exchange-rate
                                                            ' handling as the unit price.
                                                            Case "cac:OptionalItemCharge"
                                                                For Each element4 As XmlNode In xmlname4
                                                                    Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                    objValue = Trim(element4.Name)
                                                                    Select Case Trim(element4.Name)
                                                                        Case "cbc:Amount"
                                                                            objInPaymentUpdatePermit.InPayment.Items(intItemCount).OptionalItemChargeAmount = CDbl(Trim(element4.InnerText))
                                                                            If element4.Attributes(0).Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).OptionalItemChargeCurrencyCode = Trim(element4.Attributes(0).Value)
                                                                        Case "cbc:ExchangeRate" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).OptionalItemChargeExchangeRate = CDbl(Trim(element4.InnerText))
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                Case "cac:CASCProduct"
                                                    ' At most five CASC products are kept per item. Each
                                                    ' product may hold up to 50 additional
                                                    ' identifications.
                                                    If intCASCProductCount < 5 Then
                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct)
                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).JobNumber = strJobNumber
                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).CRNumber = strCRNumber
                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).UserID = strUserID
                                                        ' For example, the second accepted CASC product of
                                                        ' the third item gets SequenceNumber 2 and
                                                        ' ItemNumber 3.
                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).SequenceNumber = intCASCProductCount + 1
                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemNumber = intItemCount + 1
                                                        For Each element3 As XmlNode In xmlname3
                                                            Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                            objValue = Trim(element3.Name)
                                                            Select Case Trim(element3.Name)
                                                                Case "cbc:CASCProductCode" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).CASCProductCode = Trim(element3.InnerText)
                                                                Case "cbc:CASCProductQuantity"
                                                                    ' CDbl parses the quantity, and an empty element
                                                                    ' throws.
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).CASCProductQuantity = CDbl(Trim(element3.InnerText))
                                                                    ' The CASC product unit is taken only when unitCode
                                                                    ' is the first attribute.
                                                                    If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).CASCProductUOM = Trim(element3.Attributes(0).Value)
                                                                Case "cac:AdditionalCASCIdentification"
                                                                    ' Identifications beyond 50 in one product are
                                                                    ' skipped without moving the counter.
                                                                    If intCASCProductAdditionalCount < 50 Then
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional)
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).JobNumber = strJobNumber
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).CRNumber = strCRNumber
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).UserID = strUserID
                                                                        ' The additional record shares its parent product's
                                                                        ' sequence number. Its own position within the
                                                                        ' product is held in AdditionalSequenceNumber.
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).SequenceNumber = intCASCProductCount + 1
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).ItemNumber = intItemCount + 1
                                                                        ' For example, the second identification of the
                                                                        ' first product in the third item gets
                                                                        ' SequenceNumber 1, ItemNumber 3 and
                                                                        ' AdditionalSequenceNumber 2.
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).AdditionalSequenceNumber = intCASCProductAdditionalCount + 1
                                                                        ' CASCCodeOne defaults to the product code already
                                                                        ' read. That default only has a value when
                                                                        ' cbc:CASCProductCode comes before
                                                                        ' cac:AdditionalCASCIdentification, and a
                                                                        ' cbc:CASCCodeOne child inside the identification
                                                                        ' overrides it.
                                                                        objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).CASCCodeOne = Trim(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).CASCProductCode)
                                                                        For Each element4 As XmlNode In xmlname4
                                                                            Dim xmlname5 As XmlNodeList = element4.ChildNodes
                                                                            objValue = Trim(element4.Name)
                                                                            Select Case Trim(element4.Name)
                                                                                Case "cbc:CASCCodeOne" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).CASCCodeOne = Trim(element4.InnerText)
                                                                                Case "cbc:CASCCodeTwo" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).CASCCodeTwo = Trim(element4.InnerText)
                                                                                Case "cbc:CASCCodeThree" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount).CASCCodeThree = Trim(element4.InnerText)
                                                                            End Select
                                                                        Next
                                                                        ' The counter advances only for accepted
                                                                        ' identifications.
                                                                        intCASCProductAdditionalCount = intCASCProductAdditionalCount + 1
                                                                    End If
                                                                ' End-use lines attach to the most recent additional
                                                                ' identification of this product, at index count
                                                                ' minus one. They therefore rely on a
                                                                ' cac:AdditionalCASCIdentification having been read
                                                                ' earlier in the same product. Only an empty
                                                                ' EndUseDescription1 is filled, so the first
                                                                ' non-empty line is kept and later ones are dropped.
                                                                Case "cac:EndUseDescription"
                                                                    For Each element4 As XmlNode In xmlname4
                                                                        objValue = Trim(element4.Name)
                                                                        Select Case Trim(element4.Name)
                                                                            Case "cbc:EndUseLine"
                                                                                If Len(objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount - 1).EndUseDescription1) <= 0 Then
                                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemCASCProducts(intCASCProductCount).ItemCASCProductAdditionals(intCASCProductAdditionalCount - 1).EndUseDescription1 = Trim(element4.InnerText)
                                                                                End If
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                        ' The additional-identification count restarts for
                                                        ' the next product, and the product counter advances
                                                        ' only for accepted products.
                                                        intCASCProductAdditionalCount = 0
                                                        intCASCProductCount = intCASCProductCount + 1
                                                    End If
                                                ' The brand is trimmed text that overwrites on
                                                ' repeat. The model description follows the same
                                                ' rule.
                                                Case "cbc:BrandName" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).BrandName = Trim(element2.InnerText)
                                                Case "cbc:ModelDescription" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ModelDescription = Trim(element2.InnerText)
                                                Case "cbc:DangerousGoodsIndicator"
                                                    ' Only the exact lowercase text "true" sets the flag
                                                    ' to "Y". Any other value, including "TRUE" or
                                                    ' "false", leaves the field untouched.
                                                    If Trim(element2.InnerText) = "true" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).DangerousGoodsIndicator = "Y"
                                                Case "cac:PackingDescription"
                                                    For Each element3 As XmlNode In xmlname3
                                                        Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:OuterPackQuantity"
                                                                ' Pack quantities are converted with CInt. A
                                                                ' fractional quantity is rounded and an empty one
                                                                ' throws.
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).OuterPackQuantity = CInt(Trim(element3.InnerText))
                                                                ' Each pack level takes its unit only from a first
                                                                ' attribute named unitCode.
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).OuterPackUOM = Trim(element3.Attributes(0).Value)
                                                            Case "cbc:InPackQuantity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).InPackQuantity = CInt(Trim(element3.InnerText))
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).InPackUOM = Trim(element3.Attributes(0).Value)
                                                            Case "cbc:InnerPackQuantity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).InnerPackQuantity = CInt(Trim(element3.InnerText))
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).InnerPackUOM = Trim(element3.Attributes(0).Value)
                                                            Case "cbc:InmostPackQuantity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).InmostPackQuantity = CInt(Trim(element3.InnerText))
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).InmostPackUOM = Trim(element3.Attributes(0).Value)
                                                        End Select
                                                    Next
                                                Case "cac:ShippingMarksInformation"
                                                    ' Shipping-mark blocks are read while the item has
                                                    ' fewer than 31 marks. The counter advances once per
                                                    ' mark.
                                                    If intShippingMarkCount < 31 Then
                                                        ' Only cbc:ShippingMarks children are read, and each
                                                        ' adds one record.
                                                        For Each element3 As XmlNode In xmlname3
                                                            objValue = Trim(element3.Name)
                                                            Select Case Trim(element3.Name)
                                                                Case "cbc:ShippingMarks"
                                                                    ' One marks record is added for each
                                                                    ' cbc:ShippingMarks element and tied to the item by
                                                                    ' its 1-based position.
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers)
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers(intShippingMarkCount).JobNumber = strJobNumber
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers(intShippingMarkCount).CRNumber = strCRNumber
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers(intShippingMarkCount).UserID = strUserID
                                                                    ' For example, the second mark of the first item
                                                                    ' gets ItemNumber 1 and SequenceNumber 2.
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers(intShippingMarkCount).ItemNumber = intItemCount + 1
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers(intShippingMarkCount).SequenceNumber = intShippingMarkCount + 1
                                                                    objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemMarksAndNumbers(intShippingMarkCount).MarksAndNumbers = Trim(element3.InnerText)
                                                                    intShippingMarkCount = intShippingMarkCount + 1
                                                            End Select
                                                        Next
                                                    End If
                                                ' Lot numbers and marking are single fields, and a
                                                ' repeated element overwrites.
                                                Case "cac:LotIdentification"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:CurrentLotNumber"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).CurrentLotNumber = Trim(element3.InnerText)
                                                            Case "cbc:PreviousLotNumber"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).PreviousLotNumber = Trim(element3.InnerText)
                                                            Case "cbc:Marking"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).Marking = Trim(element3.InnerText)
                                                        End Select
                                                    Next
                                                ' The house references and the item's invoice number
                                                ' are stored as trimmed text.
                                                Case "cbc:InHAWBHUCRHBLNumber" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).InHAWBHUCRHBLNumber = Trim(element2.InnerText)
                                                Case "cbc:OutHAWBHUCRHBLNumber" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).OutHAWBHUCRHBLNumber = Trim(element2.InnerText)
                                                Case "cbc:ItemInvoiceNumber" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ItemInvoiceNumber = Trim(element2.InnerText)
                                                ' The engine capacity and the original registration
                                                ' date are read from the vehicle block.
                                                Case "cac:MotorVehicle"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:EngineCapacity"
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).EngineCapacityValue = CDbl(Trim(element3.InnerText))
                                                                ' The engine-capacity unit comes from the first
                                                                ' attribute only when that attribute is unitCode.
                                                                If element3.Attributes.Count > 0 AndAlso element3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intItemCount).EngineCapacityCode = Trim(element3.Attributes(0).Value)
                                                            Case "cbc:OriginalRegistrationDate"
                                                                ' The registration date reads yyyyMMdd from the
                                                                ' first 8 characters, and shorter text throws.
                                                                objInPaymentUpdatePermit.InPayment.Items(intItemCount).OriginalRegistrationDate = New Date(CInt(Trim(element3.InnerText).Substring(0, 4)), CInt(Trim(element3.InnerText).Substring(4, 2)), CInt(Trim(element3.InnerText).Substring(6, 2)))
                                                        End Select
                                                    Next
                                                ' The tariff block fills the preferential code and
                                                ' four groups: goods and services tax, excise duty,
                                                ' customs duty and other tax.
                                                Case "cac:Tariff"
                                                    For Each element3 As XmlNode In xmlname3
                                                        Dim xmlname4 As XmlNodeList = element3.ChildNodes
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:PreferentialCode" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).PreferentialCode = Trim(element3.InnerText)
                                                            Case "cac:GoodsAndServicesTax"
                                                                For Each element4 As XmlNode In xmlname4
                                                                    objValue = Trim(element4.Name)
                                                                    Select Case Trim(element4.Name)
                                                                        ' The percentage passes through CInt, so "7.5"
                                                                        ' becomes 8 and "8.5" becomes 8 under
                                                                        ' round-half-to-even. The tax amount on the next
                                                                        ' case is kept as a Double.
                                                                        Case "cbc:GoodsAndServicesTaxPercent" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).GoodsServicesTaxPercent = CInt(Trim(element4.InnerText))
                                                                        Case "cbc:GoodsAndServicesTaxAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).GoodsServicesTaxAmount = CDbl(Trim(element4.InnerText))
                                                                    End Select
                                                                Next
                                                            ' Each duty group stores a Double rate, a text unit
                                                            ' and a Double amount. An empty rate or amount
                                                            ' throws.
                                                            Case "cac:ExciseDuty"
                                                                For Each element4 As XmlNode In xmlname4
                                                                    objValue = Trim(element4.Name)
                                                                    Select Case Trim(element4.Name)
                                                                        Case "cbc:DutyRate" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ExciseDutyRateValue = CDbl(Trim(element4.InnerText))
                                                                        Case "cbc:DutyRateUnit" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ExciseDutyRateUOM = Trim(element4.InnerText)
                                                                        Case "cbc:DutyAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ExciseDutyRateAmount = CDbl(Trim(element4.InnerText))
                                                                    End Select
                                                                Next
                                                            ' Customs duty reads the same three children as
                                                            ' excise duty.
                                                            Case "cac:CustomsDuty"
                                                                For Each element4 As XmlNode In xmlname4
                                                                    objValue = Trim(element4.Name)
                                                                    Select Case Trim(element4.Name)
                                                                        Case "cbc:DutyRate" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).CustomsDutyRateValue = CDbl(Trim(element4.InnerText))
                                                                        Case "cbc:DutyRateUnit" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).CustomsDutyRateUOM = Trim(element4.InnerText)
                                                                        Case "cbc:DutyAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).CustomsDutyRateAmount = CDbl(Trim(element4.InnerText))
                                                                    End Select
                                                                Next
                                                            ' Other tax reads the same three children but stores
                                                            ' its amount in OtherTaxAmount.
                                                            Case "cac:OtherTax"
                                                                For Each element4 As XmlNode In xmlname4
                                                                    objValue = Trim(element4.Name)
                                                                    Select Case Trim(element4.Name)
                                                                        Case "cbc:DutyRate" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).OtherTaxRateValue = CDbl(Trim(element4.InnerText))
                                                                        Case "cbc:DutyRateUnit" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).OtherTaxRateUOM = Trim(element4.InnerText)
                                                                        Case "cbc:DutyAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).OtherTaxAmount = CDbl(Trim(element4.InnerText))
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                ' Refund amounts for each tax type are parsed with
                                                ' CDbl, and an empty amount throws.
                                                Case "cac:TariffRefund"
                                                    For Each element3 As XmlNode In xmlname3
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:GoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).GoodsServicesTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:ExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).ExciseDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:CustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).CustomsDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:OtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intItemCount).OtherTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' The per-item counters return to zero so the next item's
                                        ' descriptions, marks and CASC products start at index 0
                                        ' and sequence 1.
                                        intCASCProductAdditionalCount = 0
                                        intItemDescriptionCount = 0
                                        ' intShippingMarkCount is also the index for SC approval
                                        ' conditions under cac:Permit. This reset is what lets
                                        ' that list start at index 0.
                                        intShippingMarkCount = 0
                                        intCASCProductCount = 0
                                        ' The counter advances only for accepted items, so the
                                        ' limit of 50 counts stored items.
                                        intItemCount = intItemCount + 1
                                    End If
                                ' Summary values fill the single Summary object, and a repeated
                                ' element overwrites.
                                Case "ipt:Summary"
                                    For Each element2 As XmlNode In xmlname
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' Summary counts and totals are converted without
                                            ' empty checks, so an empty element throws
                                            ' InvalidCastException.
                                            Case "cbc:NumberOfItems" : objInPaymentUpdatePermit.InPayment.Summary.NumberOfItems = CInt(Trim(element2.InnerText))
                                            Case "cbc:TotalCIFFOBValue" : objInPaymentUpdatePermit.InPayment.Summary.TotalCIFFOBAmount = CDbl(Trim(element2.InnerText))
                                            ' The total outer pack is stored as a Double, so it is
                                            ' not rounded the way the item pack quantities are.
                                            Case "cbc:TotalOuterPack"
                                                objInPaymentUpdatePermit.InPayment.Summary.TotalOuterPackValue = CDbl(Trim(element2.InnerText))
                                                ' The unit is read only when unitCode is the first
                                                ' attribute.
                                                If element2.Attributes.Count > 0 AndAlso element2.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Summary.TotalOuterPackUOM = Trim(element2.Attributes(0).Value)
                                            Case "cbc:TotalGrossWeight"
                                                objInPaymentUpdatePermit.InPayment.Summary.TotalGrossWeightValue = CDbl(Trim(element2.InnerText))
                                                If element2.Attributes.Count > 0 AndAlso element2.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Summary.TotalGrossWeightUOM = Trim(element2.Attributes(0).Value)
                                            ' Each total tariff amount is parsed with CDbl into
                                            ' its own Summary field.
                                            Case "cac:TotalTariff"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:TotalGoodsAndServicesTaxAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalExciseDutyAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalCustomsDutyAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalAmountPayable" : objInPaymentUpdatePermit.InPayment.Summary.TotalAmountPayable = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalOtherTaxAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalOtherTaxAmount = CDbl(Trim(element3.InnerText))
                                                    End Select
                                                Next
                                            ' Refund totals are parsed the same way. A
                                            ' cac:RefundSummary later in the response overwrites
                                            ' them.
                                            Case "cac:TotalTariffRefund"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:TotalGoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalCustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalOtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalOtherTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                    End Select
                                                Next
                                        End Select
                                    Next
                            End Select
                        Next
                        ' The item, invoice and description counters are cleared when the
                        ' declaration ends. The refund-only branch relies on its own
                        ' intRefundItemCount instead.
                        intItemCount = 0
                        inttransportEqipment = 0
                        intInvoiceCount = 0
                        intItemCount = 0
                        intItemDescriptionCount = 0
                        intItemCount = 0
                    ' The refund-only block writes to the same InPayment Header, Parties, Items
                    ' and Summary as the declaration branch. Data from both blocks therefore ends
                    ' up in the same records.
                    Case "cac:RefundOnly"
                        ' The recipient ID is the default declarant. A cbc:DeclarantID element in
                        ' the refund header overrides it.
                        objInPaymentUpdatePermit.InPayment.Header.DeclarantID = strRecipientID
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' Refund header fields map to the same Header properties as the
                                ' declaration header.
                                Case "cac:RefundHeader"
                                    For Each element2 As XmlNode In xmlname3
                                        Dim xmlname As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            Case "cbc:MessageReference" : objInPaymentUpdatePermit.InPayment.Header.MessageReference = Trim(element2.InnerText)
                                            Case "cac:UniqueReferenceNumber"
                                                For Each element3 As XmlNode In xmlname
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:ID" : objInPaymentUpdatePermit.InPayment.Header.UCRID = Trim(element3.InnerText)
                                                        Case "cbc:Date" : objInPaymentUpdatePermit.InPayment.Header.UCRDate = Trim(element3.InnerText)
                                                        Case "cbc:SequenceNumeric" : objInPaymentUpdatePermit.InPayment.Header.UCRSequence = Trim(element3.InnerText)
                                                    End Select
                                                Next
                                            ' Unlike the declaration header, the refund header
                                            ' stores the issuing authority unconditionally.
                                            Case "cbc:IssuingAuthorityID" : objInPaymentUpdatePermit.InPayment.Header.IssuingAuthorityID = Trim(element2.InnerText)
                                            Case "cbc:DeclarantID" : objInPaymentUpdatePermit.InPayment.Header.DeclarantID = Trim(element2.InnerText)
                                            ' The message type is fixed to "IPTUPT" whatever the
                                            ' element holds. This differs from the declaration
                                            ' header, which copies the element's text.
                                            Case "cbc:CommonAccessReference" : objInPaymentUpdatePermit.InPayment.Header.MessageType = "IPTUPT" : objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageType = "IPTUPT"
                                            ' The same CBool rules apply as for the declaration
                                            ' header's indicator.
                                            Case "cbc:DeclarationIndicator" : objInPaymentUpdatePermit.InPayment.Header.DeclarationIndicator = CBool(Trim(element2.InnerText))
                                            Case "cbc:AdditionalRecipientID"
                                                ' Additional recipients fill the first empty slot of
                                                ' three, and a fourth is dropped. The declaration
                                                ' header applies the same rule to an element named
                                                ' without the cbc: prefix.
                                                If Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1) = 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1 = Trim(element2.InnerText)
                                                ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2) = 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2 = Trim(element2.InnerText)
                                                ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3) = 0 Then
                                                    objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3 = Trim(element2.InnerText)
                                                End If
                                        End Select

                                    Next
                                Case "cac:DeclarantParty"
                                    ' The refund-only declarant is written at Parties(0). It lands
                                    ' on the party just added only when Parties was empty before
                                    ' this node.
                                    objInPaymentUpdatePermit.InPayment.Parties.Add(New TradEPermit.UC.Party)
                                    objInPaymentUpdatePermit.InPayment.Parties(0).JobNumber = strJobNumber
                                    objInPaymentUpdatePermit.InPayment.Parties(0).CRNumber = strCRNumber
                                    objInPaymentUpdatePermit.InPayment.Parties(0).UserID = strUserID
                                    objInPaymentUpdatePermit.InPayment.Parties(0).Type = "DT"
                                    ' Only cac:PersonInformation and cbc:Telephone are read for
                                    ' this declarant.
                                    For Each element2 As XmlNode In xmlname3
                                        Dim xmlname As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            Case "cac:PersonInformation"
                                                For Each element3 As XmlNode In xmlname
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:CodeValue" : objInPaymentUpdatePermit.InPayment.Parties(0).ICNumber = Trim(element3.InnerText)
                                                        ' An empty name leaves Name1 empty, so a later
                                                        ' non-empty name can still fill it.
                                                        Case "cbc:Name"
                                                            If Len(objInPaymentUpdatePermit.InPayment.Parties(0).Name1) = 0 Then
                                                                If Len(Trim(element3.InnerText)) > 0 Then
                                                                    objInPaymentUpdatePermit.InPayment.Parties(0).Name1 = Trim(element3.InnerText)
                                                                Else
                                                                    objInPaymentUpdatePermit.InPayment.Parties(0).Name1 = Trim(element3.InnerText)
                                                                End If
                                                            End If
                                                    End Select
                                                Next
                                            Case "cbc:Telephone"
                                                objInPaymentUpdatePermit.InPayment.Parties(0).TelephoneNumber = Trim(element2.InnerText)
                                        End Select
                                    Next
                                Case "cac:SupportingDocumentReference"
                                    ' This cap shares intSupportingDocRefCount with the
                                    ' declaration branch. References read there count toward the
                                    ' limit of 10 here, and the index assumes SupportingDocRefs
                                    ' held exactly that many records.
                                    If intSupportingDocRefCount < 10 Then
                                        ' A new empty record is appended and then filled through
                                        ' intSupportingDocRefCount.
                                        objInPaymentUpdatePermit.InPayment.SupportingDocRefs.Add(New TradEPermit.UC.SupportingDocRef)
                                        objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intSupportingDocRefCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intSupportingDocRefCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intSupportingDocRefCount).UserID = strUserID
                                        objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intSupportingDocRefCount).SequenceNumber = intSupportingDocRefCount + 1
                                        ' The document ID and file name come from the reference's
                                        ' children.
                                        For Each element2 As XmlNode In xmlname3
                                            objValue = Trim(element2.Name)
                                            Select Case Trim(element2.Name)
                                                Case "cbc:DocumentID" : objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intSupportingDocRefCount).DocumentID = Trim(element2.InnerText)
                                                Case "cbc:Filename" : objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intSupportingDocRefCount).FileName = Trim(element2.InnerText)
                                            End Select
                                        Next
                                        intSupportingDocRefCount = intSupportingDocRefCount + 1
                                    End If
                                Case "cac:RefundItem"
                                    ' At most 50 refund items are read. Each one's sequence
                                    ' defaults to its position and is replaced by
                                    ' cbc:ItemSequenceNumber when present.
                                    If intRefundItemCount < 50 Then
                                        ' Refund items go into the same Items list as ipt:Item
                                        ' entries but are indexed by their own counter from 0. The
                                        ' indexed writes reach the new item only when Items was
                                        ' empty before this node.
                                        objInPaymentUpdatePermit.InPayment.Items.Add(New TradEPermit.UC.Item)
                                        objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).UserID = strUserID
                                        objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).SequenceNumber = intRefundItemCount + 1

                                        For Each element2 As XmlNode In xmlname3
                                            Dim xmlname4 As XmlNodeList = element2.ChildNodes
                                            objValue = Trim(element2.Name)
                                            Select Case Trim(element2.Name)
                                                ' The element name here is cbc:ItemSequenceNumber,
                                                ' while ipt:Item uses cbc:ItemSequenceNumeric.
                                                Case "cbc:ItemSequenceNumber" : objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).SequenceNumber = CInt(Trim(element2.InnerText))
                                                Case "cbc:ItemHarmonizedSystemCode" : objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).HSCode = Trim(element2.InnerText)
                                                ' Only the refund amounts are read for a refund
                                                ' item. No other tariff fields are set.
                                                Case "cac:TariffRefund"
                                                    For Each element3 As XmlNode In xmlname4
                                                        objValue = Trim(element3.Name)
                                                        Select Case Trim(element3.Name)
                                                            Case "cbc:GoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).GoodsServicesTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:ExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).ExciseDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:CustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).CustomsDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                            Case "cbc:OtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intRefundItemCount).OtherTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' The refund-item counter advances only for accepted
                                        ' items. It is cleared after the refund-only block so a
                                        ' later block restarts at 0.
                                        intRefundItemCount = intRefundItemCount + 1
                                    End If
                                ' The refund summary reads the item count and the four refund
                                ' totals.
                                Case "cac:RefundSummary"
                                    For Each element2 As XmlNode In xmlname3
                                        Dim xmlname4 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' The refund summary writes into the same Summary
                                            ' object as ipt:Summary, so whichever section comes
                                            ' later in the message sets the shared fields.
                                            Case "cbc:NumberOfItems" : objInPaymentUpdatePermit.InPayment.Summary.NumberOfItems = CInt(Trim(element2.InnerText))
                                            Case "cac:TotalTariffRefund"
                                                For Each element3 As XmlNode In xmlname4
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:TotalGoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalCustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyRefundAmount = CDbl(Trim(element3.InnerText))
                                                        Case "cbc:TotalOtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalOtherTaxRefundAmount = CDbl(Trim(element3.InnerText))
                                                    End Select
                                                Next
                                        End Select
                                    Next
                            End Select

                        Next
                        ' intItemCount and the cargo-equipment counter are zeroed as well, so an
                        ' ipt:Declaration that follows starts its item and equipment lists at
                        ' index 0.
                        intItemCount = 0
                        intRefundItemCount = 0
                        intCargoTransportEquipmentCount = 0
                    ' Only the received and submitted stamps are read. They are held in locals and
                    ' applied to the message record after the save.
                    Case "cac:OriginalDateDetails"
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' The received and submitted stamps use the same 14-character
                                ' yyyyMMddHHmmss layout as the submission datetime. They are
                                ' tagged local, and short or invalid text throws.
                                Case "cbc:DateReceived" : dtmReceive = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                ' Repeated cbc:DateSubmitted elements overwrite one another, so
                                ' the last one wins.
                                Case "cbc:DateSubmitted" : dtmSubmit = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                            End Select
                        Next
                    ' The permit record is stamped with the job, CR and user keys before its
                    ' children are read, so it is keyed even when the block holds only conditions.
                    Case "cac:Permit"
                        objInPaymentUpdatePermit.Permit.JobNumber = strJobNumber
                        objInPaymentUpdatePermit.Permit.CRNumber = strCRNumber
                        objInPaymentUpdatePermit.Permit.UserID = strUserID
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                Case "cbc:PermitNumber"
                                    objInPaymentUpdatePermit.Permit.PermitNumber = Trim(element1.InnerText)
                                    ' The permit number is also copied onto UpdateInPayment. It
                                    ' only survives if no cac:Update node follows, since that
                                    ' branch replaces UpdateInPayment with a new object.
                                    objInPaymentUpdatePermit.UpdateInPayment.UpdatePermitNumber = Trim(element1.InnerText)
                                ' The certificate number is trimmed text.
                                Case "cbc:CertificateNumber" : objInPaymentUpdatePermit.Permit.CertificateNumber = Trim(element1.InnerText)
                                ' Only the first 8 characters (yyyyMMdd) are read. A later
                                ' cbc:PermitApprovalDatetime overwrites this value with the date
                                ' part of its own timestamp, so whichever element comes last wins.
                                Case "cbc:PermitApprovalDate" : objInPaymentUpdatePermit.Permit.PermitApprovalDate = New Date(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)))
                                ' The original approval timestamp keeps its time part, unlike
                                ' PermitApprovalDate.
                                Case "cbc:OriginalApprovalDatetime" : objInPaymentUpdatePermit.Permit.OriginalApprovalDate = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                ' The start and end dates come from the period's children, and
                                ' either may be absent.
                                Case "cac:PermitValidityPeriod"
                                    For Each Element2 As XmlNode In xmlname3
                                        objValue = Trim(Element2.Name)
                                        Select Case Trim(Element2.Name)
                                            ' Validity start and end dates use the first 8
                                            ' characters as yyyyMMdd.
                                            Case "cbc:StartDate" : objInPaymentUpdatePermit.Permit.PermitValidityStartDate = New Date(CInt(Trim(Element2.InnerText).Substring(0, 4)), CInt(Trim(Element2.InnerText).Substring(4, 2)), CInt(Trim(Element2.InnerText).Substring(6, 2)))
                                            Case "cbc:EndDate" : objInPaymentUpdatePermit.Permit.PermitValidityEndDate = New Date(CInt(Trim(Element2.InnerText).Substring(0, 4)), CInt(Trim(Element2.InnerText).Substring(4, 2)), CInt(Trim(Element2.InnerText).Substring(6, 2)))
                                        End Select
                                    Next
                                ' The CA approval timestamp uses the 14-character yyyyMMddHHmmss
                                ' layout and is tagged local.
                                Case "cbc:CAApprovalDatetime" : objInPaymentUpdatePermit.Permit.CAApprovalDateTime = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:PermitApprovalDatetime"
                                    objInPaymentUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                    ' The date part of the approval timestamp is written to
                                    ' PermitApprovalDate as well. This overrides any earlier
                                    ' cbc:PermitApprovalDate value.
                                    objInPaymentUpdatePermit.Permit.PermitApprovalDate = New Date(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)))
                                Case "cac:CAApprovalCondition"
                                    ' Up to 20 customs approval conditions are kept, typed "CAA"
                                    ' and numbered from 1. The counter is cleared when the permit
                                    ' section ends.
                                    If intHeaderRemarkCount < 20 Then
                                        ' Each accepted condition is appended and then filled
                                        ' through intHeaderRemarkCount.
                                        objInPaymentUpdatePermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).UserID = strUserID
                                        objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).SequenceNumber = intHeaderRemarkCount + 1
                                        objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionType = "CAA"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                ' The agency, condition code and description are
                                                ' trimmed text. Only ConditionCodeDescription1 is
                                                ' filled.
                                                Case "cbc:AgencyCode" : objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionDescription" : objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        ' For example, three CA conditions get sequence numbers 1,
                                        ' 2 and 3.
                                        intHeaderRemarkCount = intHeaderRemarkCount + 1
                                    End If
                                Case "cac:SCApprovalCondition"
                                    ' The SC conditions reuse intShippingMarkCount, which the item
                                    ' branch resets to 0 after each item. This list therefore
                                    ' starts numbering at 1, and at most 20 conditions are kept.
                                    If intShippingMarkCount < 20 Then
                                        ' SC conditions are appended and then filled through
                                        ' intShippingMarkCount.
                                        objInPaymentUpdatePermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).UserID = strUserID
                                        objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).SequenceNumber = intShippingMarkCount + 1
                                        objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionType = "CAA"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                Case "cbc:AgencyCode" : objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionDescription" : objInPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        ' The counter advances only when a condition was accepted.
                                        intShippingMarkCount = intShippingMarkCount + 1
                                    End If
                                Case "cac:RefundApprovalCondition"
                                    ' The refund conditions reuse intTariffCount, which the
                                    ' remarks branch resets to 0 after each remarks block.
                                    ' Numbering starts at 1, and at most 20 conditions are kept.
                                    If intTariffCount < 20 Then
                                        objInPaymentUpdatePermit.Permit.REApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).JobNumber = strJobNumber
                                        objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).CRNumber = strCRNumber
                                        objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).UserID = strUserID
                                        objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).SequenceNumber = intTariffCount + 1
                                        ' Refund approval conditions carry condition type "REF".
                                        objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).ConditionType = "REF"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                Case "cbc:AgencyCode" : objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).ConditionCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionDescription" : objInPaymentUpdatePermit.Permit.REApprovalConditions(intTariffCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        ' The counter advances only for accepted refund
                                        ' conditions. It is not reset when the permit block ends.
                                        intTariffCount = intTariffCount + 1
                                    End If

                            End Select
                        Next
                        ' These counters are cleared when the permit block ends, so a following
                        ' top-level node starts its lists at index 0.
                        intItemCount = 0
                        ' This resets the CA condition index. The SC and refund condition counters
                        ' are left as they are.
                        intHeaderRemarkCount = 0
                        intCargoTransportEquipmentCount = 0
                End Select
            End If
        Next
        ' This is the first write to storage. It runs only after all top-level nodes are parsed,
        ' so a response that fails to parse leaves the stored permit exactly as it was. Every
        ' record built above, including items, parties, invoices and approval conditions, is saved
        ' here, carrying the job, CR and user values stamped on it during the parse.
        objInPaymentUpdatePermit.Update()

        ' The message record is reloaded from storage with the job, CR and user keys after the
        ' permit is saved, so the values set below are applied to the stored row rather than to
        ' the parsed copy.
        objResultTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objResultTradeNetMessage.MessageType = "IPTUPT"
        ' LoadRecord runs after the keys and the type are set.
        objResultTradeNetMessage.LoadRecord()
        ' A DateTime compared with Nothing is tested against its default value, the minimum
        ' DateTime. A response without cac:OriginalDateDetails or cbc:DateSubmitted therefore
        ' stores CalnoRixConstant.MinDate rather than the raw default.
        If dtmSubmit = Nothing Then
            objResultTradeNetMessage.DateSubmitted = CalnoRix.Utilities.CalnoRixConstant.MinDate
        Else
            objResultTradeNetMessage.DateSubmitted = dtmSubmit
        End If
        objResultTradeNetMessage.PermitPrintIndicator = objResultTradeNetMessage.PermitPrintIndicator
        ' Unlike the submit date, the receive date has no fallback. When cbc:DateReceived is
        ' absent, the default DateTime value is assigned unchanged.
        objResultTradeNetMessage.DateReceived = dtmReceive
        ' Status "R" marks the message as received once the response has been stored.
        objResultTradeNetMessage.MessageStatus = "R"
        ' Update writes the status and dates set above, and it runs before the header is reloaded.
        objResultTradeNetMessage.Update()

        ' The header is reloaded under message type IPTUPT and saved again after the permit and
        ' message updates, which keeps it in step with the records just written.
        objHeader = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "IPTUPT"
        objHeader.LoadRecord()
        ' The header is saved straight after loading, with no field changes in this method.
        objHeader.Update()
        objReports = New CalnoRix.Reports.Reports
        ' The audit entry records the CR and user and names the document as the job number
        ' followed by "/IPTUPT".
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", String.Concat("Save Document References : ", strJobNumber, "/IPTUPT"))
        ' The audit writer is released once its single entry is written.
        objReports = Nothing

        ' The caller gets the reloaded message with the received status and dates already saved.
        Return objResultTradeNetMessage
    End Function
#End Region

End Class
