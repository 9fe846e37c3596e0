Imports System.Xml
Imports TradEPermit.UC

Partial Public Class NewTradeNetResponseXML

#Region "SAVE Archive Database Outward Update Permit"
    ''' <summary>
    ''' Reads the children of xmlBase2 into objOutwardUpdatePermit. It then saves the permit, marks
    ''' the OUTUPT message for this job number, CR number and user as received, writes an audit
    ''' entry and returns that message. Every record created here is stamped with strJobNumber,
    ''' strCRNumber and strUserID. Elements are matched on their qualified name including the prefix
    ''' as written (cac:, cbc:, out:), so the same element under another prefix is not read.
    ''' Elements with no matching case are skipped without error. Values are read in document order,
    ''' and several fields are filled only while others are still empty, so child order in the reply
    ''' changes the result in the places noted below.
    ''' </summary>
    Private Shared Function saveArchiveOutwardUpdatePermit(ByRef objOutwardUpdatePermit As OutwardUpdatePermit, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradeNetMessage
        ' Counts kept items, but also serves as the transport index inside out:Transport.
        Dim intItemCtr As Integer = 0
        ' Counts the shipping marks added to the current item. It is the index of the
        ' ItemMarksAndNumbers record just added, and plus one it is that record's SequenceNumber.
        ' It goes back to zero when each out:Item ends. As a result, the marks of every item
        ' number from 1 again and are indexed from the start of that item's own list.
        Dim intMarksCtr As Integer = 0
        ' Counts extension reasons inside one cac:Amendment. The value is the index of the record
        ' just added to ExtensionReasonsS, and plus one it is that record's SequenceNumber. The
        ' limit of four is tested against it. It returns to zero after each cac:Amendment block,
        ' so a second block numbers its reasons from 1 again.
        Dim intExtensionReasonsCtr As Integer = 0
        ' Counts amendment reasons inside one cac:Amendment in the same way as extension reasons.
        ' It is the index of the new AmendmentReasonsS record, its sequence minus one, and the
        ' value tested against the limit of four. It is zeroed after each cac:Amendment and again
        ' at the end of each out:Item.
        Dim intAmendmentReasonsCtr As Integer = 0
        ' Indexes and numbers the SCUpdateInformations records built from cbc:UpdateSummaryCode
        ' elements. The first code becomes index 0 with sequence 1, the second index 1 with
        ' sequence 2, and so on. The count goes back to zero when the cac:Amendment block ends.
        Dim intSCInformationCtr As Integer = 0
        ' Indexes the CASC products of the current item and is the value tested against the limit
        ' of five. It advances only when a product is actually stored. It is zeroed when an item
        ' ends and also when a cac:Amendment block ends, so every item starts its products at
        ' index 0.
        Dim intSCProductCtr As Integer = 0
        ' Indexes the additional CASC identifications within the current CASC product and is
        ' compared with the limit of 50. Plus one, it gives each identification's
        ' AdditionalSequenceNumber. It returns to zero after every CASC product and after every
        ' item, so the identifications of each product number from 1.
        Dim intSCProductAdditionalCtr As Integer = 0
        ' Counts supporting document references for the whole reply. Nothing sets it back to zero,
        ' so the limit of ten covers all cac:SupportingDocumentReference elements in the reply
        ' together. Their sequence numbers run from 1 to at most 10 in document order.
        Dim intUCRCtr As Integer = 0
        ' Indexes the certificate descriptions inside one cac:ItemCertificate and is compared with
        ' the limit of ten. It is zeroed after each certificate block and after each item, so the
        ' descriptions of every certificate number from 1.
        Dim intItemCertiDescCtr As Integer = 0
        ' Indexes the GDS description records of the current item. The record for the first
        ' cbc:GoodsDescription sits at index 0 with sequence 1, the second at index 1 with
        ' sequence 2. The counter is zeroed when the item ends.
        Dim intItemDescCtr As Integer = 0
        ' Indexes HeaderCustomsProcedureCodes, and plus one it gives each procedure code its
        ' SequenceNumber. Nothing sets it back within one call, so the procedure code blocks of
        ' every out:Header in the reply share one running count. With two headers of two blocks
        ' each, the blocks get sequences 1, 2, 3 and 4.
        Dim intProCodeCtr As Integer = 0
        ' Counts every cac:Licence met in the declaration, whether it is stored or not. It is
        ' never reset, so the limit of five applies to the whole reply. The stored licences get
        ' sequence numbers 1 to 5 in document order.
        Dim intLicenseCtr As Integer = 0
        ' Running counter for header remarks. Each remark's SequenceNumber is derived from it
        ' before it is incremented. It is set to zero after every cac:Remarks block.
        Dim intHeadRemarks As Integer = 1
        ' Both dates stay at DateTime.MinValue unless cac:OriginalDateDetails supplies them. The
        ' checks after the loop rely on that default.
        Dim dtDateReceived, dtApprovalDate As DateTime
        ' Reports object used only for the audit entry. It is created after the permit, the
        ' message and the header have been saved, and it is released straight after the entry is
        ' written. No report object exists while the reply is being read.
        Dim rpt As CalnoRix.Reports.Reports = Nothing
        ' Header record for the same job number, CR number and user. It is loaded and saved again
        ' after the message status has been written. Apart from the message type used to load it,
        ' nothing from the reply is copied into it here.
        Dim HeaderMap As Header
        ' Holds the party being built. Each party case assigns a new instance, fills it from that
        ' element's children and appends it to Parties before the next sibling is read. No value
        ' carries over from one party element to the next.
        Dim PartyMap As Party
        ' Message record for this job number, CR number and user. At the end it receives the
        ' Received status and both dates, and it is the value the method returns to the caller.
        Dim TradeNetMessageMap As TradeNetMessage
        ' Scratch copy of the current element's name, used by several Select Case blocks. It is
        ' overwritten at each nesting level that uses it, so its value means nothing outside the
        ' block that just set it.
        Dim strMsgTag As String
        ' The top-level node of xmlBase2 being handled. Each node is dispatched on its qualified
        ' name. Nodes that are not elements report names such as #text or #comment and match no
        ' case.
        Dim xmlBase3 As XmlNode
        ' The xmlBaseN variables hold the node at nesting depth N, and the matching ...Child lists
        ' hold its children. Each list is captured before a Select so that an inner For Each can
        ' walk it. All cases reuse these variables, so each one holds only what the case that last
        ' set it put there.
        Dim xmlBase4 As XmlNode
        Dim xmlBase4Child As XmlNodeList
        Dim xmlBase5 As XmlNode
        Dim xmlBase5Child As XmlNodeList
        Dim xmlBase6 As XmlNode
        Dim xmlBase6Child As XmlNodeList
        Dim xmlBase7 As XmlNode
        Dim xmlBase7Child As XmlNodeList
        Dim xmlBase8 As XmlNode
        Dim xmlBase8Child As XmlNodeList
        Dim xmlBase8Sub As XmlNodeList

        ' Position of the current cac:TransportEquipment within an out:Cargo block. It indexes
        ' CargoTransportEquipments, plus one it gives the position-based sequence, and it is
        ' tested against the limit of 99. It is zeroed after every out:Header and after every
        ' out:Cargo.
        Dim intUEL As Integer
        ' Indexes and numbers the SC approval conditions inside cac:Permit. It starts at zero and
        ' is set back to zero after each cac:Permit block.
        Dim intAmendSeq As Integer
        ' Shared counter with two roles. Inside an out:Header it indexes the processing codes of
        ' the current procedure code, and inside cac:Permit it indexes the CA approval conditions.
        ' As a local Integer it starts at zero. It is zeroed after each procedure code block,
        ' after each out:Header and after each cac:Permit, so neither role starts from a count the
        ' other left behind.
        Dim intCommodityCodeCtr As Integer

        intAmendSeq = 0
        ' Walks the top-level nodes in document order. A recognised name that appears twice is
        ' handled twice, so the second block overwrites scalar fields and appends to the lists the
        ' first block filled. Every value goes into the object the caller passed. The parameter
        ' itself is never reassigned, so passing it ByRef changes nothing the caller sees beyond
        ' that object's contents.
        For Each xmlBase3 In xmlBase2
            ' The child list is captured for every node, including text and comment nodes. For
            ' those nodes the list is empty or holds only text, and it is never walked because
            ' their names match no case below.
            xmlBase4Child = xmlBase3.ChildNodes
            ' An element's name always has at least one character, so this test passes for every
            ' element. Any node that matches no case below is simply passed over without error.
            If xmlBase3.Name.Length > 0 Then
                Select Case xmlBase3.Name
                    ' Update section. The scalar update fields are copied straight onto
                    ' UpdateOutward, cac:Refund fills the single Refund object, and cac:Amendment
                    ' builds the amendment lists. None of these values go into Outward. Only
                    ' cac:Permit later touches UpdateOutward again, through the permit number.
                    Case "cac:Update"

                        For Each xmlBase4 In xmlBase4Child
                            xmlBase5Child = xmlBase4.ChildNodes
                            Select Case xmlBase4.Name
                                Case "cbc:UpdateIndicatorCode"
                                    ' Stored as trimmed text. No code list is checked, so any
                                    ' value the reply carries is kept as it is, including an empty
                                    ' string.
                                    objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode = xmlBase4.InnerText.Trim()
                                Case "cbc:UpdateRequestNumber"
                                    ' Convert.ToInt32 throws on empty or non-integer text such as
                                    ' "3.0". That aborts the whole reply before anything is saved.
                                    objOutwardUpdatePermit.UpdateOutward.UpdateRequestNumber = Convert.ToInt32(xmlBase4.InnerText.Trim())
                                Case "cbc:UpdatePermitNumber"
                                    ' The trimmed permit number as the update section sends it. A
                                    ' repeated element in the same block overwrites it.
                                    objOutwardUpdatePermit.UpdateOutward.UpdatePermitNumber = xmlBase4.InnerText.Trim()
                                Case "cbc:CertificateNumber"
                                    objOutwardUpdatePermit.UpdateOutward.CertificateNumber = xmlBase4.InnerText.Trim()
                                Case "cbc:ReplacementPermitNumber"
                                    objOutwardUpdatePermit.UpdateOutward.ReplacementPermitNumber = xmlBase4.InnerText.Trim()
                                Case "cac:Refund"
                                    For Each xmlBase5 In xmlBase5Child
                                        Select Case xmlBase5.Name
                                            Case "cbc:RefundReferenceNumber"
                                                ' A second cbc:RefundReferenceNumber overwrites the
                                                ' first, whether it is in the same cac:Refund or a
                                                ' later one, so only one reference is kept.
                                                objOutwardUpdatePermit.UpdateOutward.Refund.RefundReferenceNumber = xmlBase5.InnerText.Trim()
                                            Case "cbc:ReasonCode"
                                                ' A non-empty ReasonCode allows the cbc:Reason
                                                ' elements that follow to be stored. A later empty
                                                ' cbc:ReasonCode writes an empty string, and any
                                                ' cbc:Reason after it is then dropped.
                                                objOutwardUpdatePermit.UpdateOutward.Refund.ReasonCode = xmlBase5.InnerText.Trim()
                                            Case "cbc:Reason"
                                                ' A Reason is stored only after a ReasonCode has
                                                ' been read in the same Refund, so ReasonCode must
                                                ' come first. Up to four reasons fill Reason1 to
                                                ' Reason4 in order; a fifth is ignored.
                                                If Not objOutwardUpdatePermit.UpdateOutward.Refund.ReasonCode = "" Then
                                                    ' Len is 0 for both Nothing and an empty string, so
                                                    ' a slot counts as free in either state. An empty
                                                    ' cbc:Reason writes an empty string into Reason1,
                                                    ' the slot stays free, and the next reason takes the
                                                    ' same slot.
                                                    If Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason1) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason1 = xmlBase5.InnerText.Trim()
                                                    ElseIf Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason2) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason2 = xmlBase5.InnerText.Trim()
                                                    ElseIf Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason3) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason3 = xmlBase5.InnerText.Trim()
                                                    ElseIf Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason4) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason4 = xmlBase5.InnerText.Trim()
                                                    End If
                                                End If
                                        End Select
                                    Next
                                ' Amendment section. Its children give a count of amended fields,
                                ' update summary records, the validity extension flag, and two
                                ' reason lists that share one record type. When the block ends,
                                ' the reason counters, the summary counter and the CASC product
                                ' counter are zeroed.
                                Case "cac:Amendment"
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cbc:NumberOfAmendedFields"
                                                ' Must be a whole number; an empty element throws.
                                                objOutwardUpdatePermit.UpdateOutward.Amendment.NumberOfAmendedFields = Convert.ToInt32(xmlBase5.InnerText.Trim())
                                            ' Only cbc:UpdateSummaryCode children create records
                                            ' here. Any other child of cac:SCUpdateInformation is
                                            ' passed over.
                                            Case "cac:SCUpdateInformation"
                                                For Each xmlBase6 In xmlBase6Child
                                                    strMsgTag = xmlBase6.Name
                                                    Select Case strMsgTag
                                                        Case "cbc:UpdateSummaryCode"
                                                            ' Each cbc:UpdateSummaryCode adds one record,
                                                            ' numbered from 1 in document order.
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations.Add(New UpdatePermitSCInformation())
                                                            ' The new record is reached through
                                                            ' intSCInformationCtr. That counter equals the
                                                            ' record's index only when SCUpdateInformations held
                                                            ' no records before this block started. The keys and
                                                            ' the sequence are written before the code itself.
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(intSCInformationCtr).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(intSCInformationCtr).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(intSCInformationCtr).UserID = strUserID
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(intSCInformationCtr).SequenceNumber = intSCInformationCtr + 1
                                                            ' The element's trimmed text goes into
                                                            ' UpdateSummaryCode1. InnerText does not include
                                                            ' attribute values, so the type attribute read below
                                                            ' is not part of this text.
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(intSCInformationCtr).UpdateSummaryCode1 = xmlBase6.InnerText.Trim()
                                                            ' The update type is read only from the first
                                                            ' attribute and only when it is named type. An
                                                            ' attribute in any other position is not read.
                                                            If xmlBase6.Attributes.Count > 0 Then
                                                                If xmlBase6.Attributes(0).Name = "type" Then
                                                                    ' The attribute value is trimmed before it is
                                                                    ' stored. An element without a type attribute in
                                                                    ' first position leaves UpdateType unset on the new
                                                                    ' record.
                                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(intSCInformationCtr).UpdateType = xmlBase6.Attributes(0).Value.Trim()
                                                                End If
                                                            End If
                                                            intSCInformationCtr += 1
                                                    End Select
                                                Next
                                            Case "cbc:PermitValidityExtensionIndicator"
                                                ' Accepts Y, T or TRUE as true and N, F or FALSE as
                                                ' false, in any letter case. Any other value leaves
                                                ' the indicator as it was.
                                                If xmlBase5.InnerText.Trim().ToUpper() = "Y" Or xmlBase5.InnerText.Trim().ToUpper() = "T" Or xmlBase5.InnerText.Trim().ToUpper() = "TRUE" Then
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.PermitValidityExtensionIndicator = True
                                                ElseIf xmlBase5.InnerText.Trim().ToUpper() = "N" Or xmlBase5.InnerText.Trim().ToUpper() = "F" Or xmlBase5.InnerText.Trim().ToUpper() = "FALSE" Then
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.PermitValidityExtensionIndicator = False
                                                End If
                                            Case "cbc:ExtensionReason"
                                                ' At most four extension reasons are kept, numbered
                                                ' 1 to 4; more are ignored.
                                                If intExtensionReasonsCtr < 4 Then
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS.Add(New AmendmentReasons())
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(intExtensionReasonsCtr).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(intExtensionReasonsCtr).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(intExtensionReasonsCtr).UserID = strUserID
                                                    ' Sequence numbers follow the order of the
                                                    ' cbc:ExtensionReason elements within this block.
                                                    ' The third reason gets 3.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(intExtensionReasonsCtr).SequenceNumber = intExtensionReasonsCtr + 1
                                                    ' Extension and amendment reasons use the same
                                                    ' record type. The qualifier EXT or AME is what
                                                    ' tells them apart.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(intExtensionReasonsCtr).Qualifier = "EXT"
                                                    ' The reason text is trimmed. An empty element still
                                                    ' takes one of the four slots and counts toward the
                                                    ' limit.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(intExtensionReasonsCtr).Reason = xmlBase5.InnerText.Trim()
                                                    intExtensionReasonsCtr += 1
                                                End If
                                            Case "cbc:AmendmentReason"
                                                ' At most four amendment reasons are kept, numbered
                                                ' 1 to 4; more are ignored.
                                                If intAmendmentReasonsCtr < 4 Then
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS.Add(New AmendmentReasons())
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(intAmendmentReasonsCtr).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(intAmendmentReasonsCtr).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(intAmendmentReasonsCtr).UserID = strUserID
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(intAmendmentReasonsCtr).SequenceNumber = intAmendmentReasonsCtr + 1
                                                    ' Qualifier AME marks these as amendment reasons in
                                                    ' the shared record type.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(intAmendmentReasonsCtr).Qualifier = "AME"
                                                    ' The amendment reason text is trimmed. As with
                                                    ' extension reasons, an empty element still uses one
                                                    ' of the four slots.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(intAmendmentReasonsCtr).Reason = xmlBase5.InnerText.Trim()
                                                    intAmendmentReasonsCtr += 1
                                                End If
                                        End Select
                                    Next
                                    ' The amendment counters return to zero so that a later
                                    ' cac:Amendment numbers its records from 1. intSCProductCtr,
                                    ' which the item CASC products use, is zeroed here as well as
                                    ' at the end of each item.
                                    intExtensionReasonsCtr = 0
                                    intAmendmentReasonsCtr = 0
                                    intSCInformationCtr = 0
                                    intSCProductCtr = 0
                            End Select
                        Next
                    ' Declaration section. Each child block fills its own part of Outward: header,
                    ' certificate, cargo, transport, parties, licences, supporting documents,
                    ' items and summary. Child order matters wherever counters are shared, above
                    ' all intItemCtr, which out:Transport and out:Item both use.
                    Case "out:Declaration"
                        For Each xmlBase4 In xmlBase4Child
                            xmlBase5Child = xmlBase4.ChildNodes
                            Select Case xmlBase4.Name
                                ' Header fields are scalars on Outward.Header, except remarks and
                                ' customs procedure codes, which are lists. When the header ends,
                                ' intUEL and intCommodityCodeCtr are zeroed for the blocks that
                                ' follow.
                                Case "out:Header"
                                    ' DeclarantID starts as the recipient ID passed in. A
                                    ' cbc:DeclarantID in the header replaces it.
                                    objOutwardUpdatePermit.Outward.Header.DeclarantID = strRecipientID
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cbc:MessageReference"
                                                ' The message reference is stored as trimmed text. A
                                                ' repeated element overwrites it.
                                                objOutwardUpdatePermit.Outward.Header.MessageReference = xmlBase5.InnerText.Trim()
                                            ' The three parts of the unique reference number are
                                            ' kept as text. The date and the sequence are not
                                            ' parsed here, so an unusual format cannot throw at
                                            ' this point.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cbc:ID"
                                                            objOutwardUpdatePermit.Outward.Header.UCRID = xmlBase6.InnerText.Trim()
                                                        Case "cbc:Date"
                                                            objOutwardUpdatePermit.Outward.Header.UCRDate = xmlBase6.InnerText.Trim()
                                                        Case "cbc:SequenceNumeric"
                                                            objOutwardUpdatePermit.Outward.Header.UCRSequence = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                            ' An empty cbc:DeclarantID still overwrites the preset
                                            ' recipient ID with an empty string. A
                                            ' cbc:IssuingAuthorityID that comes after it is then
                                            ' stored.
                                            Case "cbc:DeclarantID"
                                                objOutwardUpdatePermit.Outward.Header.DeclarantID = xmlBase5.InnerText.Trim()
                                            Case "cbc:IssuingAuthorityID"
                                                ' DeclarantID was already preset from
                                                ' strRecipientID. This line therefore only stores
                                                ' the issuing authority when that parameter is empty
                                                ' and no cbc:DeclarantID has been read earlier in
                                                ' the header.
                                                If Len(objOutwardUpdatePermit.Outward.Header.DeclarantID) <= 0 Then
                                                    ' Nothing is written when the condition fails. In
                                                    ' that case the issuing authority keeps whatever the
                                                    ' object held before this call.
                                                    objOutwardUpdatePermit.Outward.Header.IssuingAuthorityID = xmlBase5.InnerText.Trim()
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The common access reference is used as the message
                                                ' type on both the message and the header.
                                                objOutwardUpdatePermit.Outward.TradeNetMessage.MessageType = xmlBase5.InnerText.Trim()
                                                objOutwardUpdatePermit.Outward.Header.MessageType = xmlBase5.InnerText.Trim()
                                            Case "cbc:DeclarationType"
                                                objOutwardUpdatePermit.Outward.Header.DeclarationType = xmlBase5.InnerText.Trim()
                                            Case "cbc:ApplicationType"
                                                ' ApplicationType is kept only when no
                                                ' DeclarationType has been read yet. If
                                                ' cbc:DeclarationType comes first in the header,
                                                ' ApplicationType is not stored.
                                                If Len(objOutwardUpdatePermit.Outward.Header.DeclarationType) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.ApplicationType = xmlBase5.InnerText.Trim()
                                                End If
                                            Case "cbc:DeclarationIndicator"
                                                ' Convert.ToBoolean accepts only "True" or "False"
                                                ' in any letter case. Values such as "Y", "1" or an
                                                ' empty string throw.
                                                objOutwardUpdatePermit.Outward.Header.DeclarationIndicator = Convert.ToBoolean(xmlBase5.InnerText.Trim())
                                            Case "cbc:PreviousPermitNumber"
                                                objOutwardUpdatePermit.Outward.Header.PreviousPermitNumber = xmlBase5.InnerText.Trim()
                                            ' Only cbc:FreeText children become remarks. Each one
                                            ' is a separate HeaderRemarks record, and no limit
                                            ' applies to how many are added.
                                            Case "cac:Remarks"
                                                For Each xmlBase6 In xmlBase6Child
                                                    strMsgTag = xmlBase6.Name
                                                    Select Case strMsgTag
                                                        Case "cbc:FreeText"
                                                            ' Each cbc:FreeText adds a remark, which is then
                                                            ' reached through Count - 1, so the values always
                                                            ' land on the record just added.
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks.Add(New HeaderRemarks())
                                                            ' The keys, the text and the sequence all go to the
                                                            ' record at Count - 1. That is always the record
                                                            ' added on the line above, whatever the list held
                                                            ' before this call.
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).UserID = strUserID
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).Remarks = xmlBase6.InnerText.Trim()
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).SequenceNumber = intHeadRemarks + 1
                                                            intHeadRemarks = intHeadRemarks + 1
                                                    End Select
                                                Next
                                                ' After this reset a later cac:Remarks block counts
                                                ' from zero, so its first remark gets sequence 1 (0
                                                ' + 1).
                                                intHeadRemarks = 0
                                            Case "cac:CertificateAdditionalInformation"
                                                ' Up to five additional-information texts fill slots
                                                ' 1 to 5 in order; a sixth is dropped. The whole
                                                ' text of the element is stored, including the text
                                                ' of any child elements.
                                                If Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation1) <= 0 Then
                                                    ' An empty element writes an empty string, which
                                                    ' leaves the slot free. The next element then takes
                                                    ' the same slot.
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation1 = xmlBase5.InnerText.Trim()
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation2) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation2 = xmlBase5.InnerText.Trim()
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation3) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation3 = xmlBase5.InnerText.Trim()
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation4) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation4 = xmlBase5.InnerText.Trim()
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation5) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation5 = xmlBase5.InnerText.Trim()
                                                End If
                                            ' This case literal carries no namespace prefix. Only
                                            ' an element written without a prefix matches it; a
                                            ' prefixed element with that local name is passed over
                                            ' like any unknown element.
                                            Case "AdditionalRecipientID"
                                                ' Up to three additional recipient IDs are kept in
                                                ' order; later ones are dropped.
                                                If Len(objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID1) <= 0 Then
                                                    ' As with the additional information slots, an empty
                                                    ' value leaves its slot free for the next recipient
                                                    ' ID.
                                                    objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID1 = xmlBase5.InnerText.Trim()
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID2) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID2 = xmlBase5.InnerText.Trim()
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID3) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID3 = xmlBase5.InnerText.Trim()
                                                End If
                                            Case "cbc:BankerGuaranteeCode"
                                                ' The banker guarantee code is kept as trimmed text.
                                                ' A repeat overwrites it.
                                                objOutwardUpdatePermit.Outward.Header.BankerGuaranteeCode = xmlBase5.InnerText.Trim()
                                            Case "cac:CustomsProcedureCodeInformation"
                                                ' A record is added for every
                                                ' CustomsProcedureCodeInformation, even one with no
                                                ' procedure code child. This keeps intProCodeCtr,
                                                ' which is incremented once per block below, equal
                                                ' to the index of the record just added.
                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode())
                                                For Each xmlBase6 In xmlBase6Child
                                                    strMsgTag = xmlBase6.Name
                                                    Select Case strMsgTag
                                                        Case "cbc:CustomsProcedureCode"
                                                            ' If one block has several cbc:CustomsProcedureCode
                                                            ' children, they all write the same record, so only
                                                            ' the last code is kept. The keys and sequence are
                                                            ' written again each time with the same values.
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).UserID = strUserID
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).SequenceNumber = intProCodeCtr + 1
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).CustomsProcedureCode = xmlBase6.InnerText.Trim()
                                                        Case "cac:CPCProcessingCode"
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode())
                                                            ' The processing record added just above is reached
                                                            ' through intCommodityCodeCtr. That counter counts
                                                            ' processing codes within the current procedure code
                                                            ' block and started at zero for it.
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).UserID = strUserID
                                                            ' The processing code takes its SequenceNumber from
                                                            ' the parent procedure code as read so far.
                                                            ' cbc:CustomsProcedureCode must therefore come
                                                            ' before cac:CPCProcessingCode inside the same
                                                            ' block, or the parent's sequence has not been set
                                                            ' yet when it is copied.
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).SequenceNumber = objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).SequenceNumber
                                                            ' AdditionalSequenceNumber numbers the processing
                                                            ' codes within their procedure code. The second
                                                            ' cac:CPCProcessingCode in a block gets 2.
                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).AdditionalSequenceNumber = intCommodityCodeCtr + 1
                                                            ' The three processing code slots are filled by
                                                            ' element name, so they may come in any order. A
                                                            ' repeated name overwrites the earlier value.
                                                            For Each xmlBase7 In xmlBase6.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:ProcessingCodeOne"
                                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).ProcessingCodeOne = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:ProcessingCodeTwo"
                                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).ProcessingCodeTwo = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:ProcessingCodeThree"
                                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(intProCodeCtr).HeaderCustomsProcessingCodes(intCommodityCodeCtr).ProcessingCodeThree = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                            intCommodityCodeCtr += 1
                                                    End Select
                                                Next
                                                ' The counter advances once per block, whether or
                                                ' not the block held a cbc:CustomsProcedureCode, so
                                                ' numbering follows block position. In the first
                                                ' header, the third block gets sequence 3 even if
                                                ' the second block had no code.
                                                intProCodeCtr += 1
                                                ' Restarts the processing-code count, so
                                                ' AdditionalSequenceNumber runs 1, 2, 3 within each
                                                ' procedure code.
                                                intCommodityCodeCtr = 0
                                            Case "cbc:SubmissionDatetime"
                                                ' Expects fixed-position digits: year in characters
                                                ' 0–3, month 4–5, day 6–7, hour 8–9, minute 10–11,
                                                ' second 12–13. Characters after the fourteenth are
                                                ' ignored. A 12-character value throws at
                                                ' Substring(12, 2), and a month of 13 throws from
                                                ' the DateTime constructor. The result is tagged as
                                                ' local time and no time zone in the text is
                                                ' applied.
                                                objOutwardUpdatePermit.Outward.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                        End Select
                                    Next
                                    intUEL = 0
                                    ' intCommodityCodeCtr also indexes the CA approval conditions
                                    ' under cac:Permit. It must be back at zero when that block
                                    ' starts, or the first condition would be written to an index
                                    ' the list does not yet have.
                                    intCommodityCodeCtr = 0
                                ' Fills Outward.Certificate and its two detail lists from the
                                ' children of one out:Certificate element. The scalar certificate
                                ' fields overwrite on repeat.
                                Case "out:Certificate"
                                    ' These counters are declared inside the Certificate case with
                                    ' an initial value, so they start at zero for every
                                    ' out:Certificate element.
                                    Dim intCtrCertidetails As Integer = 0
                                    Dim intCtrOtherCertidetails As Integer = 0
                                    Dim intCtrTranCertidetails As Integer = 0
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cbc:ApplicationProductType"
                                                objOutwardUpdatePermit.Outward.Certificate.ApplicationProductType = xmlBase5.InnerText.Trim()
                                                ' The certificate's job, CR and user keys are set
                                                ' only when cbc:ApplicationProductType is present.
                                                objOutwardUpdatePermit.Outward.Certificate.JobNumber = strJobNumber
                                                objOutwardUpdatePermit.Outward.Certificate.CRNumber = strCRNumber
                                                objOutwardUpdatePermit.Outward.Certificate.UserID = strUserID
                                            Case "cbc:EntryYear"
                                                ' The entry year must be a whole number; empty text
                                                ' throws.
                                                objOutwardUpdatePermit.Outward.Certificate.EntryYear = Convert.ToInt32(xmlBase5.InnerText.Trim())
                                            Case "cbc:GSPDonorCountry"
                                                ' The donor country is kept as trimmed text with no
                                                ' check.
                                                objOutwardUpdatePermit.Outward.Certificate.GSPDonorCountry = xmlBase5.InnerText.Trim()
                                            Case "cac:CertificateDetail"

                                                ' At most two certificate details are kept; later
                                                ' ones are skipped. The sequence comes from
                                                ' cbc:SequenceNumeric in the reply, not from the
                                                ' position.
                                                If intCtrCertidetails < 2 Then
                                                    ' The new detail is reached through
                                                    ' intCtrCertidetails. That counter matches the
                                                    ' detail's index when CertificateDetails was empty
                                                    ' as this out:Certificate began.
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails.Add(New CertificateDetails())
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(intCtrCertidetails).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(intCtrCertidetails).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(intCtrCertidetails).UserID = strUserID
                                                    For Each xmlBase6 In xmlBase6Child
                                                        Select Case xmlBase6.Name
                                                            Case "cbc:SequenceNumeric"
                                                                ' Parsed as a whole number; empty or fractional text
                                                                ' throws and aborts the whole reply. Without this
                                                                ' element, the detail's sequence is left unset here.
                                                                objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(intCtrCertidetails).SequenceNumber = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                            Case "cbc:CertificateType"
                                                                objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(intCtrCertidetails).CertificateType = xmlBase6.InnerText.Trim()
                                                            Case "cbc:CopiesNumeric"
                                                                ' The number of copies must also be a whole number.
                                                                ' An empty cbc:CopiesNumeric throws in the same way.
                                                                objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(intCtrCertidetails).CopiesNumeric = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                        End Select
                                                    Next
                                                    intCtrCertidetails += 1
                                                End If
                                            Case "cbc:PreferenceContentPercent"
                                                ' The percent is parsed as a whole number, so "12.5"
                                                ' throws.
                                                objOutwardUpdatePermit.Outward.Certificate.PreferenceContentPercent = Convert.ToInt32(xmlBase5.InnerText.Trim())
                                            Case "cbc:CurrencyCode"
                                                ' The currency code is kept as trimmed text, with no
                                                ' check against a code list.
                                                objOutwardUpdatePermit.Outward.Certificate.CurrencyCode = xmlBase5.InnerText.Trim()
                                            Case "cbc:AdditionalCertificateDetails"
                                                ' Up to five additional certificate details; later
                                                ' ones are ignored.
                                                If intCtrOtherCertidetails < 5 Then
                                                    ' Additional details and transport details share the
                                                    ' CertificateDetailsOthers list. They are told apart
                                                    ' by DetailsType ADD or TRA, and each kind numbers
                                                    ' its own sequence from 1. Because the list is
                                                    ' shared, the new entry is reached through Count - 1
                                                    ' and not through either counter.
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Add(New CertificateDetailsOthers())
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = intCtrOtherCertidetails + 1
                                                    ' The whole trimmed text of the element becomes
                                                    ' DetailsItem, with no length cut.
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlBase5.InnerText.Trim()
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "ADD"
                                                    intCtrOtherCertidetails += 1
                                                End If
                                            Case "cbc:TransportDetails"
                                                ' Up to five transport details, counted apart from
                                                ' the additional details above.
                                                If intCtrTranCertidetails < 5 Then
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Add(New CertificateDetailsOthers())
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = intCtrTranCertidetails + 1
                                                    ' Transport details are stored exactly like
                                                    ' additional details, except for type TRA and their
                                                    ' own sequence numbering.
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlBase5.InnerText.Trim()
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "TRA"
                                                    intCtrTranCertidetails += 1
                                                End If
                                        End Select

                                    Next
                                    intCtrCertidetails = 0
                                    intCtrOtherCertidetails = 0
                                    intCtrTranCertidetails = 0
                                ' Cargo block. It fills the packing type, three location groups,
                                ' the transport equipment list and the blanket start date. intUEL
                                ' is zeroed when the block ends.
                                Case "out:Cargo"
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cbc:CargoPackingType"
                                                ' The packing type is kept as trimmed text. A repeat
                                                ' overwrites it.
                                                objOutwardUpdatePermit.Outward.Cargo.CargoPackingType = xmlBase5.InnerText.Trim()
                                            ' The location code and name are read by element name.
                                            ' The name is stored in ReleaseLocationNameAddress.
                                            Case "cac:ReleaseLocation"
                                                For Each xmlBase6 In xmlBase6Child
                                                    strMsgTag = xmlBase6.Name
                                                    Select Case strMsgTag
                                                        Case "cbc:LocationCode"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReleaseLocationCode = xmlBase6.InnerText.Trim()
                                                        Case "cbc:LocationName"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReleaseLocationNameAddress = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                            ' The receipt location uses the same two child names
                                            ' as the release location and stores them in the
                                            ' receipt fields.
                                            Case "cac:ReceiptLocation"
                                                For Each xmlBase6 In xmlBase6Child
                                                    strMsgTag = xmlBase6.Name
                                                    Select Case strMsgTag
                                                        Case "cbc:LocationCode"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReceiptLocationCode = xmlBase6.InnerText.Trim()
                                                        Case "cbc:LocationName"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReceiptLocationNameAddress = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                            ' Only the code is read for the storage location. A
                                            ' cbc:LocationName here is passed over.
                                            Case "cac:StorageLocation"
                                                For Each xmlBase6 In xmlBase6Child
                                                    strMsgTag = xmlBase6.Name
                                                    Select Case strMsgTag
                                                        Case "cbc:LocationCode"
                                                            objOutwardUpdatePermit.Outward.Cargo.StorageLocationCode = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                            Case "cac:TransportEquipment"
                                                ' One equipment record is added per
                                                ' cac:TransportEquipment, and its position counter
                                                ' advances once after the block.
                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments.Add(New CargoTransportEquipment())
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    strMsgTag = xmlBase6.Name
                                                    ' Text nodes report the name #text and are skipped,
                                                    ' so only element children set equipment fields.
                                                    If strMsgTag <> "#text" Then
                                                        ' Fields are written only while intUEL is below 99.
                                                        ' The 100th and later cac:TransportEquipment
                                                        ' elements in one out:Cargo still add a record, but
                                                        ' no field is set on it.
                                                        If intUEL < 99 Then
                                                            objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).UserID = strUserID
                                                            ' These four assignments run again for every element
                                                            ' child, so the position-based sequence is rewritten
                                                            ' each time. A cbc:SequenceNumeric value from the
                                                            ' reply therefore lasts only if no element child
                                                            ' follows it in the same equipment. Any later child
                                                            ' sets the sequence back to intUEL + 1.
                                                            objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).SequenceNumber = intUEL + 1

                                                            Select Case strMsgTag
                                                                Case "cbc:SequenceNumeric"
                                                                    ' A SequenceNumeric in the reply replaces the
                                                                    ' position-based sequence set just above. That
                                                                    ' default only stands when the element is absent.
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).SequenceNumber = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                                Case "cbc:EquipmentID"
                                                                    ' The equipment ID is kept as trimmed text.
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).EquipmentID = xmlBase6.InnerText.Trim()
                                                                Case "cbc:SizeTypeCode"
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).SizeTypeCode = String.Empty
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).SizeCode = String.Empty
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).TypeCode = String.Empty
                                                                    ' The size/type code is kept whole and also split.
                                                                    ' TypeCode is characters 1–3, and SizeCode is up to
                                                                    ' five characters from position 4. For a
                                                                    ' four-character code "ABCD", TypeCode is "ABC" and
                                                                    ' SizeCode is "D". Mid returns a shorter or empty
                                                                    ' string instead of throwing when the code is short.
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).TypeCode = Mid(xmlBase6.InnerText.Trim(), 1, 3)
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).SizeCode = Mid(xmlBase6.InnerText.Trim(), 4, 5)
                                                                    ' The full code is kept beside its split parts. For
                                                                    ' a nine-character code "ABCDEFGHI", TypeCode is
                                                                    ' "ABC", SizeCode is "DEFGH", and the last character
                                                                    ' survives only in SizeTypeCode.
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).SizeTypeCode = xmlBase6.InnerText.Trim()
                                                                Case "cbc:EquipmentWeightMeasureNumeric"
                                                                    ' The weight is parsed as a whole number, so a value
                                                                    ' such as "1500.5" throws and aborts the reply.
                                                                    objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                                Case "cac:TransportEquipmentSeal"
                                                                    For Each xmlBase7 In xmlBase7Child
                                                                        xmlBase8Child = xmlBase7.ChildNodes
                                                                        strMsgTag = xmlBase7.Name
                                                                        Select Case strMsgTag
                                                                            Case "cbc:SealID"
                                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(intUEL).TransportEquipmentSealID = xmlBase6.InnerText.Trim()
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        End If
                                                    End If
                                                Next
                                                ' The counter advances after every
                                                ' cac:TransportEquipment, matching the one Add per
                                                ' block, so the next block writes to the record that
                                                ' was added for it.
                                                intUEL += 1
                                            Case "cbc:BlanketStartDate"
                                                ' The blanket start date fills the exhibition
                                                ' temporary-import start. Only the first eight
                                                ' digits are read, as year, month and day.
                                                objOutwardUpdatePermit.Outward.Cargo.ExhibitionTemporaryImportPeriodStart = New DateTime(Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(6, 2)))
                                        End Select
                                    Next
                                    intUEL = 0

                                ' Transport block. Each cac:InwardTransport and
                                ' cac:OutwardTransport adds one Transport to a single list in
                                ' document order, so inward and outward legs can be interleaved in
                                ' that list.
                                Case "out:Transport"
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cac:InwardTransport"
                                                ' Transports are indexed by intItemCtr, the same
                                                ' counter out:Item uses. The index lines up with the
                                                ' entry just added only while intItemCtr equals
                                                ' Transports.Count. That holds when out:Transport is
                                                ' read before any out:Item in the declaration,
                                                ' because the counter is reset to zero when this
                                                ' block ends.
                                                objOutwardUpdatePermit.Outward.Transports.Add(New Transport())
                                                ' The keys and the direction are written before the
                                                ' children are read. A transport element with no
                                                ' children is still stored, with its keys and
                                                ' direction IN.
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).JobNumber = strJobNumber
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).CRNumber = strCRNumber
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).UserID = strUserID
                                                ' Inward and outward transports share one list.
                                                ' Direction IN or OU is what separates them.
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).Direction = "IN"

                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        ' The mode code, conveyance reference and transport
                                                        ' identifier sit one level deeper, under
                                                        ' cac:TransportMode. cbc:MAWBOUCROBLNumber sits
                                                        ' directly under cac:TransportMeans.
                                                        Case "cac:TransportMeans"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:ModeCode"
                                                                                    ' The mode code is kept as trimmed text.
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TransportModeCode = xmlBase8.InnerText.Trim()
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    ' The conveyance reference number is stored as
                                                                                    ' TransportID.
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TransportID = xmlBase8.InnerText.Trim()
                                                                                Case "cbc:TransportIdentifier"
                                                                                    ' The transport identifier is stored as VesselName.
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).VesselName = xmlBase8.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).MAWBOUCROBLNumber = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                        Case "cbc:ArrivalDate"
                                                            ' Date only, read from the first eight digits as
                                                            ' year, month and day; a shorter value throws.
                                                            objOutwardUpdatePermit.Outward.Transports(intItemCtr).ArrivalDate = New DateTime(Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(6, 2)))
                                                        Case "cbc:LoadingPort"
                                                            ' A loading port is read only for inward transports.
                                                            objOutwardUpdatePermit.Outward.Transports(intItemCtr).LoadingPort = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                                ' One increment per inward transport keeps
                                                ' intItemCtr pointing at the slot the next Transport
                                                ' will take.
                                                intItemCtr += 1
                                            ' Outward transports read the same transport means as
                                            ' inward ones. They also read additional vessel
                                            ' details, a departure date, a discharge port and a
                                            ' final destination country.
                                            Case "cac:OutwardTransport"
                                                objOutwardUpdatePermit.Outward.Transports.Add(New Transport())
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).JobNumber = strJobNumber
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).CRNumber = strCRNumber
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).UserID = strUserID
                                                ' OU marks the outward leg in the shared transport
                                                ' list.
                                                objOutwardUpdatePermit.Outward.Transports(intItemCtr).Direction = "OU"

                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:TransportMeans"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:ModeCode"
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TransportModeCode = xmlBase8.InnerText.Trim()
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TransportID = xmlBase8.InnerText.Trim()
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).VesselName = xmlBase8.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).MAWBOUCROBLNumber = xmlBase7.InnerText.Trim()

                                                                End Select
                                                            Next
                                                        ' Additional vessel information fills the vessel
                                                        ' type, tonnage, nationality, towing vessel details,
                                                        ' and the next and final loading ports of the same
                                                        ' Transport.
                                                        Case "cac:AdditionalVesselInformation"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:VesselType"
                                                                        ' The vessel type is kept as trimmed text.
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).VesselType = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:NetRegisterTonnage"
                                                                        ' The tonnage is parsed with the current culture,
                                                                        ' like other decimal values here.
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).NetRegisterTonnage = Convert.ToDouble(xmlBase7.InnerText.Trim())
                                                                    Case "cbc:VesselNationality"
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).VesselNationality = xmlBase7.InnerText.Trim()
                                                                    Case "cac:TowingVessel"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:ModeCode"
                                                                                    ' A ModeCode under the towing vessel writes the same
                                                                                    ' TransportModeCode as the one under TransportMeans.
                                                                                    ' Whichever appears later in the outward transport
                                                                                    ' wins.
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TransportModeCode = xmlBase8.InnerText.Trim()
                                                                                Case "cbc:VesselID"
                                                                                    ' The towing vessel's ID and name have their own
                                                                                    ' fields and leave the transport's own VesselName
                                                                                    ' untouched.
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TowingVesselID = xmlBase8.InnerText.Trim()
                                                                                Case "cbc:VesselName"
                                                                                    objOutwardUpdatePermit.Outward.Transports(intItemCtr).TowingVesselName = xmlBase8.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                    ' These loading ports belong to outward transports
                                                                    ' only. Inward transports use cbc:LoadingPort
                                                                    ' instead.
                                                                    Case "cbc:LoadingNextPort"
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).LoadingNextPort = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:LoadingFinalPort"
                                                                        objOutwardUpdatePermit.Outward.Transports(intItemCtr).LoadingFinalPort = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                        Case "cbc:DepartureDate"
                                                            ' Same eight-digit date layout as the arrival date.
                                                            objOutwardUpdatePermit.Outward.Transports(intItemCtr).DepartureDate = New DateTime(Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(6, 2)))
                                                        Case "cbc:DischargePort"
                                                            ' The discharge port is kept as trimmed text.
                                                            objOutwardUpdatePermit.Outward.Transports(intItemCtr).DischargePort = xmlBase6.InnerText.Trim()
                                                        Case "cbc:FinalDestinationCountry"
                                                            objOutwardUpdatePermit.Outward.Transports(intItemCtr).FinalDestinationCountry = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                                ' The same counter advances for outward transports,
                                                ' so inward and outward entries share one count.
                                                intItemCtr += 1
                                        End Select
                                    Next
                                    ' Resetting here lets the item list start writing at index 0
                                    ' after the transports have used this counter.
                                    intItemCtr = 0

                                ' Party block. Each recognised party element builds one Party and
                                ' appends it to Parties. A party element that appears twice
                                ' appends a second Party with the same key string.
                                Case "out:Party"
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cac:DeclarantParty"
                                                ' Each party element creates a fresh Party whose key
                                                ' is the job number, CR number and user followed by
                                                ' the two-letter party type. The same type code is
                                                ' also stored in Type.
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "DT")
                                                ' The key passed to the constructor joins the job
                                                ' number, CR number, user and type code with no
                                                ' separator. For J1, C2, U3 and a declarant, the key
                                                ' is J1C2U3DT. The same parts are then also written
                                                ' to separate fields.
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "DT"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        ' Declarant details come from cac:PersonInformation,
                                                        ' not from cac:PartyName. The code value is stored
                                                        ' as the IC number.
                                                        Case "cac:PersonInformation"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:CodeValue"
                                                                        ' A repeated cbc:CodeValue overwrites the earlier
                                                                        ' one, so the last value is kept.
                                                                        PartyMap.ICNumber = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:Name"
                                                                        ' Only the first non-empty name is kept for the
                                                                        ' declarant. Later names and empty names are
                                                                        ' ignored.
                                                                        If Len(PartyMap.Name1) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 0 Then
                                                                                PartyMap.Name1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cbc:Telephone"
                                                            ' The telephone number is read directly under the
                                                            ' declarant element and overwrites on repeat.
                                                            PartyMap.TelephoneNumber = xmlBase6.InnerText.Trim()
                                                    End Select
                                                Next
                                                ' The party is added after all its children are
                                                ' read. A declarant element with no children is
                                                ' still added, with its keys and type.
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Declaring agent. The identification ID becomes
                                            ' PartyCRNumber, and the first two cbc:Name values
                                            ' fill PartyName1 and PartyName2. A third name is
                                            ' dropped.
                                            Case "cac:DeclaringAgentParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "AE")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "AE"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:ID"
                                                                        ' A repeated ID overwrites the earlier one, so the
                                                                        ' last cbc:ID in the identification is kept.
                                                                        PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next

                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        ' A first name longer than 50 characters keeps only
                                                                        ' its first 50. A 60-character name stores
                                                                        ' characters 1 to 50 and loses 51 to 60.
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            ' Names longer than 50 characters are cut to their
                                                                            ' first 50 for this party type.
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 50)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 51, 50)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                ' The party is appended even when no identification
                                                ' or name was found.
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Freight forwarder. It is read the same way as the
                                            ' declaring agent: the identification ID, then up to
                                            ' two names with a 50-character cut on the first. It
                                            ' is stored under type FW.
                                            Case "cac:FreightForwarderParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "FW")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "FW"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:ID"
                                                                        PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next

                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 50)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 51, 50)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Inward carrier agent. The identification and names
                                            ' are handled as for the declaring agent and stored
                                            ' under type CG.
                                            Case "cac:InwardCarrierAgentParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "CG")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "CG"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:ID"
                                                                        PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next

                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 50)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 51, 50)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Importer. The identification and up to two names are
                                            ' handled as for the agents and stored under type IM.
                                            Case "cac:ImporterParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "IM")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "IM"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                ' An Equals test on the qualified name does the same
                                                                ' job as the Select Case the other parties use: only
                                                                ' cbc:ID is read.
                                                                If xmlBase7.Name.Equals("cbc:ID") Then
                                                                    PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            ' This party type keeps at most 35 characters of the
                                                                            ' first name, where several others keep 50.
                                                                            If Len(xmlBase7.InnerText.Trim()) > 35 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 35)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 35 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 36, 35)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Outward carrier agent. The identification and names
                                            ' are handled as for the inward carrier agent and
                                            ' stored under type CA.
                                            Case "cac:OutwardCarrierAgentParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "CA")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "CA"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                If xmlBase7.Name.Equals("cbc:ID") Then
                                                                    PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            ' A first name of 51 characters or more is cut to
                                                                            ' 50. A name of exactly 50 characters is stored
                                                                            ' whole.
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 50)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 51, 50)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Exporter. The identification and names sit one level
                                            ' deeper, under cac:PartyDetail. The address fields
                                            ' come from cac:AddressLine.
                                            Case "cac:ExporterParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "EX")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "EX"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyDetail"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:ID"
                                                                                    PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                            End Select
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:Name"
                                                                                    If Len(PartyMap.PartyName1) <= 0 Then
                                                                                        ' Exporter names are cut at 35 characters. A
                                                                                        ' 40-character first name keeps characters 1 to 35.
                                                                                        If Len(xmlBase8.InnerText.Trim()) > 35 Then
                                                                                            PartyMap.PartyName1 = Mid(xmlBase8.InnerText.Trim(), 1, 35)
                                                                                        Else
                                                                                            PartyMap.PartyName1 = xmlBase8.InnerText.Trim()
                                                                                        End If
                                                                                    ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                                        If Len(xmlBase8.InnerText.Trim()) > 35 Then
                                                                                            PartyMap.PartyName2 = Mid(xmlBase8.InnerText.Trim(), 36, 35)
                                                                                        Else
                                                                                            PartyMap.PartyName2 = xmlBase8.InnerText.Trim()
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        ' Address children are read by name. Lines fill two
                                                        ' slots, and the other fields overwrite on repeat.
                                                        Case "cac:AddressLine"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                strMsgTag = xmlBase7.Name
                                                                Select Case strMsgTag
                                                                    Case "cbc:Line"
                                                                        ' The first two cbc:Line elements fill the two
                                                                        ' address lines; a third and later lines are
                                                                        ' dropped. An empty line leaves its slot free for
                                                                        ' the next one.
                                                                        If Len(PartyMap.PartyAddress1) <= 0 Then
                                                                            PartyMap.PartyAddress1 = xmlBase7.InnerText.Trim()
                                                                        ElseIf Len(PartyMap.PartyAddress2) <= 0 Then
                                                                            PartyMap.PartyAddress2 = xmlBase7.InnerText.Trim()
                                                                        End If
                                                                    ' The city, subdivision code, subdivision name,
                                                                    ' postal zone and country code each overwrite on
                                                                    ' repeat. The last occurrence in cac:AddressLine is
                                                                    ' kept.
                                                                    Case "cbc:CityName"
                                                                        PartyMap.CityName = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentityCode"
                                                                        PartyMap.CountrySubentityCode = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentity"
                                                                        PartyMap.CountrySubentity = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:PostalZone"
                                                                        PartyMap.PostalZone = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountryCode"
                                                                        PartyMap.CountryCode = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)

                                            ' Consignee. There is no identification case here.
                                            ' Only the names, with a 35-character cut, and the
                                            ' address fields are read.
                                            Case "cac:ConsigneeParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "CN")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "CN"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 35 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 35)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 35 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 36, 35)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If

                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                strMsgTag = xmlBase7.Name
                                                                Select Case strMsgTag
                                                                    Case "cbc:Line"
                                                                        If Len(PartyMap.PartyAddress1) <= 0 Then
                                                                            PartyMap.PartyAddress1 = xmlBase7.InnerText.Trim()
                                                                        ElseIf Len(PartyMap.PartyAddress2) <= 0 Then
                                                                            PartyMap.PartyAddress2 = xmlBase7.InnerText.Trim()
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        PartyMap.CityName = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentityCode"
                                                                        PartyMap.CountrySubentityCode = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentity"
                                                                        PartyMap.CountrySubentity = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:PostalZone"
                                                                        PartyMap.PostalZone = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountryCode"
                                                                        PartyMap.CountryCode = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' End user. Names are read with a 50-character cut,
                                            ' and the address fields match the consignee's. No
                                            ' identification is read.
                                            Case "cac:EndUserParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "UC")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "UC"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyName"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cbc:Name"
                                                                        If Len(PartyMap.PartyName1) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName1 = Mid(xmlBase7.InnerText.Trim(), 1, 50)
                                                                            Else
                                                                                PartyMap.PartyName1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                            If Len(xmlBase7.InnerText.Trim()) > 50 Then
                                                                                PartyMap.PartyName2 = Mid(xmlBase7.InnerText.Trim(), 51, 50)
                                                                            Else
                                                                                PartyMap.PartyName2 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                strMsgTag = xmlBase7.Name
                                                                Select Case strMsgTag
                                                                    Case "cbc:Line"
                                                                        If Len(PartyMap.PartyAddress1) <= 0 Then
                                                                            PartyMap.PartyAddress1 = xmlBase7.InnerText.Trim()
                                                                        ElseIf Len(PartyMap.PartyAddress2) <= 0 Then
                                                                            PartyMap.PartyAddress2 = xmlBase7.InnerText.Trim()
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        PartyMap.CityName = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentityCode"
                                                                        PartyMap.CountrySubentityCode = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentity"
                                                                        PartyMap.CountrySubentity = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:PostalZone"
                                                                        PartyMap.PostalZone = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountryCode"
                                                                        PartyMap.CountryCode = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                            ' Manufacturer. It is read like the exporter: the
                                            ' identification and names sit under cac:PartyDetail,
                                            ' with a 35-character cut on names.
                                            Case "cac:ManufacturerParty"
                                                PartyMap = New Party(strJobNumber & strCRNumber & strUserID & "MF")
                                                PartyMap.JobNumber = strJobNumber
                                                PartyMap.CRNumber = strCRNumber
                                                PartyMap.UserID = strUserID
                                                PartyMap.Type = "MF"
                                                For Each xmlBase6 In xmlBase6Child
                                                    xmlBase7Child = xmlBase6.ChildNodes
                                                    Select Case xmlBase6.Name
                                                        Case "cac:PartyDetail"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                xmlBase8Child = xmlBase7.ChildNodes
                                                                Select Case xmlBase7.Name
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:ID"
                                                                                    PartyMap.PartyCRNumber = xmlBase7.InnerText.Trim()
                                                                            End Select
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlBase8 In xmlBase8Child
                                                                            xmlBase8Sub = xmlBase8.ChildNodes
                                                                            Select Case xmlBase8.Name
                                                                                Case "cbc:Name"
                                                                                    If Len(PartyMap.PartyName1) <= 0 Then
                                                                                        If Len(xmlBase8.InnerText.Trim()) > 35 Then
                                                                                            PartyMap.PartyName1 = Mid(xmlBase8.InnerText.Trim(), 1, 35)
                                                                                        Else
                                                                                            PartyMap.PartyName1 = xmlBase8.InnerText.Trim()
                                                                                        End If
                                                                                    ElseIf Len(PartyMap.PartyName2) <= 0 Then
                                                                                        If Len(xmlBase8.InnerText.Trim()) > 35 Then
                                                                                            PartyMap.PartyName2 = Mid(xmlBase8.InnerText.Trim(), 36, 35)
                                                                                        Else
                                                                                            PartyMap.PartyName2 = xmlBase8.InnerText.Trim()
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlBase7 In xmlBase7Child
                                                                strMsgTag = xmlBase7.Name
                                                                Select Case strMsgTag
                                                                    Case "cbc:Line"
                                                                        If Len(PartyMap.PartyAddress1) <= 0 Then
                                                                            PartyMap.PartyAddress1 = xmlBase7.InnerText.Trim()
                                                                        ElseIf Len(PartyMap.PartyAddress2) <= 0 Then
                                                                            PartyMap.PartyAddress2 = xmlBase7.InnerText.Trim()
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        PartyMap.CityName = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentityCode"
                                                                        PartyMap.CountrySubentityCode = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountrySubentity"
                                                                        PartyMap.CountrySubentity = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:PostalZone"
                                                                        PartyMap.PostalZone = xmlBase7.InnerText.Trim()
                                                                    Case "cbc:CountryCode"
                                                                        PartyMap.CountryCode = xmlBase7.InnerText.Trim()
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                ' The party is appended after all its children are
                                                ' read, as with every other party type.
                                                objOutwardUpdatePermit.Outward.Parties.Add(PartyMap)
                                        End Select
                                    Next
                                Case "cac:Licence"
                                    ' At most five licences are stored, numbered 1 to 5. The
                                    ' counter still advances past five, so later licences are
                                    ' skipped, not reused.
                                    If intLicenseCtr < 5 Then
                                        ' The new licence is reached through Count - 1. It is
                                        ' found wherever it sits in the list, independent of
                                        ' intLicenseCtr.
                                        objOutwardUpdatePermit.Outward.Licences.Add(New Licence())
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).JobNumber = strJobNumber
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).CRNumber = strCRNumber
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).UserID = strUserID
                                        ' The whole text of the Licence element becomes the ID,
                                        ' including the text of any child elements.
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).IDNumber = xmlBase4.InnerText.Trim()
                                        ' The sequence comes from the licence's position among all
                                        ' cac:Licence elements. The third licence gets 3.
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).SequenceNumber = intLicenseCtr + 1
                                    End If
                                    ' The counter advances for every licence, including ones past
                                    ' the limit that are not stored.
                                    intLicenseCtr = intLicenseCtr + 1

                                Case "cac:SupportingDocumentReference"
                                    ' At most ten supporting documents are kept; later ones are
                                    ' skipped.
                                    If intUCRCtr < 10 Then
                                        ' The document record is filled completely before it is
                                        ' added, so one without DocumentID or Filename is still
                                        ' added with those fields unset.
                                        Dim docM As New SupportingDocRef()
                                        docM.JobNumber = strJobNumber
                                        docM.CRNumber = strCRNumber
                                        docM.UserID = strUserID
                                        docM.SequenceNumber = intUCRCtr + 1
                                        ' Only cbc:DocumentID and cbc:Filename are read. A repeat
                                        ' of either overwrites the earlier value.
                                        For Each xmlBase5 In xmlBase5Child

                                            Select Case xmlBase5.Name
                                                Case "cbc:DocumentID"
                                                    docM.DocumentID = xmlBase5.InnerText.Trim()
                                                Case "cbc:Filename"
                                                    docM.FileName = xmlBase5.InnerText.Trim()
                                            End Select
                                        Next
                                        objOutwardUpdatePermit.Outward.SupportingDocRefs.Add(docM)
                                        intUCRCtr = intUCRCtr + 1
                                    End If
                                Case "out:Item"
                                    ' At most 50 items are read; any later out:Item is skipped
                                    ' entirely. intItemCtr advances only for items that are kept.
                                    If intItemCtr < 50 Then
                                        ' The item is added first and then reached through
                                        ' intItemCtr. The item's own SequenceNumber comes only
                                        ' from cbc:ItemSequenceNumeric.
                                        objOutwardUpdatePermit.Outward.Items.Add(New Item())
                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).JobNumber = strJobNumber
                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).CRNumber = strCRNumber
                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).UserID = strUserID
                                        For Each xmlBase5 In xmlBase5Child
                                            xmlBase6Child = xmlBase5.ChildNodes
                                            Select Case xmlBase5.Name
                                                Case "cbc:ItemSequenceNumeric"
                                                    ' The reply's own item sequence is stored here. The
                                                    ' child records of this item are linked by position
                                                    ' (intItemCtr + 1) instead.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).SequenceNumber = Convert.ToInt32(xmlBase5.InnerText.Trim())
                                                Case "cbc:ItemHarmonizedSystemCode"
                                                    ' The HS code is kept as trimmed text.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).HSCode = xmlBase5.InnerText.Trim()
                                                Case "cbc:GoodsDescription"
                                                    ' Each cbc:GoodsDescription becomes its own
                                                    ' description record of type GDS. Its text is split
                                                    ' into 50-character slices, up to eleven of them
                                                    ' (550 characters); anything beyond that is not
                                                    ' stored. For a 120-character text, Description1
                                                    ' holds characters 1–50, Description2 holds 51–100
                                                    ' and Description3 holds 101–120.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions.Add(New ItemDescription())
                                                    ' Type GDS separates goods descriptions from the CDS
                                                    ' certificate descriptions built further down.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).DescriptionType = "GDS"
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).UserID = strUserID
                                                    ' ItemNumber is the item's position in this reply
                                                    ' counted from 1, not cbc:ItemSequenceNumeric. An
                                                    ' item whose reply sequence differs still links its
                                                    ' descriptions by position.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).ItemNumber = intItemCtr + 1

                                                    ' The record was just created, so each DescriptionN
                                                    ' test below finds the slot empty. Whether a slice
                                                    ' is written depends only on the text length.
                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description1) <= 0 Then
                                                        ' Each slot block writes the same SequenceNumber.
                                                        ' The description is therefore numbered by its order
                                                        ' among this item's cbc:GoodsDescription elements:
                                                        ' the second one gets 2.
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 50 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description1 = Mid(xmlBase5.InnerText.Trim(), 1, 50)
                                                        Else
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description1 = xmlBase5.InnerText.Trim()
                                                        End If

                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description2) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 51 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description2 = Mid(xmlBase5.InnerText.Trim(), 51, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description3) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        ' For a 130-character description, this slot stores
                                                        ' characters 101 to 130.
                                                        If Len(xmlBase5.InnerText.Trim()) > 101 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description3 = Mid(xmlBase5.InnerText.Trim(), 101, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description4) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 151 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description4 = Mid(xmlBase5.InnerText.Trim(), 151, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description5) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 201 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description5 = Mid(xmlBase5.InnerText.Trim(), 201, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description6) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 251 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description6 = Mid(xmlBase5.InnerText.Trim(), 251, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description7) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 301 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description7 = Mid(xmlBase5.InnerText.Trim(), 301, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description8) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 351 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description8 = Mid(xmlBase5.InnerText.Trim(), 351, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description9) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 401 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description9 = Mid(xmlBase5.InnerText.Trim(), 401, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description10) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 451 Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description10 = Mid(xmlBase5.InnerText.Trim(), 451, 50)
                                                        End If
                                                    End If

                                                    If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description11) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).SequenceNumber = intItemDescCtr + 1
                                                        If Len(xmlBase5.InnerText.Trim()) > 501 Then
                                                            ' The eleventh slot starts at character 501. A
                                                            ' 560-character description stores characters 501 to
                                                            ' 550 here and drops 551 to 560.
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemDescriptions(intItemDescCtr).Description11 = Mid(xmlBase5.InnerText.Trim(), 501, 50)
                                                        End If
                                                    End If



                                                    ' The counter advances once per goods description,
                                                    ' so the next one gets its own record and the next
                                                    ' sequence.
                                                    intItemDescCtr = intItemDescCtr + 1
                                                ' Quantities are parsed as Double using the current
                                                ' culture, and empty text throws. Each quantity has
                                                ' its own unit field, filled from the first
                                                ' attribute.
                                                Case "cac:ItemQuantity"
                                                    For Each xmlBase6 In xmlBase6Child
                                                        xmlBase7Child = xmlBase6.ChildNodes
                                                        Select Case xmlBase6.Name
                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                ' The harmonized system quantity becomes the item
                                                                ' quantity.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                                ' The unit is read only from the first attribute and
                                                                ' only when that attribute is named unitCode. An
                                                                ' element with no attributes leaves it unset, and a
                                                                ' unitCode given as a later attribute is not read.
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:TotalDutiableQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).TotalDutiableQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).TotalDutiableUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:DutiableQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).DutiableQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).DutiableUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:AlcoholPercent"
                                                                ' No unit attribute is read for the alcohol percent.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).AlcoholPercentQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                        End Select
                                                    Next
                                                Case "cbc:OriginCountry"
                                                    ' The origin country is kept as trimmed text.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).CountryOrigin = xmlBase5.InnerText.Trim()
                                                Case "cac:TransactionValue"
                                                    For Each xmlBase6 In xmlBase6Child
                                                        ' Only cbc:ItemCIFFOBValue is read from the
                                                        ' transaction value; other children are ignored.
                                                        If xmlBase6.Name = "cbc:ItemCIFFOBValue" Then
                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).CIFFOBAmount = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                        End If
                                                    Next
                                                Case "cac:CASCProduct"
                                                    ' At most five CASC products per item; later ones
                                                    ' are skipped.
                                                    If intSCProductCtr < 5 Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts.Add(New ItemCASCProduct())
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).JobNumber = strJobNumber
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).CRNumber = strCRNumber
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).UserID = strUserID
                                                        ' ItemNumber links the product to its item by
                                                        ' position in the reply (intItemCtr + 1), not by
                                                        ' cbc:ItemSequenceNumeric.
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemNumber = intItemCtr + 1
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).SequenceNumber = intSCProductCtr + 1
                                                        For Each xmlBase6 In xmlBase6Child
                                                            xmlBase7Child = xmlBase6.ChildNodes
                                                            Select Case xmlBase6.Name
                                                                Case "cbc:CASCProductCode"
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).CASCProductCode = xmlBase6.InnerText.Trim()
                                                                Case "cbc:CASCProductQuantity"
                                                                    ' The quantity is parsed as a Double. Its unit comes
                                                                    ' from the first attribute when that attribute is
                                                                    ' named unitCode, as for item quantities.
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).CASCProductQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                                    If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).CASCProductUOM = xmlBase6.Attributes(0).Value
                                                                    End If
                                                                Case "cac:AdditionalCASCIdentification"
                                                                    ' Additional identifications are capped at 50 per
                                                                    ' CASC product. SequenceNumber repeats the parent
                                                                    ' product's number, and AdditionalSequenceNumber
                                                                    ' numbers the identification within that product.
                                                                    If intSCProductAdditionalCtr < 50 Then
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional())
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).JobNumber = strJobNumber
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).CRNumber = strCRNumber
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).UserID = strUserID
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).ItemNumber = intItemCtr + 1
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).SequenceNumber = intSCProductCtr + 1
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).AdditionalSequenceNumber = intSCProductAdditionalCtr + 1
                                                                        ' The product code is copied from what has been read
                                                                        ' so far for this CASC product, so
                                                                        ' cbc:CASCProductCode must come before
                                                                        ' cac:AdditionalCASCIdentification. Trim is called
                                                                        ' on the copied value.
                                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).CASCProductCode = objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).CASCProductCode.Trim()
                                                                        For Each xmlBase7 In xmlBase7Child
                                                                            xmlBase8Child = xmlBase7.ChildNodes
                                                                            strMsgTag = xmlBase7.Name
                                                                            Select Case strMsgTag
                                                                                ' The three CASC code slots are filled by element
                                                                                ' name, in any order. A repeated name overwrites the
                                                                                ' earlier value.
                                                                                Case "cbc:CASCCodeOne"
                                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).CASCCodeOne = xmlBase7.InnerText.Trim()
                                                                                Case "cbc:CASCCodeTwo"
                                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).CASCCodeTwo = xmlBase7.InnerText.Trim()
                                                                                Case "cbc:CASCCodeThree"
                                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr).CASCCodeThree = xmlBase7.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                        intSCProductAdditionalCtr += 1
                                                                    End If
                                                                ' End-use lines write to the identification read
                                                                ' most recently for this product, at
                                                                ' intSCProductAdditionalCtr - 1. At least one
                                                                ' cac:AdditionalCASCIdentification must therefore
                                                                ' come before cac:EndUseDescription. Only the first
                                                                ' non-empty cbc:EndUseLine is stored.
                                                                Case "cac:EndUseDescription"
                                                                    For Each xmlBase7 In xmlBase7Child
                                                                        xmlBase8Child = xmlBase7.ChildNodes
                                                                        If xmlBase7.Name.Equals("cbc:EndUseLine") Then
                                                                            If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr - 1).EndUseDescription1) <= 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCASCProducts(intSCProductCtr).ItemCASCProductAdditionals(intSCProductAdditionalCtr - 1).EndUseDescription1 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                    Next
                                                            End Select
                                                        Next
                                                        ' Additional identifications restart at index 0 for
                                                        ' the next CASC product.
                                                        intSCProductAdditionalCtr = 0
                                                        ' The counter advances only for stored products. The
                                                        ' sixth and later cac:CASCProduct elements of an
                                                        ' item are skipped without changing the count.
                                                        intSCProductCtr += 1
                                                    End If
                                                Case "cbc:BrandName"
                                                    ' The brand name is kept as trimmed text.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).BrandName = xmlBase5.InnerText.Trim()
                                                Case "cbc:ModelDescription"
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ModelDescription = xmlBase5.InnerText.Trim()
                                                Case "cbc:DangerousGoodsIndicator"
                                                    ' Only the exact lowercase text "true" sets the flag
                                                    ' to Y. Any other value, including "TRUE" or
                                                    ' "false", leaves it unchanged.
                                                    If xmlBase5.InnerText.Trim() = "true" Then
                                                        objOutwardUpdatePermit.Outward.Items(intItemCtr).DangerousGoodsIndicator = "Y"
                                                    End If
                                                ' There are four pack levels, from outer to inmost.
                                                ' Each has a whole-number quantity and an optional
                                                ' unit taken from the first attribute.
                                                Case "cac:PackingDescription"
                                                    For Each xmlBase6 In xmlBase6Child
                                                        xmlBase7Child = xmlBase6.ChildNodes
                                                        strMsgTag = xmlBase6.Name
                                                        Select Case strMsgTag
                                                            Case "cbc:OuterPackQuantity"
                                                                ' Pack quantities are whole numbers. Text such as
                                                                ' "2.5" or an empty value throws. The unit follows
                                                                ' the same first-attribute rule as the item
                                                                ' quantities.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).OuterPackQuantity = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).OuterPackUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:InPackQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).InPackQuantity = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).InPackUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:InnerPackQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).InnerPackQuantity = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).InnerPackUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:InmostPackQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).InmostPackQuantity = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).InmostPackUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                        End Select
                                                    Next
                                                ' The limit is tested once, as each
                                                ' cac:ShippingMarksInformation starts, and every
                                                ' cbc:ShippingMarks inside an accepted block is
                                                ' added. Marks are numbered 1, 2, 3 across all the
                                                ' blocks of the item.
                                                Case "cac:ShippingMarksInformation"
                                                    If intMarksCtr < 31 Then
                                                        For Each xmlBase6 In xmlBase6Child
                                                            xmlBase7Child = xmlBase6.ChildNodes
                                                            strMsgTag = xmlBase6.Name
                                                            Select Case strMsgTag
                                                                Case "cbc:ShippingMarks"
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers())
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers(intMarksCtr).JobNumber = strJobNumber
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers(intMarksCtr).CRNumber = strCRNumber
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers(intMarksCtr).UserID = strUserID
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers(intMarksCtr).ItemNumber = intItemCtr + 1
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers(intMarksCtr).SequenceNumber = intMarksCtr + 1
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemMarksAndNumbers(intMarksCtr).MarksAndNumbers = xmlBase6.InnerText.Trim()
                                                                    intMarksCtr += 1
                                                            End Select
                                                        Next
                                                    End If
                                                ' The current lot, previous lot and marking
                                                ' overwrite on repeat. No count or limit applies.
                                                Case "cac:LotIdentification"
                                                    For Each xmlBase6 In xmlBase6Child
                                                        xmlBase7Child = xmlBase6.ChildNodes
                                                        strMsgTag = xmlBase6.Name
                                                        Select Case strMsgTag
                                                            Case "cbc:CurrentLotNumber"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).CurrentLotNumber = xmlBase6.InnerText.Trim()
                                                            Case "cbc:PreviousLotNumber"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).PreviousLotNumber = xmlBase6.InnerText.Trim()
                                                            Case "cbc:Marking"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).Marking = xmlBase6.InnerText.Trim()
                                                        End Select
                                                    Next
                                                Case "cbc:InHAWBHUCRHBLNumber"
                                                    ' The inward and outward house numbers are kept as
                                                    ' trimmed text in separate fields.
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).InHAWBHUCRHBLNumber = xmlBase5.InnerText.Trim()
                                                Case "cbc:OutHAWBHUCRHBLNumber"
                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).OutHAWBHUCRHBLNumber = xmlBase5.InnerText.Trim()
                                                ' Item certificate fields go to the item's single
                                                ' ItemCertificate object. Only its descriptions form
                                                ' a list, capped at ten per certificate.
                                                Case "cac:ItemCertificate"
                                                    For Each xmlBase6 In xmlBase6Child
                                                        xmlBase7Child = xmlBase6.ChildNodes
                                                        strMsgTag = xmlBase6.Name
                                                        Select Case strMsgTag
                                                            Case "cbc:ItemCertificateQuantity"
                                                                ' The certificate quantity is a Double. Its unit
                                                                ' follows the same first-attribute rule as the other
                                                                ' quantities.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemCertificateQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemCertificateUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemValue"
                                                                ' The item value is parsed as a Double using the
                                                                ' current culture.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemValue = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                            Case "cac:ItemCertificateDescription"
                                                                ' At most ten certificate descriptions per item
                                                                ' certificate, each of type CDS.
                                                                If intItemCertiDescCtr < 10 Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions.Add(New ItemCertificateDescription())
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).JobNumber = strJobNumber
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).CRNumber = strCRNumber
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).UserID = strUserID
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).SequenceNumber = intItemCertiDescCtr + 1
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).ItemNumber = intItemCtr + 1
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).DescriptionType = "CDS"
                                                                    For Each xmlBase7 In xmlBase7Child
                                                                        ' Up to five cbc:Line elements fill Description1 to
                                                                        ' Description5 in order; a sixth is dropped.
                                                                        If xmlBase7.Name.Equals("cbc:Line") Then
                                                                            If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description1) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description1 = xmlBase7.InnerText.Trim()
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description2) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description2 = xmlBase7.InnerText.Trim()
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description3) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description3 = xmlBase7.InnerText.Trim()
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description4) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description4 = xmlBase7.InnerText.Trim()
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description5) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemDescriptions(intItemCertiDescCtr).Description5 = xmlBase7.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    ' The counter advances once per certificate
                                                                    ' description element, even for one with no cbc:Line
                                                                    ' child. Such a description is stored with only its
                                                                    ' keys, sequence and type.
                                                                    intItemCertiDescCtr = intItemCertiDescCtr + 1
                                                                End If
                                                            Case "cbc:ManufacturerCostDate"
                                                                ' Eight-digit year, month and day; any time part is
                                                                ' ignored.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ManufacturingCostDate = New DateTime(Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(6, 2)))
                                                            Case "cbc:TextileCategoryCode"
                                                                ' The textile category code is kept as trimmed text.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.TextileCategoryCode = xmlBase6.InnerText.Trim()
                                                            Case "cbc:TextileQuotaQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.TextileQuotaQuantity = Convert.ToDouble(xmlBase6.InnerText.Trim())
                                                                If xmlBase6.Attributes.Count > 0 AndAlso xmlBase6.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.TextileQuotaUOM = xmlBase6.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemInvoiceNumber"
                                                                ' The invoice number is kept as trimmed text.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemInvoiceNumber = xmlBase6.InnerText.Trim()
                                                            Case "cbc:ItemInvoiceDate"
                                                                ' Eight-digit year, month and day; a shorter value
                                                                ' throws.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ItemInvoiceDate = New DateTime(Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase6.InnerText.Trim().Substring(6, 2)))
                                                            Case "cbc:OriginCriterion"
                                                                ' Up to three origin criteria fill slots 1 to 3 in
                                                                ' order; later ones are dropped.
                                                                If Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.OriginCriterion1) = 0 Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.OriginCriterion1 = xmlBase6.InnerText.Trim()
                                                                ElseIf Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.OriginCriterion2) = 0 Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.OriginCriterion2 = xmlBase6.InnerText.Trim()
                                                                ElseIf Len(objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.OriginCriterion3) = 0 Then
                                                                    objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.OriginCriterion3 = xmlBase6.InnerText.Trim()
                                                                End If
                                                            Case "cbc:HarmonizedSystemCode"
                                                                ' The certificate HS code is held separately from
                                                                ' the item's own HSCode.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.CertificateHSCode = xmlBase6.InnerText.Trim()
                                                            Case "cbc:ContentPercent"
                                                                ' Content percent is a whole number; a value such as
                                                                ' "12.5" throws.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).ItemCertificate.ContentPercent = Convert.ToInt32(xmlBase6.InnerText.Trim())
                                                        End Select
                                                    Next
                                                    ' Certificate descriptions restart at 1 for the next
                                                    ' cac:ItemCertificate.
                                                    intItemCertiDescCtr = 0
                                                ' Tariff children fill fields on the item itself,
                                                ' not a separate record: the preferential code, the
                                                ' tax percent and amount, and two duty groups.
                                                Case "cac:Tariff"
                                                    For Each xmlBase6 In xmlBase6Child
                                                        xmlBase7Child = xmlBase6.ChildNodes
                                                        strMsgTag = xmlBase6.Name
                                                        Select Case strMsgTag
                                                            ' The tag literal is matched exactly as spelled
                                                            ' here.
                                                            Case "cbc:PerferentialCode"
                                                                ' The preferential code is kept as trimmed text.
                                                                objOutwardUpdatePermit.Outward.Items(intItemCtr).PreferentialCode = xmlBase6.InnerText.Trim()
                                                            Case "cac:GoodsAndServicesTax"
                                                                For Each xmlBase7 In xmlBase7Child
                                                                    strMsgTag = xmlBase7.Name
                                                                    Select Case strMsgTag
                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                            ' The tax percent is parsed as a whole number, so a
                                                                            ' fractional rate throws. The tax amount on the next
                                                                            ' case may be fractional.
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).GoodsServicesTaxPercent = Convert.ToInt32(xmlBase7.InnerText.Trim())
                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).GoodsServicesTaxAmount = Convert.ToDouble(xmlBase7.InnerText.Trim())
                                                                    End Select
                                                                Next
                                                            Case "cac:ExciseDuty"
                                                                For Each xmlBase7 In xmlBase7Child
                                                                    strMsgTag = xmlBase7.Name
                                                                    Select Case strMsgTag
                                                                        ' Excise and customs duty use the same child names.
                                                                        ' Only the enclosing element decides which item
                                                                        ' fields receive the values.
                                                                        Case "cbc:DutyRate"
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ExciseDutyRateValue = Convert.ToDouble(xmlBase7.InnerText.Trim())
                                                                        Case "cbc:DutyRateUnit"
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ExciseDutyRateUOM = xmlBase7.InnerText.Trim()
                                                                        Case "cbc:DutyAmount"
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).ExciseDutyRateAmount = Convert.ToDouble(xmlBase7.InnerText.Trim())
                                                                    End Select
                                                                Next
                                                            Case "cac:CustomsDuty"
                                                                For Each xmlBase7 In xmlBase7Child
                                                                    strMsgTag = xmlBase7.Name
                                                                    Select Case strMsgTag
                                                                        Case "cbc:DutyRate"
                                                                            ' The customs duty rate and amount are parsed as
                                                                            ' Doubles. The rate unit is kept as text.
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).CustomsDutyRateValue = Convert.ToDouble(xmlBase7.InnerText.Trim())
                                                                        Case "cbc:DutyRateUnit"
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).CustomsDutyRateUOM = xmlBase7.InnerText.Trim()
                                                                        Case "cbc:DutyAmount"
                                                                            objOutwardUpdatePermit.Outward.Items(intItemCtr).CustomsDutyRateAmount = Convert.ToDouble(xmlBase7.InnerText.Trim())
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        intAmendmentReasonsCtr = 0
                                        ' Per-item counters restart so descriptions, marks,
                                        ' certificate lines and CASC products number from 1 within
                                        ' each item.
                                        intItemDescCtr = 0
                                        intMarksCtr = 0
                                        intItemCertiDescCtr = 0
                                        intSCProductCtr = 0
                                        intSCProductAdditionalCtr = 0
                                        ' intItemCtr advances only when the item is complete.
                                        ' Every child record above therefore uses the same index
                                        ' and the same ItemNumber.
                                        intItemCtr += 1
                                    End If
                                ' Summary totals. The item count is parsed as a whole number; the
                                ' CIFFOB total, outer packs and gross weight are parsed as Double.
                                ' The totals are stored as sent and not checked against the items
                                ' read above.
                                Case "out:Summary"
                                    For Each xmlBase5 In xmlBase5Child
                                        xmlBase6Child = xmlBase5.ChildNodes
                                        Select Case xmlBase5.Name
                                            Case "cbc:NumberOfItems"
                                                ' The count is taken from the reply. The 50-item cap
                                                ' above does not change it.
                                                objOutwardUpdatePermit.Outward.Summary.NumberOfItems = Convert.ToInt32(xmlBase5.InnerText.Trim())
                                            Case "cbc:TotalCIFFOBValue"
                                                objOutwardUpdatePermit.Outward.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlBase5.InnerText.Trim())
                                            Case "cbc:TotalOuterPack"
                                                objOutwardUpdatePermit.Outward.Summary.TotalOuterPackValue = Convert.ToDouble(xmlBase5.InnerText.Trim())
                                                ' The units for outer packs and gross weight come
                                                ' from the first attribute, and only when that
                                                ' attribute is named unitCode.
                                                If xmlBase5.Attributes.Count > 0 AndAlso xmlBase5.Attributes(0).Name = "unitCode" Then
                                                    objOutwardUpdatePermit.Outward.Summary.TotalOuterPackUOM = xmlBase5.Attributes(0).Value
                                                End If
                                            Case "cbc:TotalGrossWeight"
                                                objOutwardUpdatePermit.Outward.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlBase5.InnerText.Trim())
                                                If xmlBase5.Attributes.Count > 0 AndAlso xmlBase5.Attributes(0).Name = "unitCode" Then
                                                    objOutwardUpdatePermit.Outward.Summary.TotalGrossWeightUOM = xmlBase5.Attributes(0).Value
                                                End If
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "cac:OriginalDateDetails"
                        ' Iterates the same children as xmlBase4Child; only the two date elements
                        ' are read.
                        For Each xmlBase4 In xmlBase3.ChildNodes
                            xmlBase5Child = xmlBase4.ChildNodes
                            Select Case xmlBase4.Name
                                Case "cbc:DateReceived"
                                    ' Same fourteen-digit local-time layout as the submission
                                    ' date-time. Without this element dtDateReceived stays at
                                    ' DateTime.MinValue.
                                    dtDateReceived = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:DateSubmitted"
                                    ' dtApprovalDate comes from cbc:DateSubmitted and is later
                                    ' written as the message's DateSubmitted.
                                    dtApprovalDate = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                            End Select
                        Next
                    Case "cac:Permit"
                        ' Permit keys are set before its children are read, so they are present
                        ' even when the permit carries no other values.
                        objOutwardUpdatePermit.Permit.JobNumber = strJobNumber
                        objOutwardUpdatePermit.Permit.CRNumber = strCRNumber
                        objOutwardUpdatePermit.Permit.UserID = strUserID
                        For Each xmlBase4 In xmlBase3.ChildNodes
                            xmlBase5Child = xmlBase4.ChildNodes
                            Select Case xmlBase4.Name
                                Case "cbc:PermitNumber"
                                    objOutwardUpdatePermit.Permit.PermitNumber = xmlBase4.InnerText.Trim()
                                    ' The permit number also replaces UpdatePermitNumber. If
                                    ' cac:Permit comes after cac:Update in the reply, the value
                                    ' from cac:Update is overwritten by this one.
                                    objOutwardUpdatePermit.UpdateOutward.UpdatePermitNumber = xmlBase4.InnerText.Trim()

                                Case "cbc:CertificateNumber"
                                    ' The certificate number from the permit section goes to the
                                    ' permit, not to UpdateOutward.
                                    objOutwardUpdatePermit.Permit.CertificateNumber = xmlBase4.InnerText.Trim()
                                Case "cbc:PermitApprovalDate"
                                    ' Date only, read from the first eight digits as year, month
                                    ' and day. Any time part of the text is ignored.
                                    objOutwardUpdatePermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)))
                                Case "cbc:OriginalApprovalDatetime"
                                    ' Fourteen-digit date-time, read as local time; a value with
                                    ' only a date part throws.
                                    objOutwardUpdatePermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                ' The validity period's start and end are read from its two
                                ' children by name. Any other child is passed over.
                                Case "cac:PermitValidityPeriod"
                                    For Each xmlBase5 In xmlBase5Child
                                        Select Case xmlBase5.Name
                                            Case "cbc:StartDate"
                                                ' Validity start and end are read as dates only,
                                                ' from the first eight digits.
                                                objOutwardUpdatePermit.Permit.PermitValidityStartDate = New DateTime(Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(6, 2)))
                                            Case "cbc:EndDate"
                                                objOutwardUpdatePermit.Permit.PermitValidityEndDate = New DateTime(Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase5.InnerText.Trim().Substring(6, 2)))
                                        End Select
                                    Next

                                Case "cbc:CAApprovalDatetime"
                                    ' Fourteen-digit date-time, read as local time.
                                    objOutwardUpdatePermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:PermitApprovalDatetime"
                                    ' The date part of this value is also written to
                                    ' PermitApprovalDate, which is used to define status.
                                    ' Whichever of cbc:PermitApprovalDate and
                                    ' cbc:PermitApprovalDatetime comes later in the reply decides
                                    ' that field.
                                    objOutwardUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)

                                    'Use to define status
                                    objOutwardUpdatePermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlBase4.InnerText.Trim().Substring(6, 2)))

                                Case "cac:CAApprovalCondition"
                                    ' At most 20 CA approval conditions are kept, numbered from 1.
                                    ' The index is intCommodityCodeCtr, which must be zero when
                                    ' cac:Permit starts.
                                    If intCommodityCodeCtr < 20 Then
                                        ' The keys and sequence are written as each condition is
                                        ' added, before its children are read.
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions.Add(New PermitApprovalCondition())
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).JobNumber = strJobNumber
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).CRNumber = strCRNumber
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).UserID = strUserID
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).SequenceNumber = intCommodityCodeCtr + 1
                                        For Each xmlBase5 In xmlBase5Child
                                            Select Case xmlBase5.Name
                                                Case "cbc:AgencyCode"
                                                    ' The agency and condition codes are stored trimmed.
                                                    objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).AgencyCode = xmlBase5.InnerText.Trim()
                                                Case "cbc:ConditionCode"
                                                    objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).ConditionCode = xmlBase5.InnerText.Trim()
                                                Case "cbc:ConditionDescription"
                                                    ' The condition description is stored untrimmed,
                                                    ' keeping any surrounding whitespace from the reply.
                                                    objOutwardUpdatePermit.Permit.CAApprovalConditions(intCommodityCodeCtr).ConditionCodeDescription1 = xmlBase5.InnerText
                                            End Select
                                        Next
                                        intCommodityCodeCtr += 1
                                    End If

                                ' SC approval conditions carry the same fields as the CA
                                ' conditions, including the untrimmed description. They go to the
                                ' SC list, indexed by intAmendSeq.
                                Case "cac:SCApprovalCondition"
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions.Add(New PermitApprovalCondition())
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).JobNumber = strJobNumber
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).CRNumber = strCRNumber
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).UserID = strUserID
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).SequenceNumber = intAmendSeq + 1
                                    If intAmendSeq < 20 Then
                                        For Each xmlBase5 In xmlBase4.ChildNodes
                                            Select Case xmlBase5.Name
                                                Case "cbc:AgencyCode"
                                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).AgencyCode = xmlBase5.InnerText.Trim()
                                                Case "cbc:ConditionCode"
                                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).ConditionCode = xmlBase5.InnerText.Trim()
                                                Case "cbc:ConditionDescription"
                                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(intAmendSeq).ConditionCodeDescription1 = xmlBase5.InnerText
                                            End Select
                                        Next
                                        intAmendSeq += 1
                                    End If

                            End Select
                        Next
                        ' Both condition counters go back to zero, so a later cac:Permit or header
                        ' block starts its lists at index 0.
                        intCommodityCodeCtr = 0
                        intAmendSeq = 0
                End Select
            End If
        Next

        ' Nothing is saved until the whole reply has been walked. A malformed number or date
        ' anywhere above throws out of this method before this line. For that reply, neither the
        ' permit, the message status nor the audit trail is written.
        objOutwardUpdatePermit.Update()
        ' The record is identified by job number, CR number and user. MessageType is set before
        ' LoadRecord so the value is in place when the record is loaded.
        TradeNetMessageMap = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' OUTUPT is the message type written for this reply. The header record below is loaded
        ' with the same value.
        TradeNetMessageMap.MessageType = "OUTUPT"
        TradeNetMessageMap.LoadRecord()
        ' A DateTime compared with Nothing is compared with DateTime.MinValue, so this branch is
        ' taken when the reply had no cbc:DateSubmitted. The library's minimum-date constant is
        ' then written instead of DateTime.MinValue.
        If dtApprovalDate = Nothing Then
            TradeNetMessageMap.DateSubmitted = CalnoRix.Utilities.CalnoRixConstant.MinDate()
        Else
            TradeNetMessageMap.DateSubmitted = dtApprovalDate
        End If

        ' The print indicator is not taken from the reply. The value in place after LoadRecord is
        ' assigned back before the update.
        TradeNetMessageMap.PermitPrintIndicator = TradeNetMessageMap.PermitPrintIndicator
        ' Unlike DateSubmitted, there is no fallback here. Without cbc:DateReceived the message
        ' gets DateTime.MinValue.
        TradeNetMessageMap.DateReceived = dtDateReceived
        TradeNetMessageMap.MessageStatus = "R" ' mark as Received
        ' This line is reached only when objOutwardUpdatePermit.Update() returned without
        ' throwing. A permit save that throws leaves the message status unchanged.
        TradeNetMessageMap.Update()

        ' The header record for the same keys is loaded and saved again. Nothing from this reply
        ' is copied onto it here.
        HeaderMap = New Header(strJobNumber, strCRNumber, strUserID, True)
        HeaderMap.MessageType = "OUTUPT"
        HeaderMap.LoadRecord()
        HeaderMap.Update()

        ' The audit entry is written only after the permit, message and header updates have all
        ' returned without throwing.
        rpt = New CalnoRix.Reports.Reports
        ' The audit text joins the job number and message type. For job number J1 it reads "Save
        ' Document References : J1/OUTUPT".
        rpt.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", "Save Document References : " & strJobNumber & "/OUTUPT")
        rpt = Nothing
        ' Returns the message record as updated here, with status R and the received and submitted
        ' dates from this reply.
        Return TradeNetMessageMap
    End Function
#End Region

End Class
