Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports TradEConnectDC
Imports System.Xml

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Reads an inward non-payment update response into objInNonPaymentUpdatePermit: the cac:Update
    ''' part into UpdateInNonPayment, the inp:Declaration sections into InNonPayment and cac:Permit into
    ''' Permit. Saves the permit, marks the stored INPUPT message received ("R"), saves its header,
    ''' writes an audit entry and returns the message.
    ''' </summary>
    Private Shared Function saveInNonPaymentUpdatePermit(ByRef objInNonPaymentUpdatePermit As TradEPermit.UC.InNonPaymentUpdatePermit, _
                                                   ByVal strUserID As String, _
                                                   ByVal strJobNumber As String, _
                                                   ByVal strCRNumber As String, _
                                                   ByVal strRecipientID As String, _
                                                   ByVal xmlBase2 As System.Xml.XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' Three counters shared across sections. intHBCountR counts cbc:ExtensionReason entries
        ' inside cac:Amendment and is reused for cac:CAApprovalCondition entries inside
        ' cac:Permit. intHBCountCP counts cbc:AmendmentReason entries. intHBCountTS counts
        ' cac:SCApprovalCondition entries. Each counter is used as the list index straight after
        ' an Add, so it must equal the list's count when the block starts. That is why each block
        ' resets the counter to zero when it ends.
        Dim intHBCountTS As Integer = 0
        Dim intHBCountR As Integer = 0
        Dim intHBCountCP As Integer = 0
        ' i1 is the index of the entry just appended to Amendment.SCUpdateInformations. It also
        ' supplies that entry's one-based SequenceNumber. It is reset to zero once the
        ' cac:Amendment block has been read.
        Dim i1 As Integer = 0

        ' dtTran briefly holds the DateSubmitted value read from the stored INPUPT message record
        ' after the parse loop. It is then written back to the same property before that record is
        ' updated.
        Dim dtTran As Date
        ' Reports instance used only to write the audit-trail entry after all parsing and record
        ' updates are done. It is released straight afterwards.
        Dim form_Reports As CalnoRix.Reports.Reports

        Dim objOptHeaderR As TradEPermit.UC.Header
        Dim objParty As TradEPermit.UC.Party
        Dim objTradeNetMessage As TradEPermit.UC.TradeNetMessage
        Dim strNodeName As String

        ' Child node lists for the cac:Update and cac:Permit branches. nList2 holds a top-level
        ' node's children, nList3 its grandchildren and nList4 one level further down, which is
        ' used under cac:Amendment.
        Dim nList2, nList3, nList4 As System.Xml.XmlNodeList
        ' Per-section counters for the inp:Declaration branch. Most of them index a collection
        ' right after an Add and also yield a one-based sequence number. Several are shared
        ' between sections or between items and are reset at the end of each block, so the next
        ' block starts at zero.
        Dim intPermitItem As Int32 = 0
        Dim intOpt As Int32 = 0
        Dim intSOC As Int32 = 0
        Dim intDoc As Int32 = 0
        Dim intInvoice As Int32 = 0
        Dim intSupportingDoc As Int32 = 0
        Dim intHCPC As Int32 = 0
        Dim intHPCPC As Int32 = 0
        ' intLicence starts at one, not zero. The cap check below therefore admits the first four
        ' cac:Licence elements (counter values 1, 2, 3 and 4) and skips the fifth and later ones.
        Dim intLicence As Int32 = 1
        ' Working objects rebuilt for each matching XML element. Each is filled from that
        ' element's children and then appended to the matching collection on InNonPayment.
        Dim objHdrRemarks As HeaderRemarks
        Dim objInvoice As Invoice
        Dim objItemCASCProduct As ItemCASCProduct
        Dim objSupportingDocRef As SupportingDocRef
        Dim objTransport As Transport
        ' xmlBaseTag is reused at every nesting level of the Declaration branch and is overwritten
        ' by each inner loop. A Select Case evaluates it once on entry, so a later overwrite by an
        ' inner loop does not change which outer case already ran.
        Dim xmlBaseTag As String
        ' Reusable child-list holders for successive nesting depths inside the Declaration branch.
        ' They are reassigned for every node visited and carry no state from one element to the
        ' next.
        Dim xmlBaseChild As XmlNodeList
        Dim xmlBaseChildDetail As XmlNodeList
        Dim xmlBaseChildMeasurement As XmlNodeList
        Dim xmlBaseChildIdentifier As XmlNodeList
        Dim xmlBaseChildIdentifier2 As XmlNodeList

        ' Walks the top-level nodes passed in and sends each to one of three branches: cac:Update,
        ' inp:Declaration or cac:Permit. Nodes with any other name are passed over. All
        ' collections on objInNonPaymentUpdatePermit grow in document order. Some branches depend
        ' on element order, so a maintainer must keep that order in mind. No database-facing call
        ' runs until this loop has finished, so an exception thrown while parsing leaves none of
        ' the later record updates made.
        For Each xmlNode1 As System.Xml.XmlNode In xmlBase2

            ' The child list is taken before the name check so that every branch below can iterate
            ' the same list without fetching it again.
            nList2 = xmlNode1.ChildNodes

            If xmlNode1.Name.Length > 0 Then
                strNodeName = xmlNode1.Name
                ' Text nodes are skipped so that only named elements reach the Select Case. The
                ' Select Case has no Case Else, so any element name not listed is silently
                ' ignored.
                If Not strNodeName = "#text" Then
                    Select Case strNodeName

                        Case "cac:Update"
                            ' A fresh Update object replaces whatever UpdateInNonPayment held
                            ' before. It receives the job number, CR number and user ID that all
                            ' child records share. If the response contains more than one
                            ' cac:Update, only the last one survives. The constructor's fourth
                            ' argument is False here, whereas the message and header objects built
                            ' after the loop pass True.
                            objInNonPaymentUpdatePermit.UpdateInNonPayment = New TradEPermit.UC.Update(strJobNumber, strCRNumber, strUserID, False)
                            For Each xmlNode2 As System.Xml.XmlNode In nList2
                                nList3 = xmlNode2.ChildNodes

                                strNodeName = xmlNode2.Name
                                If Not strNodeName = "#text" Then
                                    Select Case strNodeName
                                        ' Single-value update fields are copied as trimmed text.
                                        ' When an element repeats, the last occurrence wins.
                                        Case "cbc:UpdateIndicatorCode" : objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode = xmlNode2.InnerText.Trim
                                        ' Convert.ToInt32 needs a whole-number string. Empty or
                                        ' non-numeric text throws FormatException, and that
                                        ' exception ends the whole method.
                                        Case "cbc:UpdateRequestNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateRequestNumber = Convert.ToInt32(xmlNode2.InnerText.Trim)
                                        Case "cbc:UpdatePermitNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdatePermitNumber = xmlNode2.InnerText.Trim
                                        Case "cbc:CertificateNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.CertificateNumber = xmlNode2.InnerText.Trim
                                        Case "cbc:ReplacementPermitNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.ReplacementPermitNumber = xmlNode2.InnerText.Trim
                                        Case "cac:Refund"
                                            ' The Refund object is reached through the Update just
                                            ' created and is not constructed here, so this code
                                            ' depends on the Update constructor providing it. It
                                            ' is stamped with the shared keys before its children
                                            ' are read.
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.JobNumber = strJobNumber
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.CRNumber = strCRNumber
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.UserID = strUserID

                                            For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                strNodeName = xmlNode3.Name
                                                If Not strNodeName = "#text" Then
                                                    Select Case strNodeName
                                                        Case "cbc:RefundReferenceNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.RefundReferenceNumber = xmlNode3.InnerText.Trim
                                                        Case "cbc:ReasonCode" : objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.ReasonCode = xmlNode3.InnerText.Trim

                                                        ' A reason is stored only if a non-empty ReasonCode
                                                        ' has already been read. cbc:ReasonCode must
                                                        ' therefore come before cbc:Reason in document
                                                        ' order, or the reason text is dropped.
                                                        Case "cbc:Reason"
                                                            If Not objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.ReasonCode = "" Then
                                                                ' Reasons fill the first empty slot of four. For
                                                                ' example, three cbc:Reason elements land in
                                                                ' Reason1, Reason2 and Reason3. A fifth reason,
                                                                ' arriving when all four slots hold text, matches no
                                                                ' branch and is discarded.
                                                                If Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason1) = 0 Then
                                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason1 = xmlNode3.InnerText.Trim
                                                                ElseIf Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason2) = 0 Then
                                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason2 = xmlNode3.InnerText.Trim
                                                                ElseIf Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason3) = 0 Then
                                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason3 = xmlNode3.InnerText.Trim
                                                                ElseIf Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason4) = 0 Then
                                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason4 = xmlNode3.InnerText.Trim
                                                                End If
                                                            End If

                                                    End Select
                                                End If
                                            Next

                                        Case "cac:Amendment"

                                            ' Like Refund, the Amendment object comes from the new
                                            ' Update and is only stamped with the shared keys
                                            ' here. All of its child lists are filled by the loop
                                            ' below.
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.JobNumber = strJobNumber
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.CRNumber = strCRNumber
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.UserID = strUserID

                                            For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                ' nList4 is fetched for every child of the
                                                ' amendment, but only the cac:SCUpdateInformation
                                                ' case iterates it.
                                                nList4 = xmlNode3.ChildNodes

                                                strNodeName = xmlNode3.Name
                                                If Not strNodeName = "#text" Then
                                                    Select Case strNodeName
                                                        ' Stores the declared count of amended fields as an
                                                        ' integer. The number of cac:SCUpdateInformation
                                                        ' entries actually read is not compared with it.
                                                        Case "cbc:NumberOfAmendedFields" : objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.NumberOfAmendedFields = Convert.ToInt32(xmlNode3.InnerText.Trim)

                                                        Case "cac:SCUpdateInformation"
                                                            ' This loop has no text-node check. That is harmless
                                                            ' because the Select Case below matches only
                                                            ' cbc:UpdateSummaryCode, so all other children fall
                                                            ' through.
                                                            For Each xmlNode4 As System.Xml.XmlNode In nList4
                                                                strNodeName = xmlNode4.Name
                                                                Select Case strNodeName
                                                                    Case "cbc:UpdateSummaryCode"

                                                                        ' Appends a new entry, then addresses it by i1. This
                                                                        ' works because i1 equals the list's previous count,
                                                                        ' assuming the list starts empty for a new Update.
                                                                        ' For example, the third summary code finds i1 = 2,
                                                                        ' fills index 2 with SequenceNumber 3, and leaves i1
                                                                        ' at 3.
                                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations.Add(New TradEPermit.UC.UpdatePermitSCInformation)
                                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(i1).JobNumber = strJobNumber
                                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(i1).CRNumber = strCRNumber
                                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(i1).UserID = strUserID
                                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(i1).SequenceNumber = i1 + 1
                                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(i1).UpdateSummaryCode1 = xmlNode4.InnerText.Trim

                                                                        ' UpdateType is taken only from the first attribute,
                                                                        ' and only when that attribute is named "type". A
                                                                        ' type attribute in any other position is ignored,
                                                                        ' and the property keeps its prior value.
                                                                        If xmlNode4.Attributes.Count > 0 Then
                                                                            If xmlNode4.Attributes(0).Name = "type" Then
                                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(i1).UpdateType = xmlNode4.Attributes(0).Value.Trim
                                                                            End If
                                                                        End If

                                                                        ' i1 is advanced only after a summary code has been
                                                                        ' stored. It therefore stays aligned with the list
                                                                        ' count across several cac:SCUpdateInformation
                                                                        ' blocks within the same amendment.
                                                                        i1 += 1

                                                                End Select
                                                            Next

                                                        Case "cbc:PermitValidityExtensionIndicator"
                                                            ' The indicator is read case-insensitively after
                                                            ' trimming. "Y", "T" and "TRUE" map to True, and
                                                            ' "N", "F" and "FALSE" map to False. Any other text,
                                                            ' such as "1" or an empty value, leaves the property
                                                            ' unchanged.
                                                            If xmlNode3.InnerText.Trim.ToUpper = "Y" Or xmlNode3.InnerText.Trim.ToUpper = "T" Or xmlNode3.InnerText.Trim.ToUpper = "TRUE" Then
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.PermitValidityExtensionIndicator = True
                                                            ElseIf xmlNode3.InnerText.Trim.ToUpper = "N" Or xmlNode3.InnerText.Trim.ToUpper = "F" Or xmlNode3.InnerText.Trim.ToUpper = "FALSE" Then
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.PermitValidityExtensionIndicator = False
                                                            End If

                                                        Case "cbc:ExtensionReason"
                                                            ' At most four extension reasons are kept. Each is
                                                            ' appended at index intHBCountR with sequence
                                                            ' numbers 1 to 4, and further cbc:ExtensionReason
                                                            ' elements are skipped.
                                                            If intHBCountR < 4 Then
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intHBCountR).JobNumber = strJobNumber
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intHBCountR).CRNumber = strCRNumber
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intHBCountR).UserID = strUserID
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intHBCountR).SequenceNumber = intHBCountR + 1
                                                                ' The qualifier "EXT" separates extension reasons
                                                                ' from amendment reasons, which use "AME". Both
                                                                ' lists hold the same AmendmentReasons type.
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intHBCountR).Qualifier = "EXT"
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intHBCountR).Reason = xmlNode3.InnerText.Trim
                                                                intHBCountR += 1
                                                            End If

                                                        Case "cbc:AmendmentReason"
                                                            ' Amendment reasons follow the same four-entry cap
                                                            ' and append-then-index pattern as extension
                                                            ' reasons, but use their own counter, intHBCountCP.
                                                            ' The two lists are therefore numbered independently
                                                            ' from one.
                                                            If intHBCountCP < 4 Then
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intHBCountCP).JobNumber = strJobNumber
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intHBCountCP).CRNumber = strCRNumber
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intHBCountCP).UserID = strUserID
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intHBCountCP).SequenceNumber = intHBCountCP + 1
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intHBCountCP).Qualifier = "AME"
                                                                objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intHBCountCP).Reason = xmlNode3.InnerText.Trim
                                                                intHBCountCP += 1
                                                            End If

                                                    End Select
                                                End If
                                            Next
                                            ' The three amendment counters are reset here because
                                            ' intHBCountR is reused for CA approval conditions in
                                            ' the cac:Permit branch, and because a later
                                            ' cac:Amendment must index its fresh lists from zero.
                                            intHBCountR = 0
                                            intHBCountCP = 0
                                            i1 = 0

                                    End Select
                                End If
                            Next

                        ' The declaration holds the permit body. Its child sections are
                        ' inp:Header, inp:Cargo, inp:Transport, inp:Party, cac:Licence,
                        ' cac:SupportingDocumentReference, cac:Invoice, inp:Item and inp:Summary,
                        ' and each is read into InNonPayment. The code dereferences InNonPayment
                        ' and its Header, Cargo, Summary and collections without creating them, so
                        ' those objects must already exist on the object passed in.
                        Case "inp:Declaration"
                            For Each xmlB1 As XmlNode In nList2
                                xmlBaseChild = xmlB1.ChildNodes
                                xmlBaseTag = xmlB1.Name
                                If Not xmlBaseTag = "#text" Then
                                    Select Case xmlBaseTag
                                        'Section Header
                                        Case "inp:Header"
                                            ' Reads each child of inp:Header. This loop has no
                                            ' text-node guard, so text children also run the
                                            ' DeclarantID assignment below, but they match no
                                            ' case.
                                            For Each xmlB2 As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlB2.ChildNodes
                                                xmlBaseTag = xmlB2.Name

                                                ' DeclarantID is overwritten with the recipient ID
                                                ' passed by the caller on every header child, before
                                                ' that child's Select Case runs. Any header field
                                                ' checked later against DeclarantID therefore sees
                                                ' the caller's value, not something read from the
                                                ' XML.
                                                objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarantID() = strRecipientID

                                                Select Case xmlBaseTag
                                                    '22.Customs Reference Number
                                                    Case "cbc:MessageReference"
                                                        ' The customs reference number is stored as trimmed
                                                        ' text. A repeated element overwrites the earlier
                                                        ' value.
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.MessageReference() = xmlB2.InnerText.Trim
                                                    Case "cac:UniqueReferenceNumber"
                                                        ' The unique reference number is split across three
                                                        ' children. UCRDate and UCRSequence are assigned the
                                                        ' raw trimmed text without any parsing here.
                                                        For Each xmlHeader As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlHeader.Name
                                                            Select Case xmlBaseTag
                                                                Case "cbc:ID"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.UCRID() = xmlHeader.InnerText.Trim
                                                                Case "cbc:Date"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.UCRDate() = xmlHeader.InnerText.Trim
                                                                Case "cbc:SequenceNumeric"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.UCRSequence() = xmlHeader.InnerText.Trim
                                                            End Select
                                                        Next
                                                        '1.Declarant Type
                                                    Case "cbc:IssuingAuthorityID"
                                                        ' Because DeclarantID was just set from
                                                        ' strRecipientID, this test passes only when the
                                                        ' caller supplied an empty recipient ID. In that
                                                        ' case the issuing authority text is stored;
                                                        ' otherwise the element is effectively ignored.
                                                        If Len(objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarantID) <= 0 Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Header.IssuingAuthorityID() = xmlB2.InnerText.Trim
                                                        End If
                                                        '2.Message Type
                                                    Case "cbc:CommonAccessReference"
                                                        ' The same text goes to two places: the message type
                                                        ' on InNonPayment.TradeNetMessage and the header's
                                                        ' MessageType.
                                                        objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.MessageType = xmlB2.InnerText.Trim
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.MessageType() = xmlB2.InnerText.Trim

                                                        '27.Declaration Type (Permit Type)
                                                    Case "cbc:DeclarationType"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarationType() = xmlB2.InnerText.Trim

                                                        '60.Permit Type
                                                    Case "cbc:ApplicationType"
                                                        ' ApplicationType is stored only if DeclarationType
                                                        ' is still empty when this element is reached. A
                                                        ' cbc:DeclarationType appearing earlier in the
                                                        ' header suppresses it, while one appearing later
                                                        ' does not.
                                                        If Len(objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarationType) <= 0 Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Header.ApplicationType() = xmlB2.InnerText.Trim
                                                        End If

                                                        '224.Declaration Indicator
                                                    Case "cbc:DeclarationIndicator"
                                                        ' Convert.ToBoolean accepts "True" or "False" in any
                                                        ' letter case. Other text such as "Y" or "1" throws
                                                        ' FormatException and ends the method.
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarationIndicator() = Convert.ToBoolean(xmlB2.InnerText.Trim)

                                                        '238.Previous Permit Number
                                                    Case "cbc:PreviousPermitNumber"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.PreviousPermitNumber() = xmlB2.InnerText.Trim

                                                        '23. Customs Remarks
                                                    Case "cac:Remarks"
                                                        ' Each cbc:FreeText inside one cac:Remarks block
                                                        ' becomes a HeaderRemarks record. The records are
                                                        ' numbered 1, 2, 3 in document order with intOpt as
                                                        ' the counter, and each is appended to
                                                        ' InNonPayment.HeaderRemarks.
                                                        For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlHeaderRemark.Name
                                                            Select Case xmlBaseTag
                                                                Case "cbc:FreeText"
                                                                    objHdrRemarks = New HeaderRemarks
                                                                    objHdrRemarks.JobNumber = strJobNumber
                                                                    objHdrRemarks.CRNumber = strCRNumber
                                                                    objHdrRemarks.UserID = strUserID
                                                                    objHdrRemarks.SequenceNumber() = intOpt + 1
                                                                    objHdrRemarks.Remarks() = xmlHeaderRemark.InnerText.Trim

                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderRemarks.Add(objHdrRemarks)
                                                                    intOpt = intOpt + 1
                                                            End Select
                                                        Next
                                                        ' intOpt is reset because the customs-procedure case
                                                        ' reuses it to number processing codes. A second
                                                        ' cac:Remarks block therefore restarts its sequence
                                                        ' at 1.
                                                        intOpt = 0

                                                    ' The case label is the bare name without a
                                                    ' namespace prefix, so only an element named exactly
                                                    ' AdditionalRecipientID matches. Up to three such
                                                    ' values fill ID1, ID2 and ID3 in order, and a
                                                    ' fourth is dropped because all three slots are
                                                    ' non-empty.
                                                    Case "AdditionalRecipientID"
                                                        If Len(objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID1() = xmlB2.InnerText.Trim
                                                        ElseIf Len(objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID2() = xmlB2.InnerText.Trim
                                                        ElseIf Len(objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID3() = xmlB2.InnerText.Trim
                                                        End If

                                                    Case "cbc:BankerGuaranteeCode"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.BankerGuaranteeCode = xmlB2.InnerText.Trim

                                                    Case "cac:CustomsProcedureCodeInformation"
                                                        ' Each cac:CustomsProcedureCodeInformation block
                                                        ' appends one HeaderCustomsProcedureCode. The block
                                                        ' then addresses it at index intHCPC, which assumes
                                                        ' the collection was empty when the header section
                                                        ' started.
                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode)
                                                        For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlHeaderRemark.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                ' The shared keys and the sequence number are
                                                                ' reassigned for every element child. The values are
                                                                ' identical each time, so repeating them only
                                                                ' ensures they are set even when the block's first
                                                                ' child is a processing code.
                                                                objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).JobNumber = strJobNumber
                                                                objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).CRNumber = strCRNumber
                                                                objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).UserID = strUserID
                                                                ' The procedure code's one-based sequence follows
                                                                ' document order within the header. The second block
                                                                ' gets SequenceNumber 2 and so on.
                                                                objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).SequenceNumber = intHCPC + 1

                                                                Select Case xmlBaseTag
                                                                    Case "cbc:CustomsProcedureCode"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).CustomsProcedureCode = xmlHeaderRemark.InnerText.Trim

                                                                    Case "cac:CPCProcessingCode"

                                                                        ' Each cac:CPCProcessingCode inside the current
                                                                        ' procedure code appends a processing-code record to
                                                                        ' that procedure code's own collection. The record
                                                                        ' is indexed by intOpt, which counts processing
                                                                        ' codes within this block.
                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode)

                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).JobNumber = strJobNumber
                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).CRNumber = strCRNumber
                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).UserID = strUserID
                                                                        ' Processing codes carry their parent's
                                                                        ' SequenceNumber plus their own
                                                                        ' AdditionalSequenceNumber. For example, the second
                                                                        ' procedure-code block with two processing codes
                                                                        ' yields the pairs (2, 1) and (2, 2).
                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).SequenceNumber = objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).SequenceNumber
                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).AdditionalSequenceNumber = intOpt + 1

                                                                        ' Iterating the XmlNode itself enumerates its child
                                                                        ' nodes. The three code slots are filled by element
                                                                        ' name, and any slot missing from the XML stays
                                                                        ' unset.
                                                                        For Each xmlHeaderRemark1 As XmlNode In xmlHeaderRemark
                                                                            xmlBaseTag = xmlHeaderRemark1.Name
                                                                            If Not xmlBaseTag = "#text" Then

                                                                                Select Case xmlBaseTag

                                                                                    Case "cbc:ProcessingCodeOne"
                                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeOne = xmlHeaderRemark1.InnerText.Trim
                                                                                    Case "cbc:ProcessingCodeTwo"
                                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeTwo = xmlHeaderRemark1.InnerText.Trim
                                                                                    Case "cbc:ProcessingCodeThree"
                                                                                        objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeThree = xmlHeaderRemark1.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                        ' intOpt advances after each processing code. This
                                                                        ' keeps it equal to the collection's count, so the
                                                                        ' next Add lands at that index.
                                                                        intOpt = intOpt + 1

                                                                End Select
                                                            End If
                                                        Next
                                                        ' After one procedure-code block, intHCPC moves to
                                                        ' the next parent index and intOpt returns to zero.
                                                        ' Processing codes for the next block then start
                                                        ' again at AdditionalSequenceNumber 1.
                                                        intHCPC = intHCPC + 1
                                                        intOpt = 0

                                                        '16.Date Submitted
                                                    Case "cbc:SubmissionDatetime"
                                                        ' The submission time is read as a fixed-position
                                                        ' 14-digit string: characters 1–4 give the year, 5–6
                                                        ' the month, 7–8 the day, 9–10 the hour, 11–12 the
                                                        ' minute and 13–14 the second. The result is tagged
                                                        ' as local time. Shorter text throws
                                                        ' ArgumentOutOfRangeException from Substring, and
                                                        ' out-of-range parts such as month 13 throw from the
                                                        ' DateTime constructor.
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.SubmissionDatetime() = New System.DateTime( _
                                                                                    Convert.ToInt32(xmlB2.InnerText.Trim.Substring(0, 4)) _
                                                                                    , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(4, 2)) _
                                                                                    , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(6, 2)) _
                                                                                    , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(8, 2)) _
                                                                                    , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(10, 2)) _
                                                                                    , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                                End Select

                                            Next
                                            ' Both counters are cleared at the end of the header
                                            ' section. intHCPC is reused next as the
                                            ' transport-equipment index in inp:Cargo and later as
                                            ' the CASC product counter within each item.
                                            intOpt = 0
                                            intHCPC = 0

                                            'Section Cargo Info
                                        Case "inp:Cargo"
                                            ' Reads the cargo section. Scalar fields go to
                                            ' InNonPayment.Cargo, and each container becomes a
                                            ' CargoTransportEquipment record.
                                            For Each xmlB3 As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlB3.ChildNodes
                                                xmlBaseTag = xmlB3.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag

                                                        Case "cbc:CargoPackingType"
                                                            ' Packing type is stored as trimmed text. When a
                                                            ' single-valued cargo element appears more than
                                                            ' once, the last occurrence wins.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.CargoPackingType = xmlB3.InnerText.Trim

                                                        Case "cac:ReleaseLocation"
                                                            ' Release location code and name are read from the
                                                            ' child elements of cac:ReleaseLocation. Elements
                                                            ' with any other name match no case.
                                                            For Each xmlCargoInfo3 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlCargoInfo3.Name
                                                                Select Case xmlBaseTag
                                                                    '55.Release Location Code
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReleaseLocationCode = xmlCargoInfo3.InnerText.Trim
                                                                    Case "cbc:LocationName"
                                                                        '59.Release Location (Address +Warehouse/Port/Airport)
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReleaseLocationNameAddress = xmlCargoInfo3.InnerText.Trim

                                                                End Select
                                                            Next
                                                            '70.Receipt Location Code
                                                        Case "cac:ReceiptLocation"
                                                            ' Receipt location follows the same code-and-name
                                                            ' layout as release location but fills the receipt
                                                            ' properties.
                                                            For Each xmlCargoInfo10 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlCargoInfo10.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:LocationCode"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReceiptLocationCode = xmlCargoInfo10.InnerText.Trim
                                                                        Case "cbc:LocationName"
                                                                            '178.Receipt Location Code Name
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReceiptLocationNameAddress = xmlCargoInfo10.InnerText.Trim

                                                                    End Select
                                                                End If
                                                            Next
                                                            '72.Storage Location Code
                                                        Case "cac:StorageLocation"
                                                            ' Only the location code is read for storage
                                                            ' location. xmlBaseChildDetail is fetched for each
                                                            ' child but not used here.
                                                            For Each xmlCargoInfo11 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlCargoInfo11.ChildNodes
                                                                xmlBaseTag = xmlCargoInfo11.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:LocationCode"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.StorageLocationCode = xmlCargoInfo11.InnerText.Trim

                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:TransportEquipment"
                                                            ' Up to 99 containers are kept. Each
                                                            ' cac:TransportEquipment appends a record at index
                                                            ' intHCPC, which starts at zero because the header
                                                            ' section reset it. Later blocks past the cap are
                                                            ' skipped entirely.
                                                            If intHCPC < 99 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments.Add(New CargoTransportEquipment)
                                                                ' Shared keys are stamped on the new container
                                                                ' record before its children are read. The record's
                                                                ' SequenceNumber comes from the XML's
                                                                ' cbc:SequenceNumeric, not from the counter.
                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).JobNumber = strJobNumber
                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).CRNumber = strCRNumber
                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).UserID = strUserID

                                                                For Each xmlCargoInfo11 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlCargoInfo11.ChildNodes
                                                                    xmlBaseTag = xmlCargoInfo11.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Convert.ToInt32 requires a whole number here.
                                                                                ' Empty or decimal text throws and ends the method.
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).SequenceNumber = Convert.ToInt32(xmlCargoInfo11.InnerText.Trim)
                                                                            Case "cbc:EquipmentID"
                                                                                '96.Container Number
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).EquipmentID() = xmlCargoInfo11.InnerText.Trim

                                                                            Case "cbc:SizeTypeCode"
                                                                                '98.Container Type And 99.Container Size
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeTypeCode() = String.Empty
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeCode() = String.Empty
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).TypeCode() = String.Empty

                                                                                ' The combined code is split by position with Mid.
                                                                                ' Characters 1–3 become TypeCode and characters 4–8
                                                                                ' become SizeCode, while the full text is kept in
                                                                                ' SizeTypeCode. For example, "XYZ12" gives TypeCode
                                                                                ' "XYZ" and SizeCode "12". A code of three
                                                                                ' characters or fewer leaves SizeCode empty, because
                                                                                ' Mid returns an empty string when the start
                                                                                ' position lies beyond the string's length.
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).TypeCode() = Mid(xmlCargoInfo11.InnerText.Trim, 1, 3)
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeCode() = Mid(xmlCargoInfo11.InnerText.Trim, 4, 5)

                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeTypeCode() = xmlCargoInfo11.InnerText.Trim

                                                                            ' The weight is parsed with Convert.ToInt32, so text
                                                                            ' such as "12.5" throws FormatException rather than
                                                                            ' being rounded.
                                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                                '176.Container Gross Weight (Metric Tonne)
                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).EquipmentWeightMeasureNumeric() = Convert.ToInt32(xmlCargoInfo11.InnerText.Trim)

                                                                            Case "cac:TransportEquipmentSeal"
                                                                                ' Seal IDs are read from inside
                                                                                ' cac:TransportEquipmentSeal. If a container carries
                                                                                ' several seals, each one overwrites the last, so
                                                                                ' only the final seal ID is kept.
                                                                                For Each xmlCargoInfo12 As XmlNode In xmlBaseChildDetail
                                                                                    xmlBaseChildMeasurement = xmlCargoInfo12.ChildNodes
                                                                                    xmlBaseTag = xmlCargoInfo12.Name
                                                                                    If Not xmlBaseTag = "#text" Then
                                                                                        Select Case xmlBaseTag
                                                                                            Case "cbc:SealID"
                                                                                                '97.Seal Number
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intHCPC).TransportEquipmentSealID() = xmlCargoInfo12.InnerText.Trim
                                                                                        End Select
                                                                                    End If
                                                                                Next
                                                                        End Select
                                                                    End If
                                                                Next
                                                                ' The counter advances only for containers actually
                                                                ' stored. It therefore stays equal to the
                                                                ' collection's count for the next Add.
                                                                intHCPC = intHCPC + 1
                                                            End If

                                                            '100.Supply Indicator (Yes/No)
                                                        Case "cbc:SupplyIndicator"
                                                            ' Convert.ToBoolean accepts "true" or "false" in any
                                                            ' case. Other values throw FormatException.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.SupplyIndicator() = Convert.ToBoolean(xmlB3.InnerText.Trim)
                                                        Case "cac:ExhibitionTemporaryImportPeriod"

                                                            ' Start and end dates use the eight-character form:
                                                            ' characters 1–4 are the year, 5–6 the month and 7–8
                                                            ' the day. Both are built with no time part. The end
                                                            ' date goes to ExhibitionTemporaryImportPeriod,
                                                            ' which has no "End" in its name.
                                                            For Each xmlCargoInfo11 As XmlNode In xmlB3
                                                                xmlBaseChildMeasurement = xmlCargoInfo11.ChildNodes
                                                                xmlBaseTag = xmlCargoInfo11.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:StartDate"
                                                                            '156. Exhibition/Temporary Import Period Start
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New System.DateTime( _
                                                                                            Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(0, 4)) _
                                                                                            , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(4, 2)) _
                                                                                            , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(6, 2)))
                                                                        Case "cbc:EndDate"
                                                                            '156. Exhibition/Temporary Import Period End
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriod = New System.DateTime( _
                                                                                            Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(0, 4)) _
                                                                                            , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(4, 2)) _
                                                                                            , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(6, 2)))
                                                                    End Select
                                                                End If
                                                            Next

                                                        ' The blanket start date is written into the same
                                                        ' ExhibitionTemporaryImportPeriodStart property as
                                                        ' cbc:StartDate above. Whichever of the two appears
                                                        ' later in the cargo section overwrites the other.
                                                        Case "cbc:BlanketStartDate"
                                                            '158. Exhibition or Premises
                                                            objInNonPaymentUpdatePermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New System.DateTime( _
                                                                            Convert.ToInt32(xmlB3.InnerText.Trim.Substring(0, 4)) _
                                                                            , Convert.ToInt32(xmlB3.InnerText.Trim.Substring(4, 2)) _
                                                                            , Convert.ToInt32(xmlB3.InnerText.Trim.Substring(6, 2)))

                                                    End Select
                                                End If
                                            Next
                                            ' intHCPC is cleared after the cargo section so that
                                            ' the first item's CASC products start numbering at
                                            ' one.
                                            intHCPC = 0

                                        Case "inp:Transport"
                                            ' The inward Transport object is created before its
                                            ' element is found and is marked with Direction "IN".
                                            ' cac:InwardTransport fills whatever objTransport
                                            ' currently refers to. The cac:OutwardTransport case
                                            ' replaces objTransport with a new "OU" object, so
                                            ' inward data reaches this "IN" object only if the
                                            ' inward element comes before the outward one.
                                            objTransport = New Transport
                                            objTransport.JobNumber = strJobNumber
                                            objTransport.CRNumber = strCRNumber
                                            objTransport.UserID = strUserID
                                            objTransport.Direction = "IN"
                                            For Each xmlDeclarantInfo As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlDeclarantInfo.ChildNodes
                                                xmlBaseTag = xmlDeclarantInfo.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        'Inbound Transport
                                                        Case "cac:InwardTransport"
                                                            ' Reads the inward transport's children. Transport
                                                            ' means, arrival date and loading port fill the same
                                                            ' objTransport.
                                                            For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlHeaderRemark.ChildNodes
                                                                xmlBaseTag = xmlHeaderRemark.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:TransportMeans"
                                                                            ' cac:TransportMeans wraps cac:TransportMode and the
                                                                            ' MAWB/OUCR/OBL number. The mode-level fields sit
                                                                            ' one level deeper and are read by the inner loop.
                                                                            For Each xmlTransportMeans As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlTransportMeans.ChildNodes
                                                                                xmlBaseTag = xmlTransportMeans.Name
                                                                                Select Case xmlBaseTag
                                                                                    Case "cac:TransportMode"
                                                                                        ' Mode code, conveyance reference and transport
                                                                                        ' identifier map to TransportModeCode, TransportID
                                                                                        ' and VesselName respectively.
                                                                                        For Each xmlTransportMode As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseChildIdentifier2 = xmlTransportMode.ChildNodes
                                                                                            xmlBaseTag = xmlTransportMode.Name

                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:ModeCode"
                                                                                                        '41.Mode of Transport (Inbound / Outbound)
                                                                                                        objTransport.TransportModeCode() = xmlTransportMode.InnerText.Trim
                                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                                        '46.Vessel Voyage/Flight/Wagon/Lorry/Truck
                                                                                                        objTransport.TransportID() = xmlTransportMode.InnerText.Trim
                                                                                                    Case "cbc:TransportIdentifier"
                                                                                                        '47.Vessel Name/Aircraft/Train/Vehicle
                                                                                                        objTransport.VesselName() = xmlTransportMode.InnerText.Trim
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                        '51.MAWB/OUCR/OBL/BL NUMBERS
                                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                                        ' The bill number is read from the
                                                                                        ' cac:TransportMeans level, as a sibling of
                                                                                        ' cac:TransportMode, not from inside it.
                                                                                        objTransport.MAWBOUCROBLNumber() = xmlTransportMeans.InnerText.Trim
                                                                                End Select
                                                                            Next

                                                                            '18.Date of Arrival
                                                                        Case "cbc:ArrivalDate"
                                                                            ' The arrival date uses the eight-character
                                                                            ' year-month-day layout with no time part. Text
                                                                            ' shorter than eight characters throws from
                                                                            ' Substring.
                                                                            objTransport.ArrivalDate() = New System.DateTime( _
                                                                                                        Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(0, 4)) _
                                                                                                        , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(4, 2)) _
                                                                                                        , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(6, 2)))

                                                                            '36.Loading Port
                                                                        Case "cbc:LoadingPort"
                                                                            objTransport.LoadingPort() = xmlHeaderRemark.InnerText.Trim

                                                                    End Select
                                                                End If
                                                            Next

                                                            ' The inward transport is added to
                                                            ' InNonPayment.Transports once its children have
                                                            ' been read. Two inward elements would add the same
                                                            ' object twice.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Transports.Add(objTransport)
                                                        Case "cac:OutwardTransport"
                                                            ' The outward transport gets its own object, marked
                                                            ' with Direction "OU". From here on, objTransport
                                                            ' refers to this object.
                                                            objTransport = New Transport
                                                            objTransport.JobNumber = strJobNumber
                                                            objTransport.CRNumber = strCRNumber
                                                            objTransport.UserID = strUserID
                                                            objTransport.Direction = "OU"

                                                            For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlHeaderRemark.ChildNodes
                                                                xmlBaseTag = xmlHeaderRemark.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:TransportMeans"
                                                                            For Each xmlTransportMeans As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlTransportMeans.ChildNodes
                                                                                xmlBaseTag = xmlTransportMeans.Name
                                                                                Select Case xmlBaseTag
                                                                                    Case "cac:TransportMode"
                                                                                        For Each xmlTransportMode As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseChildIdentifier2 = xmlTransportMode.ChildNodes
                                                                                            xmlBaseTag = xmlTransportMode.Name

                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:ModeCode"
                                                                                                        '41.Mode of Transport (Inbound / Outbound)
                                                                                                        objTransport.TransportModeCode() = xmlTransportMode.InnerText.Trim
                                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                                        '46.Vessel Voyage/Flight/Wagon/Lorry/Truck
                                                                                                        objTransport.TransportID() = xmlTransportMode.InnerText.Trim
                                                                                                    Case "cbc:TransportIdentifier"
                                                                                                        '47.Vessel Name/Aircraft/Train/Vehicle
                                                                                                        objTransport.VesselName() = xmlTransportMode.InnerText.Trim
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                        '51.MAWB/OUCR/OBL/BL NUMBERS
                                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                                        objTransport.MAWBOUCROBLNumber() = xmlTransportMeans.InnerText.Trim
                                                                                        '167. OU-Imp.Aircraft/Train Location Type
                                                                                    Case "cac:VesselLocation"
                                                                                        ' Vessel location applies only to the outward
                                                                                        ' record. Its code and name fill VesselLocationCode
                                                                                        ' and VesselLocationName.
                                                                                        For Each xmlTransportMeans2 As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseChildIdentifier2 = xmlTransportMeans2.ChildNodes
                                                                                            xmlBaseTag = xmlTransportMeans2.Name
                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:LocationCode"
                                                                                                        '32.Departure Location Code
                                                                                                        objTransport.VesselLocationCode() = xmlTransportMeans2.InnerText.Trim
                                                                                                    Case "cbc:LocationName"
                                                                                                        '33.Departure Location Name
                                                                                                        objTransport.VesselLocationName() = xmlTransportMeans2.InnerText.Trim
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                End Select
                                                                            Next

                                                                        Case "cac:AdditionalVesselInformation"
                                                                            ' Additional vessel information exists only on the
                                                                            ' outward side. It supplies vessel type, tonnage,
                                                                            ' nationality, towing vessel and the next and final
                                                                            ' loading ports.
                                                                            For Each xmlVesselInfo As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlVesselInfo.ChildNodes
                                                                                xmlBaseTag = xmlVesselInfo.Name

                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:VesselType"
                                                                                        '4.Transport Means Details - Type of Vessel
                                                                                        objTransport.VesselType() = xmlVesselInfo.InnerText.Trim

                                                                                    Case "cbc:NetRegisterTonnage"
                                                                                        '5.Transport Means Details - NRT/SNR
                                                                                        objTransport.NetRegisterTonnage() = Convert.ToDouble(xmlVesselInfo.InnerText.Trim)

                                                                                    Case "cbc:VesselNationality"
                                                                                        '6.Transport Means Details - Vessel Nationality
                                                                                        objTransport.VesselNationality() = xmlVesselInfo.InnerText.Trim

                                                                                    Case "cac:TowingVessel"
                                                                                        ' A towing vessel's cbc:ModeCode writes
                                                                                        ' TransportModeCode, overwriting any value already
                                                                                        ' read from cac:TransportMode. The value appearing
                                                                                        ' later in the document wins.
                                                                                        For Each xmlTransportVessel As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseTag = xmlTransportVessel.Name

                                                                                            Select Case xmlBaseTag
                                                                                                Case "cbc:ModeCode"
                                                                                                    objTransport.TransportModeCode() = xmlTransportVessel.InnerText.Trim
                                                                                                Case "cbc:VesselID"
                                                                                                    '8.Transport Means Details -  Towing Vessel ID
                                                                                                    objTransport.TowingVesselID() = xmlTransportVessel.InnerText.Trim
                                                                                                Case "cbc:VesselName"
                                                                                                    '9.Transport Means Details -  Towing Vessel Name
                                                                                                    objTransport.TowingVesselName() = xmlTransportVessel.InnerText.Trim
                                                                                            End Select
                                                                                        Next
                                                                                    ' Next and final loading ports are stored as trimmed
                                                                                    ' text on the outward transport.
                                                                                    Case "cbc:LoadingNextPort"
                                                                                        '22.Loading Next Port - Imports
                                                                                        objTransport.LoadingNextPort() = xmlVesselInfo.InnerText.Trim

                                                                                        '23.Loading Final Port – Imports
                                                                                    Case "cbc:LoadingFinalPort"
                                                                                        objTransport.LoadingFinalPort() = xmlVesselInfo.InnerText.Trim

                                                                                End Select
                                                                            Next

                                                                        ' The departure date uses the same eight-character
                                                                        ' year-month-day parsing as the arrival date, again
                                                                        ' with no time part.
                                                                        Case "cbc:DepartureDate"
                                                                            '50.Date of Departure/Expected Date of Time of Departure
                                                                            objTransport.DepartureDate() = New System.DateTime( _
                                                                                                        Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(0, 4)) _
                                                                                                        , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(4, 2)) _
                                                                                                        , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(6, 2)))
                                                                        ' Discharge port and final destination country are
                                                                        ' read directly from the outward transport's
                                                                        ' children.
                                                                        Case "cbc:DischargePort"
                                                                            '131.Discharge Port/Destination Location Code
                                                                            objTransport.DischargePort() = xmlHeaderRemark.InnerText.Trim
                                                                        Case "cbc:FinalDestinationCountry"
                                                                            '65.Final Destination Country
                                                                            objTransport.FinalDestinationCountry() = xmlHeaderRemark.InnerText.Trim
                                                                    End Select
                                                                End If
                                                            Next

                                                            ' The outward transport is added to Transports after
                                                            ' all its children have been read. Transports
                                                            ' therefore holds the records in document order.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Transports.Add(objTransport)

                                                    End Select
                                                End If
                                            Next

                                        Case "inp:Party"
                                            ' Each recognised party element builds one Party
                                            ' record with a two-letter Type code and appends it to
                                            ' InNonPayment.Parties. Unrecognised party elements
                                            ' add nothing.
                                            For Each xmlPON As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlPON.ChildNodes
                                                xmlBaseTag = xmlPON.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cac:DeclarantParty"
                                                            ' The Party constructor receives the job number, CR
                                                            ' number, user ID and the two-letter type code
                                                            ' joined into one string. The same keys and type are
                                                            ' then also set as separate properties.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "DT")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "DT"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name

                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PersonInformation"

                                                                            ' For the declarant, person details come from
                                                                            ' cac:PersonInformation. The ID-style value goes to
                                                                            ' ICNumber and the contact name to Name1.
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        '14.IC /Company Registration No.
                                                                                        Case "cbc:CodeValue"
                                                                                            objParty.ICNumber = xmlPON2.InnerText.Trim
                                                                                        Case "cbc:Name"
                                                                                            '20.Name of Contact Person
                                                                                            If Len(objParty.Name1) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 0 Then
                                                                                                    objParty.Name1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        ' The telephone number sits directly under the
                                                                        ' declarant party element, not under
                                                                        ' cac:PersonInformation.
                                                                        Case "cbc:Telephone"
                                                                            '11.Telephone No.
                                                                            objParty.TelephoneNumber = xmlPON1.InnerText.Trim

                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The declarant record is appended once all of its
                                                            ' children have been read.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                        Case "cac:DeclaringAgentParty"
                                                            ' The declaring-agent record uses the type code
                                                            ' "AE". It reads an identification and up to two
                                                            ' name lines, each limited to 50 characters.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "AE")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "AE"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name

                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyIdentification"

                                                                            ' The agent's cbc:ID goes to PartyCRNumber. A
                                                                            ' repeated ID overwrites the earlier one.
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        '16 Declaring Agency CR No.
                                                                                        Case "cbc:ID"
                                                                                            objParty.PartyCRNumber = xmlPON2.InnerText.Trim

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        '15.Declaring Agent's Name
                                                                                        Case "cbc:Name"
                                                                                            ' The first cbc:Name fills PartyName1 and is cut to
                                                                                            ' its first 50 characters. For example, a
                                                                                            ' 70-character name stores characters 1–50.
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The declaring-agent record is appended to Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                        Case "cac:FreightForwarderParty"
                                                            ' The freight-forwarder record uses the type code
                                                            ' "FW". Its identification and name rules match the
                                                            ' declaring agent's, including the 50-character name
                                                            ' limit.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "FW")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "FW"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        ' The forwarder's business registration ID is stored
                                                                                        ' in PartyCRNumber.
                                                                                        Case "cbc:ID"
                                                                                            '78.Freight Forwarder Business Reg. No.
                                                                                            objParty.PartyCRNumber = xmlPON2.InnerText.Trim

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:Name"
                                                                                            ' Forwarder names follow the same two-slot,
                                                                                            ' 50-character rule as the agent: first name
                                                                                            ' characters 1–50, and a second name's characters
                                                                                            ' 51–100 when it is longer than 50.
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The forwarder record is appended to Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                        Case "cac:InwardCarrierAgentParty"
                                                            ' The inward carrier-agent record uses the type code
                                                            ' "CG". It reads an ID and up to two 50-character
                                                            ' name lines.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "CG")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CG"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag

                                                                                        ' The inward carrier agent's cbc:ID goes to
                                                                                        ' PartyCRNumber, like the other agents' IDs.
                                                                                        Case "cbc:ID"
                                                                                            '79.FN/NRIC
                                                                                            objParty.PartyCRNumber = xmlPON2.InnerText.Trim

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:Name"
                                                                                            ' Name handling for the inward carrier agent repeats
                                                                                            ' the two-slot, 50-character rule.
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The inward carrier-agent record is appended to
                                                            ' Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                        Case "cac:ImporterParty"
                                                            ' The importer record uses the type code "IM". Its
                                                            ' name lines are limited to 35 characters, not 50.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "IM")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "IM"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                ' Here the test compares the tag with Equals, not
                                                                                ' through a Select Case, but the effect is the same:
                                                                                ' only cbc:ID children set PartyCRNumber, and the
                                                                                ' last one wins.
                                                                                If xmlBaseTag.Equals("cbc:ID") Then
                                                                                    objParty.PartyCRNumber = xmlPON2.InnerText.Trim
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                ' Importer names are cut at 35 characters. For
                                                                                                ' example, a 40-character first name stores
                                                                                                ' characters 1–35 in PartyName1.
                                                                                                If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                    objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 35)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                    ' A second importer name longer than 35 characters
                                                                                                    ' stores its own characters 36–70. A second name of
                                                                                                    ' 35 characters or fewer is stored whole.
                                                                                                    objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 36, 35)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The importer record is appended to Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                        Case "cac:OutwardCarrierAgentParty"
                                                            ' The outward carrier-agent record uses the type
                                                            ' code "CA", with ID and 50-character name handling
                                                            ' like the other agents.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "CA")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CA"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                ' Only cbc:ID children set the carrier's
                                                                                ' PartyCRNumber. Other children are compared and
                                                                                ' passed over.
                                                                                If xmlBaseTag.Equals("cbc:ID") Then
                                                                                    '76.Carrier Business Reg. No.
                                                                                    objParty.PartyCRNumber = xmlPON2.InnerText.Trim
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:Name"
                                                                                            ' The outward carrier's names follow the two-slot,
                                                                                            ' 50-character rule.
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The outward carrier-agent record is appended to
                                                            ' Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                        Case "cac:ExporterParty"
                                                            ' The exporter record uses the type code "EX". Its
                                                            ' identification and name sit one level deeper,
                                                            ' under cac:PartyDetail, and its address comes from
                                                            ' cac:AddressLine.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "EX")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "EX"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyDetail"
                                                                            ' Iterates the children of cac:PartyDetail.
                                                                            ' cac:PartyIdentification and cac:PartyName are
                                                                            ' handled here; other children are ignored.
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cac:PartyIdentification"
                                                                                            For Each xmlPON3 As XmlNode In xmlBaseChildMeasurement
                                                                                                xmlBaseTag = xmlPON3.Name
                                                                                                If Not xmlBaseTag = "#text" Then
                                                                                                    Select Case xmlBaseTag
                                                                                                        Case "cbc:ID"
                                                                                                            objParty.PartyCRNumber = xmlPON2.InnerText.Trim
                                                                                                    End Select
                                                                                                End If
                                                                                            Next
                                                                                        Case "cac:PartyName"
                                                                                            For Each xmlPON3 As XmlNode In xmlBaseChildMeasurement

                                                                                                xmlBaseTag = xmlPON3.Name

                                                                                                If Not xmlBaseTag = "#text" Then
                                                                                                    Select Case xmlBaseTag
                                                                                                        Case "cbc:Name"
                                                                                                            ' Exporter names use the 35-character rule with two
                                                                                                            ' slots. The first name stores characters 1–35, and
                                                                                                            ' a second name longer than 35 characters stores its
                                                                                                            ' characters 36–70.
                                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                                If Len(xmlPON3.InnerText.Trim) > 35 Then
                                                                                                                    objParty.PartyName1 = Mid(xmlPON3.InnerText.Trim, 1, 35)
                                                                                                                Else
                                                                                                                    objParty.PartyName1 = xmlPON3.InnerText.Trim
                                                                                                                End If
                                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                If Len(xmlPON3.InnerText.Trim) > 35 Then
                                                                                                                    objParty.PartyName2 = Mid(xmlPON3.InnerText.Trim, 36, 35)
                                                                                                                Else
                                                                                                                    objParty.PartyName2 = xmlPON3.InnerText.Trim
                                                                                                                End If
                                                                                                            End If
                                                                                                    End Select
                                                                                                End If
                                                                                            Next
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:AddressLine"
                                                                            ' Address children are matched by name. There is no
                                                                            ' text-node check, but text nodes match no case.
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Line"
                                                                                        ' The first two cbc:Line values fill PartyAddress1
                                                                                        ' and PartyAddress2 in order. A third line finds
                                                                                        ' both slots filled and is dropped.
                                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                                            objParty.PartyAddress1 = xmlPON2.InnerText.Trim
                                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                            objParty.PartyAddress2 = xmlPON2.InnerText.Trim
                                                                                        End If
                                                                                    ' City, subdivision code and name, postal zone and
                                                                                    ' country code are single-valued. If an element
                                                                                    ' repeats, the last one wins.
                                                                                    Case "cbc:CityName"
                                                                                        objParty.CityName = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:CountrySubentityCode"
                                                                                        objParty.CountrySubentityCode = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:CountrySubentity"
                                                                                        objParty.CountrySubentity = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:PostalZone"
                                                                                        '43.Exporter Postal Code
                                                                                        objParty.PostalZone = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:CountryCode"
                                                                                        objParty.CountryCode = xmlPON2.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The exporter record is appended to Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                        Case "cac:ConsigneeParty"
                                                            ' The consignee record uses the type code "CN". It
                                                            ' is the only party with three name slots, and it
                                                            ' also reads an address block.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "CN")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CN"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyName"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:Name"
                                                                                            ' Consignee names fill up to three slots, each
                                                                                            ' limited to 35 characters. A long first name stores
                                                                                            ' characters 1–35, and a long second name stores its
                                                                                            ' own characters 36–70.
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                    objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 35)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                    objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 36, 35)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                                                If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                    ' A third consignee name longer than 35 characters
                                                                                                    ' stores its own characters 71–105. A third name of
                                                                                                    ' 36 to 70 characters therefore stores an empty
                                                                                                    ' string, because Mid starts beyond its end. A
                                                                                                    ' fourth name is dropped.
                                                                                                    objParty.PartyName3 = Mid(xmlPON2.InnerText.Trim, 71, 35)
                                                                                                Else
                                                                                                    objParty.PartyName3 = xmlPON2.InnerText.Trim
                                                                                                End If
                                                                                            End If

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:AddressLine"
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlPON2.Name
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Line"
                                                                                        ' The consignee address follows the same two-line
                                                                                        ' rule as the exporter: the first two cbc:Line
                                                                                        ' values are kept.
                                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                                            objParty.PartyAddress1 = xmlPON2.InnerText.Trim
                                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                            objParty.PartyAddress2 = xmlPON2.InnerText.Trim
                                                                                        End If
                                                                                    Case "cbc:CityName"
                                                                                        objParty.CityName = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:CountrySubentityCode"
                                                                                        objParty.CountrySubentityCode = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:CountrySubentity"
                                                                                        objParty.CountrySubentity = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:PostalZone"
                                                                                        objParty.PostalZone = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:CountryCode"
                                                                                        objParty.CountryCode = xmlPON2.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The consignee record is appended to Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                        Case "cac:ClaimantParty"

                                                            ' The claimant record uses the type code "CC". It
                                                            ' reads cac:PartyDetail for the ID and names, and
                                                            ' cac:ClaimantInformation for the IC number and a
                                                            ' fallback name.
                                                            objParty = New Party(strJobNumber & strCRNumber & strUserID & "CC")

                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CC"

                                                            For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlPON1.ChildNodes
                                                                xmlBaseTag = xmlPON1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cac:PartyDetail"
                                                                            ' The claimant's cac:PartyDetail is read like the
                                                                            ' exporter's, but with the 50-character name rule.
                                                                            For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                                xmlBaseTag = xmlPON2.Name

                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cac:PartyIdentification"
                                                                                            For Each xmlCargoInfo14 As XmlNode In xmlBaseChildMeasurement
                                                                                                xmlBaseChildIdentifier2 = xmlCargoInfo14.ChildNodes
                                                                                                xmlBaseTag = xmlCargoInfo14.Name

                                                                                                ' Only the claimant's cbc:ID children set
                                                                                                ' PartyCRNumber. A later ID overwrites an earlier
                                                                                                ' one.
                                                                                                If xmlBaseTag.Equals("cbc:ID") Then
                                                                                                    objParty.PartyCRNumber = xmlCargoInfo14.InnerText.Trim
                                                                                                End If
                                                                                            Next
                                                                                        Case "cac:PartyName"
                                                                                            For Each xmlCargoInfo14 As XmlNode In xmlBaseChildMeasurement
                                                                                                xmlBaseChildIdentifier2 = xmlCargoInfo14.ChildNodes
                                                                                                xmlBaseTag = xmlCargoInfo14.Name
                                                                                                If Not xmlBaseTag = "#text" Then
                                                                                                    Select Case xmlBaseTag
                                                                                                        Case "cbc:Name"
                                                                                                            ' Claimant names from cac:PartyDetail use two
                                                                                                            ' 50-character slots. The first name stores
                                                                                                            ' characters 1–50, and a long second name stores its
                                                                                                            ' own characters 51–100.
                                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                                If Len(xmlCargoInfo14.InnerText.Trim) > 50 Then
                                                                                                                    objParty.PartyName1 = Mid(xmlCargoInfo14.InnerText.Trim, 1, 50)
                                                                                                                Else
                                                                                                                    objParty.PartyName1 = xmlCargoInfo14.InnerText.Trim
                                                                                                                End If
                                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                If Len(xmlCargoInfo14.InnerText.Trim) > 50 Then
                                                                                                                    objParty.PartyName2 = Mid(xmlCargoInfo14.InnerText.Trim, 51, 50)
                                                                                                                Else
                                                                                                                    objParty.PartyName2 = xmlCargoInfo14.InnerText.Trim
                                                                                                                End If
                                                                                                            End If
                                                                                                    End Select
                                                                                                End If
                                                                                            Next
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:ClaimantInformation"
                                                                            ' Claimant information supplies the IC/ID number and
                                                                            ' possibly a name.
                                                                            For Each xmlCargoInfo14 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlCargoInfo14.ChildNodes
                                                                                xmlBaseTag = xmlCargoInfo14.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:CodeValue"
                                                                                            '160. IC/ID NUMBER
                                                                                            objParty.ICNumber = xmlCargoInfo14.InnerText.Trim
                                                                                        Case "cbc:Name"
                                                                                            '159.Name
                                                                                            If Len(objParty.PartyName1) <= 0 AndAlso Len(xmlCargoInfo14.InnerText.Trim) > 0 Then
                                                                                                objParty.PartyName1 = xmlCargoInfo14.InnerText.Trim
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The claimant record is appended to Parties.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                    End Select
                                                End If
                                            Next

                                        Case "cac:Licence"
                                            ' A licence is recorded only while intLicence is below
                                            ' five, which admits four licences in total.
                                            If intLicence < 5 Then
                                                objInNonPaymentUpdatePermit.InNonPayment.Licences.Add(New Licence)
                                                ' Licences are addressed through Count - 1, meaning
                                                ' the item just added. Unlike the counter-indexed
                                                ' lists, this keeps working even if the collection
                                                ' already held entries.
                                                objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).JobNumber = strJobNumber
                                                objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).CRNumber = strCRNumber
                                                objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).UserID = strUserID
                                                ' IDNumber takes the whole trimmed inner text of
                                                ' cac:Licence. If the element has child elements,
                                                ' their text is run together into one value.
                                                objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).IDNumber = xmlB1.InnerText.Trim
                                                objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).SequenceNumber = intLicence + 1
                                            End If

                                            ' The counter rises for every cac:Licence, including
                                            ' skipped ones. Once it reaches five, no further
                                            ' licence is recorded.
                                            intLicence = intLicence + 1

                                        Case "cac:SupportingDocumentReference"
                                            ' Up to ten supporting-document references are kept.
                                            ' Each is built fully from its children and appended
                                            ' afterwards, with sequence numbers 1 to 10 in
                                            ' document order.
                                            If intSupportingDoc < 10 Then

                                                objSupportingDocRef = New SupportingDocRef
                                                objSupportingDocRef.JobNumber = strJobNumber
                                                objSupportingDocRef.CRNumber = strCRNumber
                                                objSupportingDocRef.UserID = strUserID
                                                ' The sequence is set from the counter before the
                                                ' children are read, so the numbering does not
                                                ' depend on anything inside the element.
                                                objSupportingDocRef.SequenceNumber = intSupportingDoc + 1

                                                For Each xmlSupportingDocument As XmlNode In xmlBaseChild

                                                    xmlBaseChildIdentifier = xmlSupportingDocument.ChildNodes
                                                    xmlBaseTag = xmlSupportingDocument.Name
                                                    If Not xmlBaseTag = "#text" Then
                                                        Select Case xmlBaseTag

                                                            Case "cbc:DocumentID"
                                                                objSupportingDocRef.DocumentID = xmlSupportingDocument.InnerText.Trim

                                                                '46.Supporting document reference
                                                            Case "cbc:Filename"
                                                                objSupportingDocRef.FileName = xmlSupportingDocument.InnerText.Trim

                                                        End Select
                                                    End If
                                                Next
                                                ' The reference is appended only after its children
                                                ' have been read. The counter then advances so the
                                                ' next reference gets the next sequence number.
                                                objInNonPaymentUpdatePermit.InNonPayment.SupportingDocRefs.Add(objSupportingDocRef)
                                                intSupportingDoc = intSupportingDoc + 1

                                            End If

                                        Case "cac:Invoice"

                                            ' An Invoice object is created and stamped with the
                                            ' shared keys before the cap check, so the object
                                            ' exists even if the check fails.
                                            objInvoice = New Invoice
                                            objInvoice.JobNumber = strJobNumber
                                            objInvoice.CRNumber = strCRNumber
                                            objInvoice.UserID = strUserID

                                            If intInvoice < 20 Then
                                                For Each xmlInvoices As XmlNode In xmlBaseChild
                                                    xmlBaseChildIdentifier = xmlInvoices.ChildNodes
                                                    xmlBaseTag = xmlInvoices.Name
                                                    If Not xmlBaseTag = "#text" Then
                                                        Select Case xmlBaseTag
                                                            Case "cbc:InvoiceNumber"
                                                                objInvoice.InvoiceNumber = xmlInvoices.InnerText.Trim
                                                            Case "cbc:InvoiceDate"
                                                                ' The invoice date uses the eight-character
                                                                ' year-month-day layout. Text shorter than eight
                                                                ' characters throws from Substring.
                                                                objInvoice.InvoiceDate = New System.DateTime( _
                                                                Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(0, 4)) _
                                                                , Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(4, 2)) _
                                                                , Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(6, 2)))

                                                            Case "cac:SupplierManufacturerParty"
                                                                ' Supplier/manufacturer children supply a code and
                                                                ' up to two names, which fill the first and second
                                                                ' name properties in order.
                                                                For Each xmlInvoicesSupplier As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlInvoicesSupplier.ChildNodes
                                                                    xmlBaseTag = xmlInvoicesSupplier.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:CodeValue"
                                                                                '71.Supplier/Manufacturer JD No
                                                                                objInvoice.SupplierManufacturerCode = xmlInvoicesSupplier.InnerText.Trim
                                                                            Case "cbc:Name"
                                                                                '78.Supplier/Manufacturer Name
                                                                                If Len(objInvoice.SupplierManufacturerName1) <= 0 Then
                                                                                    objInvoice.SupplierManufacturerName1 = xmlInvoicesSupplier.InnerText.Trim
                                                                                ElseIf Len(objInvoice.SupplierManufacturerName2) <= 0 Then
                                                                                    objInvoice.SupplierManufacturerName2 = xmlInvoicesSupplier.InnerText.Trim
                                                                                End If
                                                                        End Select
                                                                    End If
                                                                Next
                                                            ' The price-term value is stored in the
                                                            ' UnitPriceTermType property.
                                                            Case "cbc:UnitPriceTermValue"
                                                                objInvoice.UnitPriceTermType = xmlInvoices.InnerText.Trim
                                                            Case "cac:TotalInvoiceValue"
                                                                'Amount
                                                                For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                    xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:Amount"
                                                                                objInvoice.TotalInvoiceAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                                ' Unlike the item-level amounts, the currency here
                                                                                ' is found by scanning every attribute by name, so
                                                                                ' currencyID may appear in any position. If it is
                                                                                ' absent, the currency code stays unset.
                                                                                For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes
                                                                                    If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                        objInvoice.TotalInvoiceCurrencyCode = attributeinvoiceTotal.Value
                                                                                    End If
                                                                                Next
                                                                            Case "cbc:ExchangeRate"
                                                                                objInvoice.TotalInvoiceExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                        End Select
                                                                    End If
                                                                Next
                                                            ' Freight charge reads amount, currency, exchange
                                                            ' rate and percent into the Freight* properties,
                                                            ' using the same scan-by-name currency rule.
                                                            Case "cac:FreightCharge"
                                                                For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                    xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:Amount"
                                                                                objInvoice.FreightChargeAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                                For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes

                                                                                    If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                        objInvoice.FreightChargeCurrencyCode = attributeinvoiceTotal.Value
                                                                                    End If
                                                                                Next
                                                                            Case "cbc:ExchangeRate"
                                                                                objInvoice.FreightChargeExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            Case "cbc:ChargePercent"
                                                                                ' The charge percent is a plain number. It is stored
                                                                                ' as given and not checked against the amount.
                                                                                objInvoice.FreightChargePercent = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)

                                                                        End Select
                                                                    End If
                                                                Next
                                                            ' Insurance charge uses the identical layout,
                                                            ' writing to the Insurance* properties.
                                                            Case "cac:InsuranceCharge"
                                                                For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                    xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:Amount"
                                                                                objInvoice.InsuranceChargeAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                                For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes

                                                                                    If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                        objInvoice.InsuranceChargeCurrencyCode = attributeinvoiceTotal.Value
                                                                                    End If
                                                                                Next
                                                                            Case "cbc:ExchangeRate"
                                                                                objInvoice.InsuranceChargeExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            Case "cbc:ChargePercent"
                                                                                objInvoice.InsuranceChargePercent = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)

                                                                        End Select
                                                                    End If
                                                                Next
                                                            ' Other taxable charge uses the identical layout,
                                                            ' writing to the OtherTaxableCharge* properties.
                                                            Case "cac:OtherTaxableCharge"
                                                                For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                    xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:Amount"
                                                                                objInvoice.OtherTaxableChargeAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                                For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes
                                                                                    If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                        objInvoice.OtherTaxableChargeCurrencyCode = attributeinvoiceTotal.Value
                                                                                    End If
                                                                                Next
                                                                            Case "cbc:ExchangeRate"
                                                                                objInvoice.OtherTaxableChargeExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            Case "cbc:ChargePercent"
                                                                                objInvoice.OtherTaxableChargePercent = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)

                                                                        End Select
                                                                    End If
                                                                Next

                                                        End Select
                                                    End If
                                                Next
                                                ' The invoice is appended to Invoices after all its
                                                ' blocks have been read.
                                                objInNonPaymentUpdatePermit.InNonPayment.Invoices.Add(objInvoice)
                                            End If

                                        Case "inp:Item"
                                            ' Up to 50 items are kept. Each inp:Item appends an
                                            ' Item at index intPermitItem, so this relies on Items
                                            ' being empty when the declaration starts. Items
                                            ' beyond the fiftieth are skipped whole.
                                            If intPermitItem < 50 Then
                                                objInNonPaymentUpdatePermit.InNonPayment.Items.Add(New Item)
                                                ' Shared keys are stamped on the new item before its
                                                ' children are read.
                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).JobNumber = strJobNumber
                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CRNumber = strCRNumber
                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).UserID = strUserID

                                                For Each xmlItem As XmlNode In xmlBaseChild
                                                    xmlBaseChildIdentifier = xmlItem.ChildNodes
                                                    xmlBaseTag = xmlItem.Name
                                                    If Not xmlBaseTag = "#text" Then
                                                        Select Case xmlBaseTag

                                                            Case "cbc:ItemSequenceNumeric"
                                                                ' The item's SequenceNumber comes from the XML,
                                                                ' while the item's ItemNumber values below are
                                                                ' derived from the counter (intPermitItem + 1). The
                                                                ' two can differ if the XML numbering is not 1, 2,
                                                                ' 3.
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).SequenceNumber = Convert.ToInt32(xmlItem.InnerText.Trim)
                                                            Case "cbc:ItemHarmonizedSystemCode"
                                                                '31.Commodity Code (6 Digit HSCode1)
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).HSCode() = xmlItem.InnerText.Trim

                                                            Case "cbc:GoodsDescription"
                                                                '31.Commodity Code Description (Descriptor1)
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions.Add(New ItemDescription)

                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).DescriptionType() = "GDS"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).JobNumber() = strJobNumber
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).CRNumber() = strCRNumber
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).UserID() = strUserID
                                                                ' ItemNumber links the description to its item by
                                                                ' position: the third stored item's descriptions
                                                                ' carry ItemNumber 3.
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).ItemNumber() = intPermitItem + 1

                                                                ' The text is spread over up to eleven 50-character
                                                                ' slots. Description1 takes characters 1–50. Each
                                                                ' later slot is filled only when the text is longer
                                                                ' than that slot's start position. For example, a
                                                                ' 120-character description sets Description1 to
                                                                ' characters 1–50, Description2 to 51–100 and
                                                                ' Description3 to 101–120, and leaves Description4
                                                                ' onward unset.
                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 50 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1() = Mid(xmlItem.InnerText.Trim, 1, 50)
                                                                    Else
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1() = xmlItem.InnerText.Trim
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description2) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    ' The test is "longer than 51", so a description of
                                                                    ' exactly 51 characters leaves Description2 unset.
                                                                    If Len(xmlItem.InnerText.Trim) > 51 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description2() = Mid(xmlItem.InnerText.Trim, 51, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description3) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 101 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description3() = Mid(xmlItem.InnerText.Trim, 101, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description4) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 151 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description4() = Mid(xmlItem.InnerText.Trim, 151, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description5) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 201 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description5() = Mid(xmlItem.InnerText.Trim, 201, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description6) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 251 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description6() = Mid(xmlItem.InnerText.Trim, 251, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description7) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 301 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description7() = Mid(xmlItem.InnerText.Trim, 301, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description8) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 351 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description8() = Mid(xmlItem.InnerText.Trim, 351, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description9) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 401 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description9() = Mid(xmlItem.InnerText.Trim, 401, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description10) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 451 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description10() = Mid(xmlItem.InnerText.Trim, 451, 50)
                                                                    End If
                                                                End If

                                                                If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description11) <= 0 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                    If Len(xmlItem.InnerText.Trim) > 501 Then
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description11() = Mid(xmlItem.InnerText.Trim, 501, 50)
                                                                    End If
                                                                End If

                                                                ' intDoc advances per description, so the next
                                                                ' cbc:GoodsDescription lands at the next index with
                                                                ' SequenceNumber intDoc + 1.
                                                                intDoc = intDoc + 1
                                                            Case "cac:ItemQuantity"
                                                                '34.Statistical Quantity/UOM
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                                ' The unit is taken only when the first attribute is
                                                                                ' named unitCode. A unitCode attribute in any other
                                                                                ' position is ignored.
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemUOM() = xmlItem1.Attributes(0).Value
                                                                                End If
                                                                            ' Total dutiable quantity and its unit use the same
                                                                            ' first-attribute rule.
                                                                            Case "cbc:TotalDutiableQuantity"
                                                                                '36.Dutiable /Chargeable Weight/UOM
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).TotalDutiableQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).TotalDutiableUOM() = xmlItem1.Attributes(0).Value
                                                                                End If
                                                                            ' Dutiable quantity and its unit are stored
                                                                            ' separately from the total dutiable quantity.
                                                                            Case "cbc:DutiableQuantity"
                                                                                '36.Dutiable /Chargeable Weight/UOM
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).DutiableQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).DutiableUOM() = xmlItem1.Attributes(0).Value
                                                                                End If
                                                                            ' The alcohol percentage is read as a Double and has
                                                                            ' no unit attribute.
                                                                            Case "cbc:AlcoholPercent"
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).AlcoholPercentQuantity = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        End Select
                                                                    End If

                                                                Next

                                                            ' Country of origin is stored as trimmed text.
                                                            Case "cbc:OriginCountry"
                                                                '37.Country of Origin (OO)
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CountryOrigin() = xmlItem.InnerText.Trim
                                                            Case "cac:TransactionValue"
                                                                ' Transaction-value children supply the CIF/FOB
                                                                ' value, the last selling price and, under
                                                                ' cac:UnitPriceValue, the unit price's amount,
                                                                ' currency and exchange rate.
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:ItemCIFFOBValue"
                                                                            '38.CIF/FOB Value
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CIFFOBAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        Case "cbc:LastSellingPriceValue"
                                                                            '39.Price Details – Last Selling Price
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).LastSellingPriceAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        Case "cac:UnitPriceValue"

                                                                            ' Iterating the node itself walks its children.
                                                                            ' Amount and exchange rate are matched by name.
                                                                            For Each xmlItem1a As XmlNode In xmlItem1
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:Amount"
                                                                                            '41.Statistical Unit Price (currency)
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).UnitPriceAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                            ' The currency is read from the first attribute
                                                                                            ' only, and only when it is named currencyID. There
                                                                                            ' is no count check before Attributes(0) is read.
                                                                                            If xmlItem1a.Attributes(0).Name = "currencyID" Then
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).UnitPriceCurrencyCode = xmlItem1a.Attributes(0).Value
                                                                                            End If
                                                                                        Case "cbc:ExchangeRate"
                                                                                            '42.Statistical Unit Price (Exch.Rate)
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).UnitPriceExchangeRate = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                Next
                                                            Case "cac:OptionalItemCharge"
                                                                '43. Dumping Duty Per – Unit (currency) 44.Dumping Duty Per – Unit (Exch.Rates)

                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildMeasurement = xmlItem1.ChildNodes
                                                                    xmlBaseTag = xmlItem1.Name

                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:Amount"
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OptionalItemChargeAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                                ' Like the unit price, the currency must be the
                                                                                ' first attribute. This check also reads
                                                                                ' Attributes(0) without testing the attribute count.
                                                                                If xmlItem1.Attributes(0).Name = "currencyID" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OptionalItemChargeCurrencyCode = xmlItem1.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:ExchangeRate"
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        End Select
                                                                    End If
                                                                Next

                                                            Case "cac:CASCProduct"
                                                                ' Up to five CASC products per item are kept.
                                                                ' intHCPC numbers them within the item and is reset
                                                                ' after each item.
                                                                If intHCPC < 5 Then
                                                                    objItemCASCProduct = New ItemCASCProduct
                                                                    objItemCASCProduct.JobNumber() = strJobNumber
                                                                    objItemCASCProduct.CRNumber() = strCRNumber
                                                                    objItemCASCProduct.UserID = strUserID

                                                                    ' The product is tied to its item by position
                                                                    ' (ItemNumber) and to its order within the item
                                                                    ' (SequenceNumber). For example, the second product
                                                                    ' of the first item gets the pair (1, 2).
                                                                    objItemCASCProduct.ItemNumber() = intPermitItem + 1
                                                                    objItemCASCProduct.SequenceNumber() = intHCPC + 1

                                                                    For Each xmlItemHPCPC As XmlNode In xmlBaseChildIdentifier

                                                                        xmlBaseChildDetail = xmlItemHPCPC.ChildNodes
                                                                        xmlBaseTag = xmlItemHPCPC.Name
                                                                        If Not xmlBaseTag = "#text" Then
                                                                            Select Case xmlBaseTag
                                                                                ' The product code is stored here. Additional
                                                                                ' identifications read later in the same product
                                                                                ' copy this value.
                                                                                Case "cbc:CASCProductCode"
                                                                                    '114.Controlled Item Code
                                                                                    objItemCASCProduct.CASCProductCode() = xmlItemHPCPC.InnerText.Trim
                                                                                Case "cbc:CASCProductQuantity"
                                                                                    '116.Quota Purchased/Import Qty/UOM
                                                                                    objItemCASCProduct.CASCProductQuantity() = Convert.ToDouble(xmlItemHPCPC.InnerText.Trim)

                                                                                    ' The quantity's unit follows the first-attribute
                                                                                    ' unitCode rule used elsewhere on the item.
                                                                                    If xmlItemHPCPC.Attributes.Count > 0 AndAlso xmlItemHPCPC.Attributes(0).Name = "unitCode" Then
                                                                                        objItemCASCProduct.CASCProductUOM() = xmlItemHPCPC.Attributes(0).Value
                                                                                    End If

                                                                                Case "cac:AdditionalCASCIdentification"
                                                                                    ' Up to 50 additional identifications per product
                                                                                    ' are kept. Each is appended at index intHPCPC and
                                                                                    ' carries item number, product sequence and its own
                                                                                    ' sequence from one.
                                                                                    If intHPCPC < 50 Then
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional)
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).JobNumber() = strJobNumber
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CRNumber() = strCRNumber
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).UserID() = strUserID

                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).ItemNumber() = intPermitItem + 1
                                                                                        ' Three keys locate the entry: item number, product
                                                                                        ' sequence and additional sequence. For example, the
                                                                                        ' first additional of product 2 on item 1 gets (1,
                                                                                        ' 2, 1).
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).SequenceNumber() = intHCPC + 1
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).AdditionalSequenceNumber() = intHPCPC + 1
                                                                                        ' The product code is copied at the moment this
                                                                                        ' element is read. cbc:CASCProductCode must
                                                                                        ' therefore come before
                                                                                        ' cac:AdditionalCASCIdentification in the product,
                                                                                        ' or the copy will not hold it.
                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCProductCode = objItemCASCProduct.CASCProductCode.Trim

                                                                                        ' The three CASC code slots are filled by element
                                                                                        ' name from the identification's children. Any slot
                                                                                        ' missing from the XML stays unset.
                                                                                        For Each xmlItemHPCPC1 As XmlNode In xmlBaseChildDetail

                                                                                            xmlBaseChildMeasurement = xmlItemHPCPC1.ChildNodes
                                                                                            xmlBaseTag = xmlItemHPCPC1.Name
                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:CASCCodeOne"
                                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCCodeOne = xmlItemHPCPC1.InnerText.Trim
                                                                                                    Case "cbc:CASCCodeTwo"
                                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCCodeTwo = xmlItemHPCPC1.InnerText.Trim
                                                                                                    Case "cbc:CASCCodeThree"
                                                                                                        objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCCodeThree = xmlItemHPCPC1.InnerText.Trim

                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                        ' Advancing after each stored identification keeps
                                                                                        ' intHPCPC equal to the collection's count.
                                                                                        intHPCPC = intHPCPC + 1
                                                                                    End If

                                                                                Case "cac:EndUseDescription"

                                                                                    ' The end-use text attaches to the most recently
                                                                                    ' added additional identification (index intHPCPC -
                                                                                    ' 1). At least one cac:AdditionalCASCIdentification
                                                                                    ' must therefore come before it in the same product.
                                                                                    For Each xmlItemHPCPC1 As XmlNode In xmlBaseChildDetail

                                                                                        xmlBaseTag = xmlItemHPCPC1.Name

                                                                                        If xmlBaseTag.Equals("cbc:EndUseLine") Then
                                                                                            ' Only the first cbc:EndUseLine is kept. Later lines
                                                                                            ' find EndUseDescription1 already filled.
                                                                                            If Len(objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC - 1).EndUseDescription1) <= 0 Then
                                                                                                objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC - 1).EndUseDescription1 = xmlItemHPCPC1.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                    Next
                                                                            End Select
                                                                        End If
                                                                    Next

                                                                    ' The identification counter is reset so the next
                                                                    ' product's additionals start at one. The product
                                                                    ' counter advances so the next product gets the next
                                                                    ' sequence.
                                                                    intHPCPC = 0
                                                                    intHCPC = intHCPC + 1
                                                                    ' The product is appended to the item only after all
                                                                    ' of its children have been read, so it is added
                                                                    ' fully built.
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemCASCProducts.Add(objItemCASCProduct)
                                                                End If
                                                            Case "cbc:BrandName"
                                                                '50.Brand Of Cigarette
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).BrandName() = xmlItem.InnerText.Trim

                                                                '51.Model/Type
                                                            Case "cbc:ModelDescription"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ModelDescription() = xmlItem.InnerText.Trim

                                                            Case "cbc:DangerousGoodsIndicator"
                                                                ' The comparison is exact and case-sensitive. Only
                                                                ' "true" sets the indicator to "Y". Any other text,
                                                                ' including "True", leaves it unchanged.
                                                                If xmlItem.InnerText.Trim = "true" Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).DangerousGoodsIndicator() = "Y"
                                                                End If

                                                            Case "cac:PackingDescription"
                                                                '56/57. Outer (Qty/UOM)
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:OuterPackQuantity"
                                                                                ' Convert.ToInt32 rejects decimal or empty text, so
                                                                                ' pack quantities must be whole numbers.
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OuterPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OuterPackUOM() = xmlItem1.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:InPackQuantity"

                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InPackUOM() = xmlItem1.Attributes(0).Value
                                                                                End If

                                                                            Case "cbc:InnerPackQuantity"
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InnerPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InnerPackUOM() = xmlItem1.Attributes(0).Value
                                                                                End If

                                                                            Case "cbc:InmostPackQuantity"
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InmostPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InmostPackUOM() = xmlItem1.Attributes(0).Value
                                                                                End If

                                                                        End Select
                                                                    End If
                                                                Next

                                                            Case "cac:ShippingMarksInformation"
                                                                ' The cap is checked once at the start of each
                                                                ' cac:ShippingMarksInformation block, while intSOC
                                                                ' counts marks across all such blocks in the current
                                                                ' item.
                                                                If intSOC < 31 Then
                                                                    For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                        xmlBaseTag = xmlItem1.Name
                                                                        If Not xmlBaseTag = "#text" Then
                                                                            Select Case xmlBaseTag
                                                                                Case "cbc:ShippingMarks"
                                                                                    ' Each cbc:ShippingMarks appends a mark record at
                                                                                    ' index intSOC.
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).JobNumber = strJobNumber
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).CRNumber = strCRNumber
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).UserID = strUserID
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).ItemNumber = intPermitItem + 1
                                                                                    ' Mark records are numbered 1, 2, 3 within the item,
                                                                                    ' and ItemNumber ties them to the item's position.
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).SequenceNumber = intSOC + 1
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).MarksAndNumbers = xmlItem1.InnerText.Trim
                                                                                    intSOC = intSOC + 1

                                                                            End Select
                                                                        End If

                                                                    Next

                                                                End If

                                                            Case "cac:LotIdentification"

                                                                ' Current lot, previous lot and marking are single
                                                                ' values per item. A repeated element overwrites the
                                                                ' earlier value.
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:CurrentLotNumber"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CurrentLotNumber = xmlItem1.InnerText.Trim
                                                                        Case "cbc:PreviousLotNumber"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).PreviousLotNumber = xmlItem1.InnerText.Trim

                                                                        Case "cbc:Marking"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).Marking = xmlItem1.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            ' The inward house bill number is stored as trimmed
                                                            ' text.
                                                            Case "cbc:InHAWBHUCRHBLNumber"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).InHAWBHUCRHBLNumber = xmlItem.InnerText.Trim

                                                            Case "cbc:OutHAWBHUCRHBLNumber"
                                                                '57.HAWB/HUCR/House BL Number(Out)
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OutHAWBHUCRHBLNumber = xmlItem.InnerText.Trim

                                                            ' The item's invoice number is kept as text. The
                                                            ' code does not link it to the Invoices collection.
                                                            Case "cbc:ItemInvoiceNumber"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ItemInvoiceNumber() = xmlItem.InnerText.Trim

                                                            Case "cac:MotorVehicle"

                                                                ' Motor-vehicle details supply the engine capacity
                                                                ' with its unit and the original registration date.
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:EngineCapacity"
                                                                                '63.Engine Capacity (cc)
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).EngineCapacityValue = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                                If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).EngineCapacityCode = xmlItem1.Attributes(0).Value
                                                                                End If

                                                                                '69.Original/First Registration Date
                                                                            Case "cbc:OriginalRegistrationDate"
                                                                                ' The registration date uses the eight-character
                                                                                ' year-month-day layout.
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OriginalRegistrationDate() = New System.DateTime( _
                                                                                                                        Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(0, 4)) _
                                                                                                                        , Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(4, 2)) _
                                                                                                                        , Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(6, 2)))
                                                                        End Select
                                                                    End If
                                                                Next

                                                            Case "cac:Tariff"

                                                                ' Tariff children supply the preferential code and
                                                                ' three tax blocks (GST, excise, customs), plus
                                                                ' other tax. Each block has its own rate, unit and
                                                                ' amount properties on the item.
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:PerferentialCode"
                                                                                '35. Preferential Code
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).PreferentialCode() = xmlItem1.InnerText.Trim

                                                                            ' GST has a percentage and an amount. The percentage
                                                                            ' is read with Convert.ToInt32 and the amount as a
                                                                            ' Double.
                                                                            Case "cac:GoodsAndServicesTax"

                                                                                For Each xmlItem1a As XmlNode In xmlBaseChildDetail

                                                                                    xmlBaseTag = xmlItem1a.Name
                                                                                    If Not xmlBaseTag = "#text" Then
                                                                                        Select Case xmlBaseTag
                                                                                            Case "cbc:GoodsAndServicesTaxPercent"
                                                                                                '49. GST Of Charges (%)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).GoodsServicesTaxPercent = Convert.ToInt32(xmlItem1a.InnerText.Trim)

                                                                                            Case "cbc:GoodsAndServicesTaxAmount"
                                                                                                '50.Amount Of GST Charges (RM)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).GoodsServicesTaxAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                        End Select
                                                                                    End If
                                                                                Next
                                                                            ' Excise duty reads a rate, a rate unit given as
                                                                            ' text, and an amount.
                                                                            Case "cac:ExciseDuty"

                                                                                For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                    xmlBaseTag = xmlItem1a.Name
                                                                                    If Not xmlBaseTag = "#text" Then
                                                                                        Select Case xmlBaseTag
                                                                                            Case "cbc:DutyRate"
                                                                                                '45. Excise Duty (Rate)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ExciseDutyRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                            Case "cbc:DutyRateUnit"
                                                                                                '46.Excise Duty (UOM)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ExciseDutyRateUOM() = xmlItem1a.InnerText.Trim
                                                                                            Case "cbc:DutyAmount"
                                                                                                '47.Amount of Excise Duty (Rm)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).ExciseDutyRateAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                        End Select
                                                                                    End If
                                                                                Next
                                                                            ' Customs duty uses the same rate, unit and amount
                                                                            ' layout as excise duty, writing to the CustomsDuty*
                                                                            ' properties.
                                                                            Case "cac:CustomsDuty"

                                                                                For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                    xmlBaseTag = xmlItem1a.Name
                                                                                    If Not xmlBaseTag = "#text" Then
                                                                                        Select Case xmlBaseTag
                                                                                            Case "cbc:DutyRate"
                                                                                                '43. Customs Duty (Rate)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CustomsDutyRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                            Case "cbc:DutyRateUnit"
                                                                                                '44.Customs Duty (UOM)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CustomsDutyRateUOM() = xmlItem1a.InnerText.Trim
                                                                                            Case "cbc:DutyAmount"
                                                                                                '45.Amount of Customs Duty (Rm)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).CustomsDutyRateAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        End Select
                                                                                    End If
                                                                                Next
                                                                            ' Other tax uses the same layout, writing to the
                                                                            ' OtherTax* properties.
                                                                            Case "cac:OtherTax"

                                                                                For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                    xmlBaseTag = xmlItem1a.Name
                                                                                    If Not xmlBaseTag = "#text" Then
                                                                                        Select Case xmlBaseTag
                                                                                            Case "cbc:DutyRate"
                                                                                                '47. Import Duty (Rate)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OtherTaxRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                            Case "cbc:DutyRateUnit"
                                                                                                '48. Import Duty (UOM) TAX
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OtherTaxRateUOM() = xmlItem1a.InnerText.Trim

                                                                                            Case "cbc:DutyAmount"
                                                                                                '49. Amount of Import Duty (Rm)
                                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intPermitItem).OtherTaxAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                        End Select
                                                                                    End If
                                                                                Next

                                                                        End Select
                                                                    End If
                                                                Next

                                                        End Select
                                                    End If
                                                Next

                                                '2.Loop for CASC Products
                                                intHCPC = 0
                                                '3.Loop for Additional CASC Id
                                                intHPCPC = 0
                                                '4.Loop for Shipping Mark
                                                intSOC = 0
                                                '5. Loop for Item Description
                                                intDoc = 0

                                                ' The per-item counters above were reset because
                                                ' they index lists that belong to the current item.
                                                ' intPermitItem then advances so the next inp:Item
                                                ' appends at the next index.
                                                intPermitItem = intPermitItem + 1
                                            End If

                                        Case "inp:Summary"
                                            ' The summary section supplies declaration-wide
                                            ' totals. They are stored as read and not recomputed
                                            ' from the items.
                                            For Each xmlDeclarantInfo15 As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlDeclarantInfo15.ChildNodes

                                                xmlBaseTag = xmlDeclarantInfo15.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:NumberOfItems"
                                                            ' The declared item count is taken as stated and not
                                                            ' compared with the number of inp:Item elements
                                                            ' read.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.NumberOfItems() = Convert.ToInt32(xmlDeclarantInfo15.InnerText.Trim)
                                                        Case "cbc:TotalCIFFOBValue"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalCIFFOBAmount() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)

                                                        Case "cbc:TotalOuterPack"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalOuterPackValue() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)
                                                            ' The outer-pack unit is taken only if the first
                                                            ' attribute is unitCode, the same rule as on the
                                                            ' items.
                                                            If xmlDeclarantInfo15.Attributes.Count > 0 AndAlso xmlDeclarantInfo15.Attributes(0).Name = "unitCode" Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalOuterPackUOM() = xmlDeclarantInfo15.Attributes(0).Value
                                                            End If

                                                        ' The total gross weight and its unit follow the
                                                        ' same pattern as the outer pack.
                                                        Case "cbc:TotalGrossWeight"
                                                            '120.Individual Total Gross Weight
                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGrossWeightValue() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)

                                                            If xmlDeclarantInfo15.Attributes.Count > 0 AndAlso xmlDeclarantInfo15.Attributes(0).Name = "unitCode" Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGrossWeightUOM() = xmlDeclarantInfo15.Attributes(0).Value
                                                            End If

                                                        Case "cac:TotalTariff"
                                                            ' Total tariff children each map one named total to
                                                            ' the matching Summary property.
                                                            For Each xmlDeclarantInfo15a As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlDeclarantInfo15a.Name
                                                                If Not xmlBaseTag = "#text" Then

                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:TotalGoodsAndServicesTaxAmount"
                                                                            '74.Total GST Charges (Rm)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGoodsServicesTaxAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                        Case "cbc:TotalExciseDutyAmount"
                                                                            '71.Excise Duty (Rm)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalExciseDutyAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                        Case "cbc:TotalCustomsDutyAmount"
                                                                            '72.Customs Duty (Rm)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalCustomsDutyAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                        Case "cbc:TotalOtherTaxAmount"
                                                                            '73.Other Charge (Rm)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalOtherTaxAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                        ' The payable amount is stored as read, not derived
                                                                        ' from the other totals.
                                                                        Case "cbc:TotalAmountPayable"
                                                                            '182.Amount Payable (Rm)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalAmountPayable() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                    End Select
                                                                End If
                                                            Next

                                                    End Select
                                                End If
                                            Next
                                    End Select
                                End If
                            Next

                            ' These counters are cleared after the declaration. A second
                            ' inp:Declaration would therefore index Items and the other
                            ' collections from zero again, even though those collections still
                            ' hold the first declaration's entries.
                            intHCPC = 0
                            intInvoice = 0
                            intPermitItem = 0


                        Case "cac:Permit"

                            ' The Permit object is stamped with the shared keys before its
                            ' children are read. Like the declaration sub-objects, it is not
                            ' created here and must already exist on the passed object.
                            objInNonPaymentUpdatePermit.Permit.JobNumber = strJobNumber
                            objInNonPaymentUpdatePermit.Permit.CRNumber = strCRNumber
                            objInNonPaymentUpdatePermit.Permit.UserID = strUserID

                            For Each xmlNode2 As System.Xml.XmlNode In nList2
                                nList3 = xmlNode2.ChildNodes
                                strNodeName = xmlNode2.Name
                                If Not strNodeName = "#text" Then
                                    Select Case strNodeName
                                        Case "cbc:PermitNumber"
                                            objInNonPaymentUpdatePermit.Permit.PermitNumber = xmlNode2.InnerText.Trim
                                            ' The permit number is also copied into
                                            ' UpdateInNonPayment. This uses the Update built by
                                            ' the cac:Update branch, so cac:Update must come
                                            ' before cac:Permit. A later cac:Update would replace
                                            ' that object and lose the copied number.
                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdatePermitNumber = xmlNode2.InnerText.Trim
                                        Case "cbc:CertificateNumber" : objInNonPaymentUpdatePermit.Permit.CertificateNumber = xmlNode2.InnerText.Trim

                                        ' The original approval time uses the 14-digit layout:
                                        ' characters 1–4 year, 5–6 month, 7–8 day, 9–10 hour,
                                        ' 11–12 minute and 13–14 second, tagged as local time.
                                        Case "cbc:OriginalApprovalDatetime" : objInNonPaymentUpdatePermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                        Case "cac:PermitValidityPeriod"
                                            ' The validity start and end dates use the
                                            ' eight-character date layout with no time part.
                                            For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                strNodeName = xmlNode3.Name
                                                If Not strNodeName = "#text" Then
                                                    Select Case strNodeName
                                                        Case "cbc:StartDate" : objInNonPaymentUpdatePermit.Permit.PermitValidityStartDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))
                                                        Case "cbc:EndDate" : objInNonPaymentUpdatePermit.Permit.PermitValidityEndDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))

                                                    End Select
                                                End If
                                            Next

                                        ' The CA approval time is parsed with the same 14-digit
                                        ' layout as the original approval time.
                                        Case "cbc:CAApprovalDatetime" : objInNonPaymentUpdatePermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                        Case "cbc:PermitApprovalDatetime"
                                            ' The permit approval time is stored twice: in full as
                                            ' PermitApprovalDateTime, and with only the year,
                                            ' month and day as PermitApprovalDate.
                                            objInNonPaymentUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                            objInNonPaymentUpdatePermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)))

                                        Case "cac:CAApprovalCondition"
                                            ' Up to 20 CA approval conditions are kept, indexed by
                                            ' intHBCountR. That counter was reset after the
                                            ' amendment block, so it starts at zero here.
                                            If intHBCountR < 20 Then
                                                objInNonPaymentUpdatePermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                                objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).JobNumber = strJobNumber
                                                objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).CRNumber = strCRNumber
                                                objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).UserID = strUserID
                                                objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).SequenceNumber = intHBCountR + 1
                                                ' Each condition is tagged with the type "CAA"
                                                ' before its children are read.
                                                objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionType = "CAA"
                                                For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                    strNodeName = xmlNode3.Name
                                                    If Not strNodeName = "#text" Then
                                                        Select Case strNodeName
                                                            Case "cbc:AgencyCode" : objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).AgencyCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionCode" : objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionDescription"
                                                                ' Condition descriptions are not trimmed. Text
                                                                ' longer than 512 characters is passed through
                                                                ' RemoveExtraSpaces before storing, while shorter
                                                                ' text is stored unchanged.
                                                                If Len(xmlNode3.InnerText) > 512 Then
                                                                    objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
                                                                Else
                                                                    objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCodeDescription1 = xmlNode3.InnerText
                                                                End If
                                                        End Select
                                                    End If
                                                Next
                                                intHBCountR += 1
                                            End If
                                        Case "cac:SCApprovalCondition"

                                            ' Up to 20 SC approval conditions are kept, counted
                                            ' separately by intHBCountTS and numbered from one.
                                            If intHBCountTS < 20 Then
                                                objInNonPaymentUpdatePermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                                objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).JobNumber = strJobNumber
                                                objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).CRNumber = strCRNumber
                                                objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).UserID = strUserID
                                                objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).SequenceNumber = intHBCountTS + 1
                                                objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionType = "CAA"

                                                For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                    strNodeName = xmlNode3.Name
                                                    If Not strNodeName = "#text" Then
                                                        Select Case strNodeName
                                                            Case "cbc:AgencyCode" : objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).AgencyCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionCode" : objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionDescription"
                                                                If Len(xmlNode3.InnerText) > 512 Then
                                                                    objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
                                                                Else
                                                                    objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCodeDescription1 = xmlNode3.InnerText
                                                                End If
                                                        End Select
                                                    End If

                                                Next
                                                ' Advancing after each stored condition keeps the
                                                ' counter equal to the list count for the next Add.
                                                intHBCountTS += 1
                                            End If
                                    End Select
                                End If
                            Next
                            ' Both condition counters are reset so that any later cac:Permit block
                            ' indexes its lists from zero.
                            intHBCountR = 0
                            intHBCountTS = 0
                    End Select
                End If
            End If
        Next

        ' Update_MessageType is called on the filled permit object only after every top-level node
        ' has been parsed.
        objInNonPaymentUpdatePermit.Update_MessageType()
        ' A message object is created for the same job, CR number and user, with the fourth
        ' constructor argument True. Its message type is set before LoadRecord runs, so that value
        ' is already in place when the stored record is loaded.
        objTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objTradeNetMessage.MessageType = "INPUPT"
        objTradeNetMessage.LoadRecord()
        ' DateSubmitted is read from the loaded record and assigned back unchanged.
        dtTran = objTradeNetMessage.DateSubmitted
        objTradeNetMessage.DateSubmitted = dtTran
        ' The loaded message is marked printable, stamped with the current local time as the
        ' received time, and given status "R". These values are set before its Update_MessageType
        ' call.
        objTradeNetMessage.PermitPrintIndicator = True
        objTradeNetMessage.DateReceived = DateTime.Now
        objTradeNetMessage.MessageStatus = "R"
        objTradeNetMessage.Update_MessageType()
        ' The header record for the same keys is loaded with message type INPUPT and passed to
        ' Update_MessageType without any property being changed in between.
        objOptHeaderR = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objOptHeaderR.MessageType = "INPUPT"
        objOptHeaderR.LoadRecord()
        objOptHeaderR.Update_MessageType()

        form_Reports = New CalnoRix.Reports.Reports
        ' The audit entry combines the job number and the fixed type INPUPT, separated by a slash.
        ' For example, job "J1" produces "Receive Document References : J1/INPUPT".
        form_Reports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "INPUPT")
        form_Reports = Nothing
        ' The returned value is the message object updated above, not objInNonPaymentUpdatePermit.
        ' That object reaches the caller through the ByRef parameter, already filled in place.
        saveInNonPaymentUpdatePermit = objTradeNetMessage
    End Function

End Class
