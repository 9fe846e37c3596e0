Option Strict Off
Option Explicit On

Imports CalnoRix.Reports
Imports System.Xml
Imports TradEPermit


Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Fills objOutwardUpdatePermit from the top-level nodes of an outward permit update reply. It
    ''' then marks the stored OUTUPT message as received and printable, refreshes the OUTUPT header
    ''' and writes an audit trail entry. Only cac:Update, out:Declaration and cac:Permit are read;
    ''' any other node name is ignored. Every row created here is stamped with strJobNumber,
    ''' strCRNumber and strUserID. strRecipientID is used as the declarant ID unless the header
    ''' carries its own cbc:DeclarantID. Nothing is caught here. A malformed number or date throws
    ''' out of the method with the permit partly filled, and the message and header records are not
    ''' touched. Returns the message record after its status has been set.
    ''' </summary>
    Private Shared Function saveOutwardUpdatePermit(ByRef objOutwardUpdatePermit As UC.OutwardUpdatePermit, strUserID As String, strJobNumber As String, strCRNumber As String, strRecipientID As String, xmlBase2 As XmlNodeList) As UC.TradeNetMessage
        ' These counters are list indexes shared by several unrelated sections. Each section
        ' resets the ones it used when it finishes, so the next section indexes its own list from
        ' 0. Wherever a list is indexed by a counter right after Add, the counter must equal the
        ' list's count before that Add. This only holds while the list starts empty, so a permit
        ' object that already holds rows would have its old rows overwritten instead of the new
        ' ones.
        Dim ns_ItemSequence As Integer = 0
        Dim i_Declaration As Integer = 0
        ' Only the cac:SupportingDocumentReference branch uses this counter. There it is both the
        ' cap test and the source of each reference's SequenceNumber, which is the counter plus
        ' one, so the third reference kept is numbered 3.
        Dim ns_Update_InForce_Indicator As Integer = 0
        ' i_Permit indexes two different lists: SC update rows inside cac:Amendment and SC
        ' approval conditions inside cac:Permit. The amendment branch, the end of out:Declaration
        ' and the end of cac:Permit each zero it. Each of those lists therefore starts at index 0
        ' when its section begins.
        Dim i_Permit As Integer = 0
        ' j_Party indexes several unrelated lists in turn: extension reasons, customs procedure
        ' codes, certificate details, transport equipment, transports and CA approval conditions.
        ' The out:Party branch does not read or change it, because parties are appended as
        ' finished objects rather than addressed by index.
        Dim j_Party As Integer = 0
        ' k_SDF is the row index and cap for amendment reasons. It is also the row index for
        ' additional CASC identifications inside one product, and it is read as a cap in the
        ' certificate section. It is zeroed after each amendment block, each certificate block,
        ' each CASC product and each item.
        Dim k_SDF As Integer = 0
        ' ns_MarksAndNumbers indexes and numbers shipping marks within one item, and the
        ' certificate section reads it as a cap for transport details. It is cleared after each
        ' amendment block, each certificate block and each item, so it holds a per-item count
        ' while items are read.
        Dim ns_MarksAndNumbers As Integer = 0
        ' ns_CertifDesc is the index and sequence source for certificate description rows within
        ' one cac:ItemCertificate block. It is cleared both at the end of that block and at the
        ' end of the item.
        Dim ns_CertifDesc As Integer = 0
        ' ns_SDF indexes the goods description rows of the current item and gives each one its
        ' SequenceNumber. It goes back to 0 after every item, so each item's descriptions start
        ' again at 1.
        Dim ns_SDF As Integer = 0
        ' ns_ItemCASC is the index of the current CASC product within an item and the source of
        ' its SequenceNumber. It also feeds the SequenceNumber of that product's additional
        ' identification rows.
        Dim ns_ItemCASC As Integer = 0
        ' Only the cac:Licence branch uses int_MessageSequence, as its cap test and numbering
        ' base. Nothing in the method resets it, so its count runs across every out:Declaration in
        ' the reply rather than restarting per declaration.
        Dim int_MessageSequence As Integer = 1
        ' i_MessageSequence numbers header remarks and indexes processing codes inside a customs
        ' procedure code block. It is zeroed after each cac:Remarks block, after each procedure
        ' code block and at the end of each header, so both uses start from 0.
        Dim i_MessageSequence As Integer = 0
        ' ns_CASCProduct is used only inside out:Certificate, where it numbers the ADD rows of
        ' CertificateDetailsOthers. It is zeroed on entry to each certificate block, so every
        ' certificate numbers its ADD rows from 1.
        Dim ns_CASCProduct As Integer = 0
        ' ns_TariffExciseDuty is used only inside out:Certificate, where it numbers the TRA rows
        ' of CertificateDetailsOthers. Like the ADD counter, it is zeroed on entry to each
        ' certificate block.
        Dim ns_TariffExciseDuty As Integer = 0

        ' dtmTempDate is scratch space for every parsed date and timestamp. Each date branch
        ' assigns it in full before copying it to its target field, so no part of one date carries
        ' over into the next.
        Dim dtmTempDate As Date

        ' objPartyGroup is reused by every party role branch. Each branch assigns a New instance
        ' before filling it, so a party appended earlier is never changed by a later role block.
        Dim objPartyGroup As UC.Party
        ' tnTemp is assigned only after the parsing loop ends, and it is the value the method
        ' returns.
        Dim tnTemp As UC.TradeNetMessage

        ' xmlBase2Child holds the children of the current top-level node. It is reassigned at the
        ' top of every outer iteration before any branch reads it.
        Dim xmlBase2Child As XmlNodeList
        Dim xmlNode0 As System.Xml.XmlNode
        Dim xmlNode1Child As XmlNodeList
        ' xmlNode2 and xmlNode2Child are shared by every second-level loop in the method. Each
        ' loop that reads xmlNode2Child reassigns it from the current node first, so a value from
        ' an earlier section is never read.
        Dim xmlNode2 As XmlNode
        Dim xmlNode2Child As XmlNodeList

        Dim xmlNode3 As XmlNode
        Dim xmlNode3Child As XmlNodeList
        Dim xmlNode4 As XmlNode
        Dim xmlNode4Child As XmlNodeList
        Dim xmlNode5 As XmlNode
        Dim xmlNode5Child As XmlNodeList
        Dim strNodeName As String

        ' xmlNodeCL walks the children of a cac:SupportingDocumentReference and is not used
        ' anywhere else.
        Dim xmlNodeCL As XmlNode
        ' xmlNodeI and xmlNodeI_Child walk the direct children of one out:Item. The xmlNodeI_n
        ' variables below walk deeper levels inside that item.
        Dim xmlNodeI As XmlNode
        Dim xmlNodeI_Child As XmlNodeList
        ' Each supporting document reference is built in this variable and filled completely
        ' before it is appended to SupportingDocRefs.
        Dim objSupportingDocRef As UC.SupportingDocRef

        Dim xmlNodeI_1 As XmlNode
        Dim xmlNodeI_Child_1 As XmlNodeList
        Dim xmlNodeI_2 As XmlNode
        Dim xmlNodeI_3 As XmlNode
        Dim xmlNodeI_Child_3 As XmlNodeList
        Dim xmlNodeI_4 As XmlNode
        Dim xmlNodeI_5 As XmlNode
        Dim xmlNodeI_6 As XmlNode
        Dim xmlNodeI_7 As XmlNode

        ' xmlNodeCASC is shared by the additional-identification loop and the end-use loop. Both
        ' sit inside the same cac:CASCProduct and run one after another, never nested.
        Dim xmlNodeCASC As XmlNode
        Dim xmlNodeCASC_Child As XmlNodeList
        Dim xmlNodeI_SMI As XmlNode
        Dim xmlNodeI_IC As XmlNode
        Dim xmlNodeI_Child_IC As XmlNodeList
        Dim xmlNodeI_TF As XmlNode
        Dim xmlNodeI_Child_TF As XmlNodeList


        ' Top-level sections are handled in the order they appear in xmlBase2. Several fields can
        ' be written from more than one section, so the same data in a different order can store
        ' different values. An empty list skips the loop, but the message record, header and audit
        ' writes after it still run.
        For Each xmlNode0 In xmlBase2
            ' The section's children are captured before dispatch so that each branch can iterate
            ' over them directly.
            xmlBase2Child = xmlNode0.ChildNodes
            ' Each top-level node is dispatched by name, and names not listed in the Select Case
            ' are ignored.
            If xmlNode0.Name.Length > 0 Then
                ' XmlNode.Name is the qualified name, prefix included. Matching therefore depends
                ' on the reply using exactly the prefixes written in these Case labels. The same
                ' element written with a different prefix falls through and is ignored.
                Select Case xmlNode0.Name

                    ' cac:Update carries the update request itself: the indicator, request and
                    ' permit numbers, and optional refund and amendment details. All of it is
                    ' written into UpdateOutward.
                    Case "cac:Update"   'Outward Update
                        For Each xmlNode1 As XmlNode In xmlBase2Child
                            xmlNode1Child = xmlNode1.ChildNodes
                            Select Case xmlNode1.Name
                                Case "cbc:UpdateIndicatorCode"
                                    ' The code is stored trimmed and is not checked, so any text
                                    ' is accepted here.
                                    objOutwardUpdatePermit.UpdateOutward.UpdateIndicatorCode = xmlNode1.InnerText.Trim
                                Case "cbc:UpdateRequestNumber"
                                    ' Convert.ToInt32 throws FormatException on empty or
                                    ' non-numeric text, which stops the whole method.
                                    objOutwardUpdatePermit.UpdateOutward.UpdateRequestNumber = Convert.ToInt32(xmlNode1.InnerText.Trim)
                                Case "cbc:UpdatePermitNumber"
                                    objOutwardUpdatePermit.UpdateOutward.UpdatePermitNumber = xmlNode1.InnerText.Trim
                                Case "cbc:CertificateNumber"
                                    ' This CertificateNumber goes to UpdateOutward. The cac:Permit
                                    ' section writes a separate Permit.CertificateNumber, and
                                    ' neither value affects the other.
                                    objOutwardUpdatePermit.UpdateOutward.CertificateNumber = xmlNode1.InnerText.Trim
                                Case "cbc:ReplacementPermitNumber"
                                    objOutwardUpdatePermit.UpdateOutward.ReplacementPermitNumber = xmlNode1.InnerText.Trim

                                ' Only the three child names listed below are read from
                                ' cac:Refund. Any other child of a refund block is skipped without
                                ' error.
                                Case "cac:Refund"
                                    For Each xmlNode2 In xmlNode1Child
                                        Select Case xmlNode2.Name
                                            Case "cbc:RefundReferenceNumber"
                                                ' Refund is one object shared by all cac:Refund
                                                ' blocks. A second cbc:RefundReferenceNumber,
                                                ' whether in the same block or a later one,
                                                ' overwrites the first, so the last value read is
                                                ' kept.
                                                objOutwardUpdatePermit.UpdateOutward.Refund.RefundReferenceNumber = xmlNode2.InnerText.Trim
                                            Case "cbc:ReasonCode"
                                                ' ReasonCode is not cleared between refund blocks.
                                                ' Once any block has supplied a non-empty code,
                                                ' reasons in later cac:Refund blocks are accepted
                                                ' even if those blocks carry no code of their own.
                                                objOutwardUpdatePermit.UpdateOutward.Refund.ReasonCode = xmlNode2.InnerText.Trim
                                            Case "cbc:Reason"
                                                ' A Reason is stored only after a ReasonCode has
                                                ' been read in the same Refund, so ReasonCode must
                                                ' come first. Up to four reasons fill Reason1 to
                                                ' Reason4 in order, and any further ones are
                                                ' dropped.
                                                If Not objOutwardUpdatePermit.UpdateOutward.Refund.ReasonCode = "" Then
                                                    ' Len returns 0 for Nothing as well as for an empty
                                                    ' string, so a reason field that was never assigned
                                                    ' counts as free. A reason element with blank text
                                                    ' leaves its slot free for the next reason.
                                                    If Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason1) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason1 = xmlNode2.InnerText.Trim
                                                    ElseIf Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason2) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason2 = xmlNode2.InnerText.Trim
                                                    ElseIf Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason3) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason3 = xmlNode2.InnerText.Trim
                                                    ElseIf Len(objOutwardUpdatePermit.UpdateOutward.Refund.Reason4) = 0 Then
                                                        objOutwardUpdatePermit.UpdateOutward.Refund.Reason4 = xmlNode2.InnerText.Trim
                                                    End If
                                                End If

                                        End Select
                                    Next
                                ' cac:Amendment holds the count of amended fields, the SC update
                                ' rows, the validity-extension flag and the two reason lists. All
                                ' of them are written into UpdateOutward.Amendment.
                                Case "cac:Amendment"

                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            Case "cbc:NumberOfAmendedFields"
                                                ' The declared count of amended fields is stored as
                                                ' received and is not checked against the number of
                                                ' SC update rows read.
                                                objOutwardUpdatePermit.UpdateOutward.Amendment.NumberOfAmendedFields = Convert.ToInt32(xmlNode2.InnerText.Trim)
                                            ' Several cac:SCUpdateInformation blocks in one
                                            ' amendment all append to the same list, and i_Permit
                                            ' is not reset between them. Numbering therefore
                                            ' continues: two codes in the first block and one in
                                            ' the second give sequence numbers 1, 2 and 3.
                                            Case "cac:SCUpdateInformation"
                                                For Each xmlNode3 In xmlNode2Child
                                                    ' strNodeName is scratch space shared by the
                                                    ' remarks, procedure-code, cargo, CASC and permit
                                                    ' loops. Each loop sets it from the current node
                                                    ' before its Select, so a stale name is never
                                                    ' tested.
                                                    strNodeName = xmlNode3.Name
                                                    Select Case strNodeName
                                                        Case "cbc:UpdateSummaryCode"
                                                            ' Each cbc:UpdateSummaryCode adds one SC update row
                                                            ' numbered from 1. Other children of
                                                            ' cac:SCUpdateInformation are ignored.
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations.Add(New UC.UpdatePermitSCInformation)
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(i_Permit).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(i_Permit).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(i_Permit).UserID = strUserID
                                                            ' SequenceNumber is the row's position plus one. For
                                                            ' example, the third cbc:UpdateSummaryCode read in
                                                            ' this amendment gets 3.
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(i_Permit).SequenceNumber = i_Permit + 1
                                                            objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(i_Permit).UpdateSummaryCode1 = xmlNode3.InnerText.Trim

                                                            ' The attribute count is checked first so that a
                                                            ' code without attributes is read without touching
                                                            ' Attributes(0). Only an attribute named exactly
                                                            ' "type" in first position sets UpdateType.
                                                            If xmlNode3.Attributes.Count > 0 Then
                                                                ' An attribute's Name is also its qualified name. A
                                                                ' type attribute written with a namespace prefix
                                                                ' does not equal "type", so it leaves UpdateType
                                                                ' unset.
                                                                If xmlNode3.Attributes(0).Name = "type" Then
                                                                    ' The attribute value is trimmed before it is
                                                                    ' stored, the same treatment the element text gets.
                                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.SCUpdateInformations(i_Permit).UpdateType = xmlNode3.Attributes(0).Value.Trim
                                                                End If
                                                            End If

                                                            ' The counter advances only when a row was added,
                                                            ' which keeps it equal to the number of SC update
                                                            ' rows in the list.
                                                            i_Permit += 1
                                                    End Select

                                                Next
                                            Case "cbc:PermitValidityExtensionIndicator"
                                                ' Y, T and TRUE set the flag and N, F and FALSE
                                                ' clear it, in any letter case. Any other value
                                                ' leaves the flag as it was.
                                                If xmlNode2.InnerText.Trim.ToUpper = "Y" Or xmlNode2.InnerText.Trim.ToUpper = "T" Or xmlNode2.InnerText.Trim.ToUpper = "TRUE" Then
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.PermitValidityExtensionIndicator = True
                                                ElseIf xmlNode2.InnerText.Trim.ToUpper = "N" Or xmlNode2.InnerText.Trim.ToUpper = "F" Or xmlNode2.InnerText.Trim.ToUpper = "FALSE" Then
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.PermitValidityExtensionIndicator = False
                                                End If
                                            Case "cbc:ExtensionReason"
                                                ' At most four extension reasons are kept, each with
                                                ' qualifier EXT and numbered 1 to 4. Later ones are
                                                ' dropped.
                                                If j_Party < 4 Then
                                                    ' The cap is tested before Add, so the fifth and
                                                    ' later extension reasons create no row at all
                                                    ' rather than an empty one.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS.Add(New UC.AmendmentReasons)
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(j_Party).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(j_Party).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(j_Party).UserID = strUserID
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(j_Party).SequenceNumber = j_Party + 1
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(j_Party).Qualifier = "EXT"
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.ExtensionReasonsS(j_Party).Reason = xmlNode2.InnerText.Trim
                                                    j_Party += 1
                                                End If
                                            Case "cbc:AmendmentReason"
                                                ' At most four amendment reasons are kept, each with
                                                ' qualifier AME and numbered in their own list from
                                                ' 1. Later ones are dropped.
                                                If k_SDF < 4 Then
                                                    ' As with extension reasons, the cap is tested
                                                    ' before Add. An amendment reason beyond the fourth
                                                    ' leaves the list unchanged.
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS.Add(New UC.AmendmentReasons)
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(k_SDF).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(k_SDF).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(k_SDF).UserID = strUserID
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(k_SDF).SequenceNumber = k_SDF + 1
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(k_SDF).Qualifier = "AME"
                                                    objOutwardUpdatePermit.UpdateOutward.Amendment.AmendmentReasonsS(k_SDF).Reason = xmlNode2.InnerText.Trim
                                                    k_SDF += 1
                                                End If
                                        End Select
                                    Next

                                    ' These resets run after every cac:Amendment block, so each
                                    ' amendment block, and the sections after it, index their
                                    ' lists from 0.
                                    j_Party = 0
                                    k_SDF = 0
                                    i_Permit = 0
                                    ' This also clears ns_MarksAndNumbers, which the amendment
                                    ' branch does not use itself. It therefore starts at 0 in a
                                    ' following out:Certificate or out:Item, where it is read.
                                    ns_MarksAndNumbers = 0


                            End Select
                        Next

                    ' out:Declaration holds the body of the permit. Its direct children are
                    ' header, certificate, cargo, transport, parties, licences, supporting
                    ' documents, items and summary, and each is dispatched by name below.
                    Case "out:Declaration"
                        For Each xmlNode1 As XmlNode In xmlBase2Child
                            xmlNode1Child = xmlNode1.ChildNodes
                            Select Case xmlNode1.Name
                                Case "out:Header"

                                    ' The recipient ID is set as the declarant before the header
                                    ' children are read. A cbc:DeclarantID element later in the
                                    ' header replaces it.
                                    objOutwardUpdatePermit.Outward.Header.DeclarantID = strRecipientID

                                    ' Header children are read in document order. That order
                                    ' matters for DeclarantID, IssuingAuthorityID and
                                    ' ApplicationType, whose stored values depend on which
                                    ' elements came before them.
                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            Case "cbc:MessageReference"
                                                ' The message reference is a single trimmed text
                                                ' value. A repeated element overwrites the earlier
                                                ' one.
                                                objOutwardUpdatePermit.Outward.Header.MessageReference = xmlNode2.InnerText.Trim

                                            ' Only the direct children of
                                            ' cac:UniqueReferenceNumber are read. If the block
                                            ' appears more than once, the last ID, date and
                                            ' sequence read are kept.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cbc:ID"
                                                            objOutwardUpdatePermit.Outward.Header.UCRID = xmlNode3.InnerText.Trim
                                                        Case "cbc:Date"
                                                            ' The UCR date is stored as the raw trimmed text and
                                                            ' is not parsed. A malformed value here does not
                                                            ' throw, unlike the other date fields in this
                                                            ' method.
                                                            objOutwardUpdatePermit.Outward.Header.UCRDate = xmlNode3.InnerText.Trim
                                                        Case "cbc:SequenceNumeric"
                                                            objOutwardUpdatePermit.Outward.Header.UCRSequence = xmlNode3.InnerText.Trim
                                                    End Select
                                                Next
                                            ' A cbc:DeclarantID that is present but blank clears
                                            ' the seeded recipient ID, which lets a later
                                            ' cbc:IssuingAuthorityID be stored. Example with a
                                            ' non-empty recipient ID: a blank DeclarantID followed
                                            ' by IssuingAuthorityID X stores X. In the reverse
                                            ' order X is ignored, because DeclarantID still holds
                                            ' the recipient ID.
                                            Case "cbc:DeclarantID"
                                                objOutwardUpdatePermit.Outward.Header.DeclarantID = xmlNode2.InnerText.Trim
                                            Case "cbc:IssuingAuthorityID"
                                                ' IssuingAuthorityID is stored only while
                                                ' DeclarantID is empty. Because DeclarantID was
                                                ' seeded from strRecipientID above, this only takes
                                                ' effect when strRecipientID is empty and no
                                                ' cbc:DeclarantID came earlier in the header.
                                                If Len(objOutwardUpdatePermit.Outward.Header.DeclarantID) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.IssuingAuthorityID = xmlNode2.InnerText.Trim
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The common access reference becomes the message
                                                ' type on both the TradeNetMessage inside the
                                                ' declaration and the header.
                                                objOutwardUpdatePermit.Outward.TradeNetMessage.MessageType = xmlNode2.InnerText.Trim
                                                objOutwardUpdatePermit.Outward.Header.MessageType = xmlNode2.InnerText.Trim
                                            ' A blank cbc:DeclarationType leaves the field empty,
                                            ' so a following cbc:ApplicationType is still stored.
                                            Case "cbc:DeclarationType"
                                                objOutwardUpdatePermit.Outward.Header.DeclarationType = xmlNode2.InnerText.Trim
                                            Case "cbc:ApplicationType"
                                                ' ApplicationType is stored only if no non-empty
                                                ' cbc:DeclarationType came before it in the header.
                                                ' Reordering those elements changes which of the two
                                                ' fields ends up set.
                                                If Len(objOutwardUpdatePermit.Outward.Header.DeclarationType) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.ApplicationType = xmlNode2.InnerText.Trim
                                                End If
                                            Case "cbc:DeclarationIndicator"
                                                ' Convert.ToBoolean accepts only "true" or "false"
                                                ' in any letter case. Values such as "Y" or "1"
                                                ' throw FormatException and stop the method.
                                                objOutwardUpdatePermit.Outward.Header.DeclarationIndicator = Convert.ToBoolean(xmlNode2.InnerText.Trim)
                                            Case "cbc:PreviousPermitNumber"
                                                objOutwardUpdatePermit.Outward.Header.PreviousPermitNumber = xmlNode2.InnerText.Trim
                                            ' One cac:Remarks block can hold several cbc:FreeText
                                            ' lines, and each becomes its own HeaderRemarks row.
                                            ' Other children of the block are ignored.
                                            Case "cac:Remarks"
                                                For Each xmlNode3 In xmlNode2Child
                                                    strNodeName = xmlNode3.Name
                                                    Select Case strNodeName
                                                        Case "cbc:FreeText"
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks.Add(New UC.HeaderRemarks)
                                                            ' Indexing by Count - 1 targets the row just added,
                                                            ' whatever the counters hold. Sequence numbers
                                                            ' restart at 1 for every cac:Remarks block because
                                                            ' of the reset below.
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).UserID = strUserID
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).Remarks = xmlNode3.InnerText.Trim
                                                            objOutwardUpdatePermit.Outward.HeaderRemarks(objOutwardUpdatePermit.Outward.HeaderRemarks.Count - 1).SequenceNumber = i_MessageSequence + 1
                                                            i_MessageSequence = i_MessageSequence + 1
                                                    End Select
                                                Next
                                                ' The reset also protects the procedure-code branch.
                                                ' There i_MessageSequence indexes processing codes
                                                ' right after Add, and a leftover remarks count
                                                ' would point past the end of that new list.
                                                i_MessageSequence = 0
                                            Case "cac:CertificateAdditionalInformation"
                                                ' Each cac:CertificateAdditionalInformation fills
                                                ' the first of five empty slots, and a sixth is
                                                ' dropped. An element with blank text leaves its
                                                ' slot empty, so the next element reuses that slot
                                                ' instead of moving on.
                                                If Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation1) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation1 = xmlNode2.InnerText.Trim
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation2) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation2 = xmlNode2.InnerText.Trim
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation3) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation3 = xmlNode2.InnerText.Trim
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation4) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation4 = xmlNode2.InnerText.Trim
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation5) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.CertificateAdditionalInformation5 = xmlNode2.InnerText.Trim
                                                End If
                                            ' This Case label has no prefix, so only an unprefixed
                                            ' AdditionalRecipientID element matches. Three slots
                                            ' are filled in order. A blank value leaves its slot
                                            ' open for the next one, and a fourth value is
                                            ' dropped.
                                            Case "AdditionalRecipientID"
                                                If Len(objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID1) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID1 = xmlNode2.InnerText.Trim
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID2) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID2 = xmlNode2.InnerText.Trim
                                                ElseIf Len(objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID3) <= 0 Then
                                                    objOutwardUpdatePermit.Outward.Header.AdditionalRecipientID3 = xmlNode2.InnerText.Trim
                                                End If
                                            Case "cbc:BankerGuaranteeCode"
                                                objOutwardUpdatePermit.Outward.Header.BankerGuaranteeCode = xmlNode2.InnerText.Trim
                                            Case "cac:CustomsProcedureCodeInformation"
                                                ' One procedure code row is added per
                                                ' cac:CustomsProcedureCodeInformation and is indexed
                                                ' by j_Party. Job, CR, user and sequence are stamped
                                                ' only once an element child is seen. A block with
                                                ' no element children leaves the appended row
                                                ' without those fields.
                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes.Add(New UC.HeaderCustomsProcedureCode)
                                                For Each xmlNode3 In xmlNode2Child
                                                    strNodeName = xmlNode3.Name
                                                    If strNodeName <> "#text" Then
                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).JobNumber = strJobNumber
                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).CRNumber = strCRNumber
                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).UserID = strUserID
                                                        ' Example: in the second
                                                        ' cac:CustomsProcedureCodeInformation block j_Party
                                                        ' is 1. The row gets SequenceNumber 2, and every
                                                        ' processing code inside that block copies 2 as its
                                                        ' SequenceNumber.
                                                        objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).SequenceNumber = j_Party + 1
                                                        Select Case strNodeName
                                                            Case "cbc:CustomsProcedureCode"
                                                                ' A repeated cbc:CustomsProcedureCode in one block
                                                                ' overwrites the earlier code on the same row.
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).CustomsProcedureCode = xmlNode3.InnerText.Trim
                                                            Case "cac:CPCProcessingCode"
                                                                ' The processing-code list belongs to the current
                                                                ' procedure-code row. That is why i_MessageSequence
                                                                ' restarts at 0 for each block: it must equal this
                                                                ' list's count before Add for the index below to
                                                                ' reach the new row.
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes.Add(New UC.HeaderCustomsProcessingCode)
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).JobNumber = strJobNumber
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).CRNumber = strCRNumber
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).UserID = strUserID
                                                                ' A processing code row copies its parent's
                                                                ' SequenceNumber and numbers itself 1, 2, 3 in
                                                                ' AdditionalSequenceNumber. The reset below restarts
                                                                ' that numbering for each procedure code block.
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).SequenceNumber = objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).SequenceNumber
                                                                objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).AdditionalSequenceNumber = i_MessageSequence + 1

                                                                ' Only the three processing-code names are read. A
                                                                ' repeated name overwrites the value on the same
                                                                ' processing-code row.
                                                                For Each xmlNode4 In xmlNode3.ChildNodes
                                                                    Select Case xmlNode4.Name
                                                                        Case "cbc:ProcessingCodeOne"
                                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).ProcessingCodeOne = xmlNode4.InnerText.Trim
                                                                        Case "cbc:ProcessingCodeTwo"
                                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).ProcessingCodeTwo = xmlNode4.InnerText.Trim
                                                                        Case "cbc:ProcessingCodeThree"
                                                                            objOutwardUpdatePermit.Outward.HeaderCustomsProcedureCodes(j_Party).HeaderCustomsProcessingCodes(i_MessageSequence).ProcessingCodeThree = xmlNode4.InnerText.Trim
                                                                    End Select
                                                                Next
                                                                i_MessageSequence = i_MessageSequence + 1
                                                        End Select
                                                    End If
                                                Next

                                                ' j_Party advances once per block even when the
                                                ' block has no element children. The procedure-code
                                                ' list and the counter therefore stay in step, one
                                                ' row per block.
                                                j_Party = j_Party + 1
                                                i_MessageSequence = 0

                                            Case "cbc:SubmissionDatetime"
                                                ' The timestamp is read by position as
                                                ' yyyyMMddHHmmss: characters 1 to 4 are the year, 5
                                                ' to 6 the month, 7 to 8 the day, 9 to 10 the hour,
                                                ' 11 to 12 the minute and 13 to 14 the second.
                                                ' Trimmed text shorter than 14 characters throws
                                                ' from Substring, and non-digits throw
                                                ' FormatException. An impossible month, day or time
                                                ' throws from the Date constructor. Characters after
                                                ' the fourteenth are ignored, and the digits are
                                                ' tagged Local as they stand with no time zone
                                                ' conversion.
                                                dtmTempDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                                objOutwardUpdatePermit.Outward.Header.SubmissionDatetime = dtmTempDate
                                        End Select
                                    Next
                                    ' Both counters were used for procedure and processing codes.
                                    ' Resetting them keeps the next section's indexes starting at
                                    ' 0.
                                    j_Party = 0
                                    i_MessageSequence = 0
                                ' out:Certificate fills the single Certificate object and its
                                ' detail lists. The ADD and TRA numbering is reset on entry, and
                                ' the shared counters are cleared on exit.
                                Case "out:Certificate"
                                    ns_CASCProduct = 0
                                    ns_TariffExciseDuty = 0
                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            Case "cbc:ApplicationProductType"
                                                objOutwardUpdatePermit.Outward.Certificate.ApplicationProductType = xmlNode2.InnerText.Trim
                                                ' The certificate is stamped with job, CR and user
                                                ' only when cbc:ApplicationProductType is present.
                                                ' Without that element the certificate keeps
                                                ' whatever those fields held before.
                                                objOutwardUpdatePermit.Outward.Certificate.JobNumber = strJobNumber
                                                objOutwardUpdatePermit.Outward.Certificate.CRNumber = strCRNumber
                                                objOutwardUpdatePermit.Outward.Certificate.UserID = strUserID

                                            ' EntryYear is parsed as Int32. Blank or non-numeric
                                            ' text throws FormatException and ends the whole
                                            ' method.
                                            Case "cbc:EntryYear"
                                                objOutwardUpdatePermit.Outward.Certificate.EntryYear = Convert.ToInt32(xmlNode2.InnerText.Trim)

                                            Case "cbc:GSPDonorCountry"
                                                objOutwardUpdatePermit.Outward.Certificate.GSPDonorCountry = xmlNode2.InnerText.Trim
                                            Case "cac:CertificateDetail"
                                                ' At most two certificate details are kept, and
                                                ' later ones are skipped whole. SequenceNumber comes
                                                ' from cbc:SequenceNumeric in the message, not from
                                                ' the position, and stays at its default if that
                                                ' element is absent.
                                                If j_Party < 2 Then
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails.Add(New UC.CertificateDetails)
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(j_Party).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(j_Party).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(j_Party).UserID = strUserID
                                                    For Each xmlNode3 In xmlNode2Child
                                                        Select Case xmlNode3.Name
                                                            Case "cbc:SequenceNumeric"
                                                                ' A non-numeric value throws. An out-of-order or
                                                                ' repeated number is stored as given, so two details
                                                                ' can carry the same SequenceNumber.
                                                                objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(j_Party).SequenceNumber = Convert.ToInt32(xmlNode3.InnerText.Trim)
                                                            Case "cbc:CertificateType"
                                                                objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(j_Party).CertificateType = xmlNode3.InnerText.Trim
                                                            Case "cbc:CopiesNumeric"
                                                                ' CopiesNumeric must be whole-number text.
                                                                ' Fractional or blank text throws FormatException.
                                                                objOutwardUpdatePermit.Outward.Certificate.CertificateDetails(j_Party).CopiesNumeric = Convert.ToInt32(xmlNode3.InnerText.Trim)
                                                        End Select
                                                    Next
                                                    ' The counter advances only when a detail was added,
                                                    ' so the cap of two counts kept details, not
                                                    ' elements seen.
                                                    j_Party = j_Party + 1
                                                End If
                                            ' The percentage is parsed as Int32, so a value such
                                            ' as 35.5 throws FormatException instead of being
                                            ' rounded.
                                            Case "cbc:PreferenceContentPercent"
                                                objOutwardUpdatePermit.Outward.Certificate.PreferenceContentPercent = Convert.ToInt32(xmlNode2.InnerText.Trim)
                                            Case "cbc:CurrencyCode"
                                                objOutwardUpdatePermit.Outward.Certificate.CurrencyCode = xmlNode2.InnerText.Trim
                                            Case "cbc:AdditionalCertificateDetails"
                                                If k_SDF < 5 Then
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Add(New UC.CertificateDetailsOthers)
                                                    ' ADD and TRA rows are addressed by Count - 1 rather
                                                    ' than by a counter. The two kinds interleave in one
                                                    ' list, so neither counter matches a list index.
                                                    ' Example: ADD, TRA, ADD puts the second ADD row at
                                                    ' index 2 while its SequenceNumber is 2.
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    ' ADD rows and TRA rows share the
                                                    ' CertificateDetailsOthers list but number
                                                    ' themselves separately. Each type counts from 1,
                                                    ' and both counters are reset at the start of every
                                                    ' out:Certificate block.
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = ns_CASCProduct + 1
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNode2.InnerText.Trim
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "ADD"
                                                    ns_CASCProduct = ns_CASCProduct + 1
                                                End If
                                            Case "cbc:TransportDetails"
                                                If ns_MarksAndNumbers < 5 Then
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Add(New UC.CertificateDetailsOthers)
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = ns_TariffExciseDuty + 1
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNode2.InnerText.Trim
                                                    objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers(objOutwardUpdatePermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "TRA"
                                                    ns_TariffExciseDuty = ns_TariffExciseDuty + 1
                                                End If
                                        End Select
                                    Next
                                    ' The certificate section used these counters as limits and
                                    ' indexes, so they return to 0 before the next section.
                                    j_Party = 0
                                    ' The certificate branch reads k_SDF and ns_MarksAndNumbers as
                                    ' caps, so both are cleared here along with j_Party before the
                                    ' next section.
                                    k_SDF = 0
                                    ns_MarksAndNumbers = 0
                                ' out:Cargo fills the single Cargo object and appends one
                                ' transport equipment row per cac:TransportEquipment block.
                                Case "out:Cargo"
                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            Case "cbc:CargoPackingType"
                                                ' The packing type is a single trimmed code, and a
                                                ' repeat overwrites it.
                                                objOutwardUpdatePermit.Outward.Cargo.CargoPackingType = xmlNode2.InnerText.Trim
                                            ' Release and receipt locations keep both the code and
                                            ' the name-and-address text. The storage location
                                            ' branch below keeps only the code, and any other
                                            ' child of it is ignored.
                                            Case "cac:ReleaseLocation"
                                                For Each xmlNode3 In xmlNode2Child
                                                    strNodeName = xmlNode3.Name
                                                    Select Case strNodeName
                                                        Case "cbc:LocationCode"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReleaseLocationCode = xmlNode3.InnerText.Trim
                                                        Case "cbc:LocationName"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReleaseLocationNameAddress = xmlNode3.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cac:ReceiptLocation"
                                                For Each xmlNode3 In xmlNode2Child
                                                    strNodeName = xmlNode3.Name
                                                    Select Case strNodeName
                                                        Case "cbc:LocationCode"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReceiptLocationCode = xmlNode3.InnerText.Trim
                                                        Case "cbc:LocationName"
                                                            objOutwardUpdatePermit.Outward.Cargo.ReceiptLocationNameAddress = xmlNode3.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cac:StorageLocation"
                                                For Each xmlNode3 In xmlNode2Child
                                                    strNodeName = xmlNode3.Name
                                                    Select Case strNodeName
                                                        Case "cbc:LocationCode"
                                                            objOutwardUpdatePermit.Outward.Cargo.StorageLocationCode = xmlNode3.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cac:TransportEquipment"
                                                ' The row is appended before its children are read
                                                ' and is then indexed by j_Party. j_Party must
                                                ' therefore equal the number of equipment rows
                                                ' already added when each equipment block starts.
                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments.Add(New UC.CargoTransportEquipment)
                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    strNodeName = xmlNode3.Name
                                                    ' Whitespace text nodes appear as children named
                                                    ' "#text" when the document keeps whitespace.
                                                    ' Skipping them stops blank nodes from stamping or
                                                    ' reading fields.
                                                    If strNodeName <> "#text" AndAlso j_Party < 99 Then
                                                        objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).JobNumber = strJobNumber
                                                        objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).CRNumber = strCRNumber
                                                        objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).UserID = strUserID
                                                        ' SequenceNumber is first set to the block's
                                                        ' position plus one and is overwritten if the block
                                                        ' carries cbc:SequenceNumeric. The position acts as
                                                        ' the fallback when the message gives no number.
                                                        objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).SequenceNumber = j_Party + 1
                                                        Select Case strNodeName
                                                            Case "cbc:SequenceNumeric"
                                                                ' Convert.ToInt32 throws on blank or fractional
                                                                ' text, so a malformed cbc:SequenceNumeric stops the
                                                                ' whole method with the permit partly filled.
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).SequenceNumber = Convert.ToInt32(xmlNode3.InnerText.Trim)
                                                            ' A repeated cbc:EquipmentID in the same block
                                                            ' overwrites the earlier one, so the last value read
                                                            ' is kept.
                                                            Case "cbc:EquipmentID"
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).EquipmentID = xmlNode3.InnerText.Trim
                                                            Case "cbc:SizeTypeCode"
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).SizeTypeCode = String.Empty
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).SizeCode = String.Empty
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).TypeCode = String.Empty
                                                                ' The combined code is split by position: the first
                                                                ' three characters become TypeCode and characters 4
                                                                ' to 8 become SizeCode, while SizeTypeCode keeps the
                                                                ' whole trimmed text. Example: "abcde" gives
                                                                ' TypeCode "abc" and SizeCode "de". A code of three
                                                                ' characters or fewer leaves SizeCode empty, because
                                                                ' Mid returns an empty string when the start is past
                                                                ' the end.
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).TypeCode = Mid(xmlNode3.InnerText.Trim, 1, 3)
                                                                ' Mid stops at the end of the string, so shorter
                                                                ' codes simply give shorter parts. Example: a
                                                                ' ten-character code gives TypeCode characters 1 to
                                                                ' 3 and SizeCode characters 4 to 8. Characters 9 and
                                                                ' 10 survive only in SizeTypeCode.
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).SizeCode = Mid(xmlNode3.InnerText.Trim, 4, 5)
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).SizeTypeCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                ' Convert.ToInt32 rejects fractional text. A weight
                                                                ' such as "12.5" throws FormatException rather than
                                                                ' being rounded.
                                                                objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNode3.InnerText.Trim)
                                                            ' Only cbc:SealID is read, and each equipment row
                                                            ' has a single seal field. When a block lists
                                                            ' several seals, the last one read is the one
                                                            ' stored.
                                                            Case "cac:TransportEquipmentSeal"

                                                                For Each xmlNode4 In xmlNode3Child
                                                                    xmlNode4Child = xmlNode4.ChildNodes
                                                                    strNodeName = xmlNode4.Name
                                                                    Select Case strNodeName
                                                                        Case "cbc:SealID"
                                                                            objOutwardUpdatePermit.Outward.CargoTransportEquipments(j_Party).TransportEquipmentSealID = xmlNode4.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    End If


                                                Next
                                                ' The counter advances once per equipment block,
                                                ' whether or not any child of the block was
                                                ' recognised.
                                                j_Party += 1
                                            Case "cbc:BlanketStartDate"
                                                ' Only the first eight characters are read, as
                                                ' yyyyMMdd, and any trailing time is ignored. The
                                                ' value has a midnight time and
                                                ' DateTimeKind.Unspecified. Short or non-numeric
                                                ' text throws.
                                                dtmTempDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)))
                                                objOutwardUpdatePermit.Outward.Cargo.ExhibitionTemporaryImportPeriodStart = dtmTempDate

                                        End Select
                                    Next
                                    ' Transport equipment is indexed by j_Party, so it returns to
                                    ' 0 once the cargo block is done.
                                    j_Party = 0

                                ' out:Transport appends one Transport row per inward or outward
                                ' block. Both kinds use j_Party as their index, so their rows sit
                                ' in one list in document order.
                                Case "out:Transport"
                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            ' Inward and outward transports are appended to the
                                            ' same list and told apart only by Direction, which is
                                            ' "IN" here and "OU" for outward.
                                            Case "cac:InwardTransport"
                                                objOutwardUpdatePermit.Outward.Transports.Add(New UC.Transport)
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).JobNumber = strJobNumber
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).CRNumber = strCRNumber
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).UserID = strUserID
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).Direction = "IN"
                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        ' Mode, conveyance reference and identifier sit
                                                        ' under cac:TransportMode inside cac:TransportMeans.
                                                        ' cbc:MAWBOUCROBLNumber sits one level higher,
                                                        ' directly under cac:TransportMeans.
                                                        Case "cac:TransportMeans"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            xmlNode5Child = xmlNode5.ChildNodes
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:ModeCode"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TransportModeCode = xmlNode5.InnerText.Trim
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    ' The conveyance reference is stored as TransportID
                                                                                    ' and the transport identifier as VesselName. Keep
                                                                                    ' this mapping when changing either field.
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TransportID = xmlNode5.InnerText.Trim
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).VesselName = xmlNode5.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        ' The number is a single field on the transport row,
                                                                        ' and a repeat within the same block overwrites it.
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).MAWBOUCROBLNumber = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cbc:ArrivalDate"
                                                            ' This uses the same positional yyyyMMdd read,
                                                            ' ignoring any trailing time. It throws on text
                                                            ' shorter than eight characters or on an impossible
                                                            ' date.
                                                            dtmTempDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))
                                                            objOutwardUpdatePermit.Outward.Transports(j_Party).ArrivalDate = dtmTempDate
                                                        ' LoadingPort is read only for inward transports.
                                                        ' Outward transports record LoadingNextPort and
                                                        ' LoadingFinalPort instead.
                                                        Case "cbc:LoadingPort"
                                                            objOutwardUpdatePermit.Outward.Transports(j_Party).LoadingPort = xmlNode3.InnerText.Trim
                                                    End Select
                                                Next
                                                ' The counter advances after each inward block, so
                                                ' the next transport of either direction gets the
                                                ' next list index.
                                                j_Party = j_Party + 1
                                            Case "cac:OutwardTransport"
                                                objOutwardUpdatePermit.Outward.Transports.Add(New UC.Transport)
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).JobNumber = strJobNumber
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).CRNumber = strCRNumber
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).UserID = strUserID
                                                objOutwardUpdatePermit.Outward.Transports(j_Party).Direction = "OU"
                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:TransportMeans"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            xmlNode5Child = xmlNode5.ChildNodes
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:ModeCode"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TransportModeCode = xmlNode5.InnerText.Trim
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TransportID = xmlNode5.InnerText.Trim
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).VesselName = xmlNode5.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).MAWBOUCROBLNumber = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                        ' Vessel details are read only inside outward
                                                        ' transports. The inward branch has no case for
                                                        ' cac:AdditionalVesselInformation, so such a block
                                                        ' under an inward transport is ignored.
                                                        Case "cac:AdditionalVesselInformation"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:VesselType"
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).VesselType = xmlNode4.InnerText.Trim
                                                                    Case "cbc:NetRegisterTonnage"
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).NetRegisterTonnage = Convert.ToDouble(xmlNode4.InnerText.Trim)
                                                                    Case "cbc:VesselNationality"
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).VesselNationality = xmlNode4.InnerText.Trim
                                                                    ' The towing vessel is read from cac:TowingVessel.
                                                                    ' Its ModeCode shares a field with the transport
                                                                    ' mode, while its ID and name get their own towing
                                                                    ' fields.
                                                                    Case "cac:TowingVessel"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:ModeCode"
                                                                                    ' This writes the same TransportModeCode field as
                                                                                    ' cac:TransportMode does. Whichever of the two
                                                                                    ' elements comes later in the outward transport
                                                                                    ' block decides the stored value.
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TransportModeCode = xmlNode5.InnerText.Trim
                                                                                Case "cbc:VesselID"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TowingVesselID = xmlNode5.InnerText.Trim
                                                                                Case "cbc:VesselName"
                                                                                    objOutwardUpdatePermit.Outward.Transports(j_Party).TowingVesselName = xmlNode5.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:LoadingNextPort"
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).LoadingNextPort = xmlNode4.InnerText.Trim
                                                                    Case "cbc:LoadingFinalPort"
                                                                        objOutwardUpdatePermit.Outward.Transports(j_Party).LoadingFinalPort = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cbc:DepartureDate"
                                                            ' This uses the same positional yyyyMMdd read as the
                                                            ' arrival date and gives a midnight value. Text
                                                            ' shorter than eight characters throws from
                                                            ' Substring.
                                                            dtmTempDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))
                                                            objOutwardUpdatePermit.Outward.Transports(j_Party).DepartureDate = dtmTempDate
                                                        Case "cbc:DischargePort"
                                                            ' DischargePort and FinalDestinationCountry are read
                                                            ' only for outward transports. The inward branch has
                                                            ' no cases for them.
                                                            objOutwardUpdatePermit.Outward.Transports(j_Party).DischargePort = xmlNode3.InnerText.Trim
                                                        Case "cbc:FinalDestinationCountry"
                                                            objOutwardUpdatePermit.Outward.Transports(j_Party).FinalDestinationCountry = xmlNode3.InnerText.Trim

                                                    End Select
                                                Next
                                                j_Party = j_Party + 1
                                        End Select
                                    Next
                                ' out:Party appends one Party object per recognised role block,
                                ' and unknown role names are skipped. j_Party is not used here,
                                ' because each party is filled completely before Add.
                                Case "out:Party"
                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            Case "cac:DeclarantParty"
                                                ' Every party is keyed by joining job number, CR
                                                ' number, user ID and a two-letter role code. Type
                                                ' carries the same role code. A role that appears
                                                ' twice is appended twice under the same key.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "DT")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "DT"
                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        ' The declarant's identity comes from
                                                        ' cac:PersonInformation. cbc:CodeValue fills
                                                        ' ICNumber and the name fills Name1, whereas the
                                                        ' other roles fill PartyCRNumber and PartyName1 and
                                                        ' PartyName2.
                                                        Case "cac:PersonInformation"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:CodeValue"
                                                                        ' A repeated cbc:CodeValue overwrites the earlier
                                                                        ' one, so the last value read is kept.
                                                                        objPartyGroup.ICNumber = xmlNode4.InnerText.Trim
                                                                    Case "cbc:Name"
                                                                        ' Only the first non-empty cbc:Name is kept for the
                                                                        ' declarant. Blank names are skipped so they cannot
                                                                        ' take the slot, and later names are ignored.
                                                                        If Len(objPartyGroup.Name1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 0 Then
                                                                                objPartyGroup.Name1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        ' A telephone number is read only for the declarant.
                                                        ' None of the other role branches has a case for
                                                        ' cbc:Telephone.
                                                        Case "cbc:Telephone"
                                                            objPartyGroup.TelephoneNumber = xmlNode3.InnerText.Trim
                                                    End Select
                                                Next
                                                ' The party is appended after all its children have
                                                ' been read. Each role block adds exactly one party,
                                                ' even when none of its children are recognised.
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)
                                            Case "cac:DeclaringAgentParty"
                                                ' The declaring agent reads only identification and
                                                ' names, and its names are cut at 50 characters.
                                                ' Address elements in this block are ignored.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "AE")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "AE"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        ' Only cbc:ID under cac:PartyIdentification is read.
                                                        ' If several appear, the last one read is kept.
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:ID"
                                                                        objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        ' The first cbc:Name fills PartyName1, cut to its
                                                                        ' first 50 characters. A second name fills
                                                                        ' PartyName2 only once PartyName1 holds text, and
                                                                        ' any further names are dropped. Example: a
                                                                        ' 70-character first name keeps characters 1 to 50.
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:FreightForwarderParty"
                                                ' The freight forwarder block is handled like the
                                                ' declaring agent. It uses role code FW, reads
                                                ' identification and names, and cuts names at 50
                                                ' characters.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "FW")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "FW"
                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:ID"
                                                                        objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:InwardCarrierAgentParty"
                                                ' The inward carrier agent uses role code CG and
                                                ' follows the same identification and 50-character
                                                ' name rules as the declaring agent.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "CG")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "CG"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:ID"
                                                                        objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:ImporterParty"
                                                ' The importer uses role code IM. Its identification
                                                ' is matched with Equals rather than Select Case,
                                                ' which behaves the same for a single exact name,
                                                ' and its names are cut at 35 characters.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "IM")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "IM"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                If xmlNode4.Name.Equals("cbc:ID") Then
                                                                    objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        ' For this role the name limit is 35 characters
                                                                        ' rather than the 50 used for agents and forwarders.
                                                                        ' Example: a 40-character first name keeps
                                                                        ' characters 1 to 35.
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 35 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 35 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 36, 35)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:OutwardCarrierAgentParty"
                                                ' The outward carrier agent uses role code CA, with
                                                ' identification and names cut at 50 characters as
                                                ' for the declaring agent.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "CA")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "CA"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                If xmlNode4.Name.Equals("cbc:ID") Then
                                                                    objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:ExporterParty"
                                                ' The exporter uses role code EX. Identification and
                                                ' names sit one level deeper, under cac:PartyDetail,
                                                ' while address lines are direct children of the
                                                ' role block. Names are cut at 35 characters.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "EX")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "EX"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyDetail"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:ID"
                                                                                    objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:Name"
                                                                                    If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                                        If Len(xmlNode5.InnerText.Trim) > 35 Then
                                                                                            objPartyGroup.PartyName1 = Mid(xmlNode5.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objPartyGroup.PartyName1 = xmlNode5.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                                        If Len(xmlNode5.InnerText.Trim) > 35 Then
                                                                                            objPartyGroup.PartyName2 = Mid(xmlNode5.InnerText.Trim, 36, 35)
                                                                                        Else
                                                                                            objPartyGroup.PartyName2 = xmlNode5.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        ' An exporter can carry several cac:AddressLine
                                                        ' blocks. Line slots already filled by an earlier
                                                        ' block stay filled, so later blocks only fill the
                                                        ' remaining line slot.
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Line"
                                                                        ' The first two non-blank cbc:Line elements fill
                                                                        ' PartyAddress1 and PartyAddress2, and further lines
                                                                        ' are dropped. A blank line leaves its slot empty
                                                                        ' for the next one. The other address fields keep
                                                                        ' the last value seen.
                                                                        If Len(objPartyGroup.PartyAddress1) <= 0 Then
                                                                            objPartyGroup.PartyAddress1 = xmlNode4.InnerText.Trim
                                                                        ElseIf Len(objPartyGroup.PartyAddress2) <= 0 Then
                                                                            objPartyGroup.PartyAddress2 = xmlNode4.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objPartyGroup.CityName = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objPartyGroup.CountrySubentityCode = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objPartyGroup.CountrySubentity = xmlNode4.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objPartyGroup.PostalZone = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objPartyGroup.CountryCode = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:ConsigneeParty"
                                                ' The consignee uses role code CN, 35-character
                                                ' names and the same address handling as the
                                                ' exporter. No identification element is read for
                                                ' this role, so a cac:PartyIdentification here is
                                                ' ignored.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "CN")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "CN"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 35 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 35 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 36, 35)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objPartyGroup.PartyAddress1) <= 0 Then
                                                                            objPartyGroup.PartyAddress1 = xmlNode4.InnerText.Trim
                                                                        ElseIf Len(objPartyGroup.PartyAddress2) <= 0 Then
                                                                            objPartyGroup.PartyAddress2 = xmlNode4.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objPartyGroup.CityName = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objPartyGroup.CountrySubentityCode = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objPartyGroup.CountrySubentity = xmlNode4.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objPartyGroup.PostalZone = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objPartyGroup.CountryCode = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:EndUserParty"
                                                ' The end user uses role code UC, 50-character names
                                                ' and the same address handling as the exporter and
                                                ' consignee. No identification is read for this
                                                ' role.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "UC")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "UC"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyName"

                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName1 = Mid(xmlNode4.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName1 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                            If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                                                objPartyGroup.PartyName2 = Mid(xmlNode4.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objPartyGroup.PartyName2 = xmlNode4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objPartyGroup.PartyAddress1) <= 0 Then
                                                                            objPartyGroup.PartyAddress1 = xmlNode4.InnerText.Trim
                                                                        ElseIf Len(objPartyGroup.PartyAddress2) <= 0 Then
                                                                            objPartyGroup.PartyAddress2 = xmlNode4.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objPartyGroup.CityName = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objPartyGroup.CountrySubentityCode = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objPartyGroup.CountrySubentity = xmlNode4.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objPartyGroup.PostalZone = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objPartyGroup.CountryCode = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                            Case "cac:ManufacturerParty"
                                                ' The manufacturer uses role code MF and has the
                                                ' same layout as the exporter: identification and
                                                ' names under cac:PartyDetail, address lines
                                                ' directly under the role block, and 35-character
                                                ' names.
                                                objPartyGroup = New UC.Party(strJobNumber + strCRNumber + strUserID + "MF")
                                                objPartyGroup.JobNumber = strJobNumber
                                                objPartyGroup.CRNumber = strCRNumber
                                                objPartyGroup.UserID = strUserID
                                                objPartyGroup.Type = "MF"

                                                For Each xmlNode3 In xmlNode2Child
                                                    xmlNode3Child = xmlNode3.ChildNodes
                                                    Select Case xmlNode3.Name
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                xmlNode4Child = xmlNode4.ChildNodes
                                                                Select Case xmlNode4.Name
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:ID"
                                                                                    objPartyGroup.PartyCRNumber = xmlNode4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNode5 In xmlNode4Child
                                                                            Select Case xmlNode5.Name
                                                                                Case "cbc:Name"
                                                                                    If Len(objPartyGroup.PartyName1) <= 0 Then
                                                                                        If Len(xmlNode5.InnerText.Trim) > 35 Then
                                                                                            objPartyGroup.PartyName1 = Mid(xmlNode5.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objPartyGroup.PartyName1 = xmlNode5.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objPartyGroup.PartyName2) <= 0 Then
                                                                                        If Len(xmlNode5.InnerText.Trim) > 35 Then
                                                                                            objPartyGroup.PartyName2 = Mid(xmlNode5.InnerText.Trim, 36, 35)
                                                                                        Else
                                                                                            objPartyGroup.PartyName2 = xmlNode5.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode4 In xmlNode3Child
                                                                Select Case xmlNode4.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objPartyGroup.PartyAddress1) <= 0 Then
                                                                            objPartyGroup.PartyAddress1 = xmlNode4.InnerText.Trim
                                                                        ElseIf Len(objPartyGroup.PartyAddress2) <= 0 Then
                                                                            objPartyGroup.PartyAddress2 = xmlNode4.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objPartyGroup.CityName = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objPartyGroup.CountrySubentityCode = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objPartyGroup.CountrySubentity = xmlNode4.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objPartyGroup.PostalZone = xmlNode4.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objPartyGroup.CountryCode = xmlNode4.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardUpdatePermit.Outward.Parties.Add(objPartyGroup)

                                        End Select
                                    Next
                                ' Licences sit directly under out:Declaration, not inside
                                ' out:Header, so they are matched at this level.
                                Case "cac:Licence"
                                    If int_MessageSequence < 5 Then
                                        ' Licence rows are addressed by Count - 1, so the licence
                                        ' list does not have to start empty for the new row to be
                                        ' found.
                                        objOutwardUpdatePermit.Outward.Licences.Add(New UC.Licence)
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).JobNumber = strJobNumber
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).CRNumber = strCRNumber
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).UserID = strUserID
                                        ' InnerText joins the text of every descendant node. If
                                        ' cac:Licence carries child elements, their texts run
                                        ' together in IDNumber with no separator.
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).IDNumber = xmlNode1.InnerText.Trim
                                        objOutwardUpdatePermit.Outward.Licences(objOutwardUpdatePermit.Outward.Licences.Count - 1).SequenceNumber = int_MessageSequence + 1
                                    End If
                                    ' The counter advances for every cac:Licence element, whether
                                    ' or not a row was added.
                                    int_MessageSequence = int_MessageSequence + 1
                                Case "cac:SupportingDocumentReference"
                                    ' This counter is never reset inside the method. The limit of
                                    ' ten supporting document references therefore applies to the
                                    ' whole reply, and their sequence numbers run 1 to 10 across
                                    ' it.
                                    If ns_Update_InForce_Indicator < 10 Then
                                        ' A reference with no recognised children is still
                                        ' appended, carrying only the job, CR and user stamps and
                                        ' its sequence number.
                                        objSupportingDocRef = New UC.SupportingDocRef
                                        objSupportingDocRef.JobNumber = strJobNumber
                                        objSupportingDocRef.CRNumber = strCRNumber
                                        objSupportingDocRef.UserID = strUserID
                                        objSupportingDocRef.SequenceNumber = ns_Update_InForce_Indicator + 1
                                        For Each xmlNodeCL In xmlNode1Child
                                            Select Case xmlNodeCL.Name
                                                Case "cbc:DocumentID"
                                                    objSupportingDocRef.DocumentID = xmlNodeCL.InnerText.Trim
                                                Case "cbc:Filename"
                                                    objSupportingDocRef.FileName = xmlNodeCL.InnerText.Trim
                                            End Select
                                        Next
                                        objOutwardUpdatePermit.Outward.SupportingDocRefs.Add(objSupportingDocRef)
                                        ns_Update_InForce_Indicator = ns_Update_InForce_Indicator + 1
                                    End If
                                Case "out:Item"
                                    ' At most 50 items are read per reply, and later out:Item
                                    ' blocks are skipped whole. The summary's NumberOfItems is
                                    ' stored as received and is not compared with this count.
                                    If ns_ItemSequence < 50 Then
                                        ' The item row is appended before its children are read.
                                        ' Every field below then addresses it through
                                        ' ns_ItemSequence, which must therefore equal the number
                                        ' of items already added.
                                        objOutwardUpdatePermit.Outward.Items.Add(New UC.Item)
                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).JobNumber = strJobNumber
                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CRNumber = strCRNumber
                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).UserID = strUserID

                                        For Each xmlNodeI In xmlNode1Child
                                            xmlNodeI_Child = xmlNodeI.ChildNodes
                                            Select Case xmlNodeI.Name
                                                Case "cbc:ItemSequenceNumeric"
                                                    ' SequenceNumber comes from the message, but the
                                                    ' ItemNumber stamped on an item's child rows is the
                                                    ' item's position in this reply plus one. The two
                                                    ' only agree when the message numbers its items 1,
                                                    ' 2, 3 in document order.
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).SequenceNumber = Convert.ToInt32(xmlNodeI.InnerText.Trim)
                                                ' The HS code is stored as trimmed text, so leading
                                                ' zeros are kept.
                                                Case "cbc:ItemHarmonizedSystemCode"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).HSCode = xmlNodeI.InnerText.Trim
                                                Case "cbc:GoodsDescription"
                                                    ' Each cbc:GoodsDescription appends its own
                                                    ' ItemDescription and cuts the trimmed text into
                                                    ' 50-character slices, starting at positions 1, 51,
                                                    ' 101 and so on up to 501. That allows at most 550
                                                    ' characters, and anything beyond is dropped.
                                                    ' Example: a 120-character text gives Description1
                                                    ' characters 1 to 50, Description2 characters 51 to
                                                    ' 100 and Description3 characters 101 to 120, while
                                                    ' Description4 to Description11 stay empty.
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions.Add(New UC.ItemDescription)
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).DescriptionType = "GDS"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).JobNumber = strJobNumber
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).CRNumber = strCRNumber
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).UserID = strUserID
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).ItemNumber = ns_ItemSequence + 1
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description1) <= 0 Then
                                                        ' Every slot check that runs sets SequenceNumber to
                                                        ' the same ns_SDF + 1. The row ends up numbered by
                                                        ' its position among the item's goods descriptions.
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 50 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description1 = Mid(xmlNodeI.InnerText.Trim, 1, 50)
                                                        Else
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description1 = xmlNodeI.InnerText.Trim
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description2) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 51 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description2 = Mid(xmlNodeI.InnerText.Trim, 51, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description3) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 101 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description3 = Mid(xmlNodeI.InnerText.Trim, 101, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description4) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 151 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description4 = Mid(xmlNodeI.InnerText.Trim, 151, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description5) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 201 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description5 = Mid(xmlNodeI.InnerText.Trim, 201, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description6) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 251 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description6 = Mid(xmlNodeI.InnerText.Trim, 251, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description7) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 301 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description7 = Mid(xmlNodeI.InnerText.Trim, 301, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description8) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 351 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description8 = Mid(xmlNodeI.InnerText.Trim, 351, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description9) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 401 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description9 = Mid(xmlNodeI.InnerText.Trim, 401, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description10) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 451 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description10 = Mid(xmlNodeI.InnerText.Trim, 451, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description11) <= 0 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).SequenceNumber = ns_SDF + 1
                                                        If Len(xmlNodeI.InnerText.Trim) > 501 Then
                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemDescriptions(ns_SDF).Description11 = Mid(xmlNodeI.InnerText.Trim, 501, 50)
                                                        End If
                                                    End If

                                                    ' ns_SDF counts this item's goods descriptions and
                                                    ' is cleared after each item. Example: two
                                                    ' cbc:GoodsDescription elements on one item give
                                                    ' rows numbered 1 and 2, and the next item starts
                                                    ' again at 1.
                                                    ns_SDF = ns_SDF + 1
                                                ' Each child of cac:ItemQuantity carries a number.
                                                ' Three of them can also carry a unit in a unitCode
                                                ' attribute.
                                                Case "cac:ItemQuantity"
                                                    For Each xmlNodeI_1 In xmlNodeI_Child
                                                        xmlNodeI_Child_1 = xmlNodeI_1.ChildNodes
                                                        Select Case xmlNodeI_1.Name
                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                ' The quantity is parsed as a Double, so fractions
                                                                ' are allowed but blank text throws FormatException.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemQuantity = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                ' Only the first attribute is examined. A unitCode
                                                                ' attribute in any other position is not picked up,
                                                                ' and the unit field then keeps its previous value.
                                                                If xmlNodeI_1.Attributes.Count > 0 AndAlso xmlNodeI_1.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemUOM = xmlNodeI_1.Attributes(0).Value
                                                                End If
                                                            Case "cbc:TotalDutiableQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).TotalDutiableQuantity = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                If xmlNodeI_1.Attributes.Count > 0 AndAlso xmlNodeI_1.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).TotalDutiableUOM = xmlNodeI_1.Attributes(0).Value
                                                                End If
                                                            Case "cbc:DutiableQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).DutiableQuantity = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                If xmlNodeI_1.Attributes.Count > 0 AndAlso xmlNodeI_1.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).DutiableUOM = xmlNodeI_1.Attributes(0).Value
                                                                End If
                                                            ' No unit attribute is read for the alcohol
                                                            ' percentage, only the number.
                                                            Case "cbc:AlcoholPercent"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).AlcoholPercentQuantity = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                        End Select
                                                    Next
                                                Case "cbc:OriginCountry"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CountryOrigin = xmlNodeI.InnerText.Trim
                                                ' Only cbc:ItemCIFFOBValue is read from
                                                ' cac:TransactionValue, and other children are
                                                ' ignored.
                                                Case "cac:TransactionValue"
                                                    For Each xmlNodeI_2 In xmlNodeI_Child
                                                        Select Case xmlNodeI_2.Name
                                                            Case "cbc:ItemCIFFOBValue"
                                                                ' The value is parsed as a Double, and blank or
                                                                ' unparseable text ends the method with an
                                                                ' exception.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CIFFOBAmount = Convert.ToDouble(xmlNodeI_2.InnerText.Trim)
                                                        End Select
                                                    Next
                                                Case "cac:CASCProduct"
                                                    ' At most five CASC products are kept per item,
                                                    ' numbered 1 to 5. Products after the fifth are
                                                    ' skipped whole.
                                                    If ns_ItemCASC < 5 Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts.Add(New UC.ItemCASCProduct)
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).JobNumber = strJobNumber
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).CRNumber = strCRNumber
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).UserID = strUserID
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemNumber = ns_ItemSequence + 1
                                                        ' Example: the second CASC product of the third item
                                                        ' gets ItemNumber 3 and SequenceNumber 2.
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).SequenceNumber = ns_ItemCASC + 1
                                                        For Each xmlNodeI_3 In xmlNodeI_Child
                                                            xmlNodeI_Child_3 = xmlNodeI_3.ChildNodes
                                                            Select Case xmlNodeI_3.Name
                                                                Case "cbc:CASCProductCode"
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).CASCProductCode = xmlNodeI_3.InnerText.Trim
                                                                Case "cbc:CASCProductQuantity"
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).CASCProductQuantity = Convert.ToDouble(xmlNodeI_3.InnerText.Trim)
                                                                    ' As with item quantities, only a first attribute
                                                                    ' named unitCode sets the product's unit.
                                                                    If xmlNodeI_3.Attributes.Count > 0 AndAlso xmlNodeI_3.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).CASCProductUOM = xmlNodeI_3.Attributes(0).Value
                                                                    End If
                                                                Case "cac:AdditionalCASCIdentification"
                                                                    ' At most 50 additional identifications are kept per
                                                                    ' product, and later ones are skipped whole. The cap
                                                                    ' restarts for each product because k_SDF is cleared
                                                                    ' after every product.
                                                                    If k_SDF < 50 Then
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals.Add(New UC.ItemCASCProductAdditional)
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).JobNumber = strJobNumber
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).CRNumber = strCRNumber
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).UserID = strUserID
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).ItemNumber = ns_ItemSequence + 1
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).SequenceNumber = ns_ItemCASC + 1
                                                                        ' Example: the second additional identification of
                                                                        ' the third product carries SequenceNumber 3, copied
                                                                        ' from the product, and AdditionalSequenceNumber 2.
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).AdditionalSequenceNumber = k_SDF + 1
                                                                        ' This copies the product code read earlier in the
                                                                        ' same cac:CASCProduct. It reflects only a
                                                                        ' cbc:CASCProductCode that precedes this element in
                                                                        ' the document.
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).CASCProductCode = objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).CASCProductCode.Trim
                                                                        For Each xmlNodeCASC In xmlNodeI_Child_3
                                                                            xmlNodeCASC_Child = xmlNodeCASC.ChildNodes
                                                                            strNodeName = xmlNodeCASC.Name
                                                                            ' Text nodes are skipped, and only the three CASC
                                                                            ' code names are read. A repeated name overwrites
                                                                            ' the value on the same row.
                                                                            If xmlNodeCASC.Name <> "#text" Then
                                                                                Select Case xmlNodeCASC.Name
                                                                                    Case "cbc:CASCCodeOne"
                                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).CASCCodeOne = xmlNodeCASC.InnerText.Trim
                                                                                    Case "cbc:CASCCodeTwo"
                                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).CASCCodeTwo = xmlNodeCASC.InnerText.Trim
                                                                                    Case "cbc:CASCCodeThree"
                                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF).CASCCodeThree = xmlNodeCASC.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                        k_SDF = k_SDF + 1
                                                                    End If
                                                                ' End-use lines attach to the additional
                                                                ' identification row added last in this product,
                                                                ' found as k_SDF - 1. At least one
                                                                ' cac:AdditionalCASCIdentification must therefore
                                                                ' come earlier in the same cac:CASCProduct.
                                                                Case "cac:EndUseDescription"
                                                                    For Each xmlNodeCASC In xmlNodeI_Child_3
                                                                        strNodeName = xmlNodeCASC.Name
                                                                        If strNodeName.Equals("cbc:EndUseLine") Then
                                                                            ' Only the first non-empty cbc:EndUseLine fills
                                                                            ' EndUseDescription1. Once it holds text, later
                                                                            ' lines are not stored.
                                                                            If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF - 1).EndUseDescription1) <= 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCASCProducts(ns_ItemCASC).ItemCASCProductAdditionals(k_SDF - 1).EndUseDescription1 = xmlNodeCASC.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                    Next
                                                            End Select
                                                        Next
                                                        ' The additional-identification counter restarts for
                                                        ' each product, so every product numbers its
                                                        ' additional rows from 1.
                                                        k_SDF = 0
                                                        ' ns_ItemCASC advances only for kept products, so it
                                                        ' stays equal to the item's product count.
                                                        ns_ItemCASC = ns_ItemCASC + 1
                                                    End If
                                                Case "cbc:BrandName"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).BrandName = xmlNodeI.InnerText.Trim
                                                Case "cbc:ModelDescription"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ModelDescription = xmlNodeI.InnerText.Trim
                                                Case "cbc:DangerousGoodsIndicator"
                                                    ' Only the exact lowercase text "true" sets the
                                                    ' indicator to "Y". Any other value, including
                                                    ' "TRUE", leaves it unchanged; it is never set to
                                                    ' "N" here.
                                                    If xmlNodeI.InnerText.Trim = "true" Then
                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).DangerousGoodsIndicator = "Y"
                                                    End If
                                                ' cac:PackingDescription fills four pack levels.
                                                ' Each level is a whole-number quantity with an
                                                ' optional unit.
                                                Case "cac:PackingDescription"
                                                    For Each xmlNodeI_5 In xmlNodeI_Child
                                                        Select Case xmlNodeI_5.Name
                                                            Case "cbc:OuterPackQuantity"
                                                                ' Pack quantities are parsed as whole numbers, and a
                                                                ' fractional quantity throws FormatException. Each
                                                                ' unit is taken only from a first attribute named
                                                                ' unitCode.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).OuterPackQuantity = Convert.ToInt32(xmlNodeI_5.InnerText.Trim())
                                                                If xmlNodeI_5.Attributes.Count > 0 AndAlso xmlNodeI_5.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).OuterPackUOM = xmlNodeI_5.Attributes(0).Value
                                                                End If
                                                            Case "cbc:InPackQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InPackQuantity = Convert.ToInt32(xmlNodeI_5.InnerText.Trim())
                                                                If xmlNodeI_5.Attributes.Count > 0 AndAlso xmlNodeI_5.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InPackUOM = xmlNodeI_5.Attributes(0).Value
                                                                End If
                                                            Case "cbc:InnerPackQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InnerPackQuantity = Convert.ToInt32(xmlNodeI_5.InnerText.Trim())
                                                                If xmlNodeI_5.Attributes.Count > 0 AndAlso xmlNodeI_5.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InnerPackUOM = xmlNodeI_5.Attributes(0).Value
                                                                End If
                                                            Case "cbc:InmostPackQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InmostPackQuantity = Convert.ToInt32(xmlNodeI_5.InnerText.Trim())
                                                                If xmlNodeI_5.Attributes.Count > 0 AndAlso xmlNodeI_5.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InmostPackUOM = xmlNodeI_5.Attributes(0).Value
                                                                End If
                                                        End Select
                                                    Next
                                                ' The cap of 31 is tested once, when a
                                                ' cac:ShippingMarksInformation block starts, not for
                                                ' each mark inside the block.
                                                Case "cac:ShippingMarksInformation"
                                                    If ns_MarksAndNumbers < 31 Then
                                                        For Each xmlNodeI_SMI In xmlNodeI_Child
                                                            If xmlNodeI_SMI.Name <> "#text" Then
                                                                Select Case xmlNodeI_SMI.Name
                                                                    Case "cbc:ShippingMarks"
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers.Add(New UC.ItemMarksAndNumbers)
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers(ns_MarksAndNumbers).JobNumber = strJobNumber
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers(ns_MarksAndNumbers).CRNumber = strCRNumber
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers(ns_MarksAndNumbers).UserID = strUserID
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers(ns_MarksAndNumbers).ItemNumber = ns_ItemSequence + 1
                                                                        ' Marks are numbered per item from 1. Numbering
                                                                        ' continues across several
                                                                        ' cac:ShippingMarksInformation blocks on the same
                                                                        ' item, because the counter is cleared only after
                                                                        ' the item.
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers(ns_MarksAndNumbers).SequenceNumber = ns_MarksAndNumbers + 1
                                                                        ' Each cbc:ShippingMarks element's whole trimmed
                                                                        ' text goes into one row, with no length cut and no
                                                                        ' splitting.
                                                                        objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemMarksAndNumbers(ns_MarksAndNumbers).MarksAndNumbers = xmlNodeI_SMI.InnerText.Trim
                                                                        ns_MarksAndNumbers = ns_MarksAndNumbers + 1
                                                                End Select
                                                            End If
                                                        Next
                                                    End If
                                                ' The lot fields are single values, and a repeated
                                                ' element overwrites the earlier one.
                                                Case "cac:LotIdentification"
                                                    For Each xmlNodeI_6 In xmlNodeI_Child
                                                        Select Case xmlNodeI_6.Name
                                                            Case "cbc:CurrentLotNumber"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CurrentLotNumber = xmlNodeI_6.InnerText.Trim
                                                            Case "cbc:PreviousLotNumber"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).PreviousLotNumber = xmlNodeI_6.InnerText.Trim
                                                            Case "cbc:Marking"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).Marking = xmlNodeI_6.InnerText.Trim
                                                        End Select
                                                    Next
                                                Case "cbc:InHAWBHUCRHBLNumber"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).InHAWBHUCRHBLNumber = xmlNodeI.InnerText.Trim
                                                Case "cbc:OutHAWBHUCRHBLNumber"
                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).OutHAWBHUCRHBLNumber = xmlNodeI.InnerText.Trim
                                                ' cac:ItemCertificate fills the item's single
                                                ' ItemCertificate object. Only its descriptions form
                                                ' a list, and the other fields take the last value
                                                ' read.
                                                Case "cac:ItemCertificate"
                                                    For Each xmlNodeI_IC In xmlNodeI_Child
                                                        xmlNodeI_Child_IC = xmlNodeI_IC.ChildNodes
                                                        Select Case xmlNodeI_IC.Name
                                                            Case "cbc:ItemCertificateQuantity"
                                                                ' The quantity is a Double, and its unit comes only
                                                                ' from a first attribute named unitCode.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemCertificateQuantity = Convert.ToDouble(xmlNodeI_IC.InnerText.Trim())
                                                                If xmlNodeI_IC.Attributes.Count > 0 AndAlso xmlNodeI_IC.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemCertificateUOM = xmlNodeI_IC.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemValue"
                                                                ' ItemValue is parsed as a Double. No currency
                                                                ' attribute is read for it.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemValue = Convert.ToDouble(xmlNodeI_IC.InnerText.Trim())
                                                            Case "cac:ItemCertificateDescription"
                                                                ' At most ten certificate descriptions are kept per
                                                                ' cac:ItemCertificate block. The counter is reset
                                                                ' after the block, so a second block on the same
                                                                ' item numbers its descriptions from 1 again.
                                                                If ns_CertifDesc < 10 Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions.Add(New UC.ItemCertificateDescription)
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).JobNumber = strJobNumber
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).CRNumber = strCRNumber
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).UserID = strUserID
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).SequenceNumber = ns_CertifDesc + 1
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).ItemNumber = ns_ItemSequence + 1
                                                                    ' Certificate description rows are tagged CDS, while
                                                                    ' the goods description rows on the item itself are
                                                                    ' tagged GDS.
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).DescriptionType = "CDS"
                                                                    For Each xmlNodeI_4 In xmlNodeI_Child_IC
                                                                        If xmlNodeI_4.Name.Equals("cbc:Line") Then
                                                                            ' Up to five cbc:Line elements fill Description1 to
                                                                            ' Description5 in order, and a sixth is dropped. A
                                                                            ' line with blank text does not use up a slot.
                                                                            If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description1) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description1 = xmlNodeI_4.InnerText.Trim
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description2) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description2 = xmlNodeI_4.InnerText.Trim
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description3) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description3 = xmlNodeI_4.InnerText.Trim
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description4) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description4 = xmlNodeI_4.InnerText.Trim
                                                                            ElseIf Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description5) = 0 Then
                                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemDescriptions(ns_CertifDesc).Description5 = xmlNodeI_4.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    ns_CertifDesc = ns_CertifDesc + 1
                                                                End If
                                                            Case "cbc:ManufacturerCostDate"
                                                                ' The date is read as yyyyMMdd by position and holds
                                                                ' a midnight time. Text shorter than eight
                                                                ' characters throws from Substring.
                                                                dtmTempDate = New Date(Convert.ToInt32(xmlNodeI_IC.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeI_IC.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeI_IC.InnerText.Trim.Substring(6, 2)))
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ManufacturingCostDate = dtmTempDate
                                                            Case "cbc:TextileCategoryCode"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.TextileCategoryCode = xmlNodeI_IC.InnerText.Trim
                                                            Case "cbc:TextileQuotaQuantity"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.TextileQuotaQuantity = Convert.ToDouble(xmlNodeI_IC.InnerText.Trim())
                                                                If xmlNodeI_IC.Attributes.Count > 0 AndAlso xmlNodeI_IC.Attributes(0).Name = "unitCode" Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.TextileQuotaUOM = xmlNodeI_IC.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemInvoiceNumber"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemInvoiceNumber = xmlNodeI_IC.InnerText.Trim
                                                            Case "cbc:ItemInvoiceDate"
                                                                ' The invoice date uses the same eight-character
                                                                ' positional read, and any time part is ignored.
                                                                dtmTempDate = New Date(Convert.ToInt32(xmlNodeI_IC.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeI_IC.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeI_IC.InnerText.Trim.Substring(6, 2)))
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ItemInvoiceDate = dtmTempDate
                                                            Case "cbc:OriginCriterion"
                                                                ' Up to three origin criteria are kept, filling the
                                                                ' first empty slot each time. Further ones are
                                                                ' dropped.
                                                                If Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.OriginCriterion1) = 0 Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.OriginCriterion1 = xmlNodeI_IC.InnerText.Trim
                                                                ElseIf Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.OriginCriterion2) = 0 Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.OriginCriterion2 = xmlNodeI_IC.InnerText.Trim
                                                                ElseIf Len(objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.OriginCriterion3) = 0 Then
                                                                    objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.OriginCriterion3 = xmlNodeI_IC.InnerText.Trim
                                                                End If
                                                            Case "cbc:HarmonizedSystemCode"
                                                                ' The certificate keeps its own HS code, separate
                                                                ' from the item's HSCode read from
                                                                ' cbc:ItemHarmonizedSystemCode.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.CertificateHSCode = xmlNodeI_IC.InnerText.Trim
                                                            Case "cbc:ContentPercent"
                                                                ' ContentPercent is parsed as Int32 while most item
                                                                ' figures are Doubles, so a fractional percentage
                                                                ' throws FormatException.
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ItemCertificate.ContentPercent = Convert.ToInt32(xmlNodeI_IC.InnerText.Trim())
                                                        End Select
                                                    Next
                                                    ns_CertifDesc = 0

                                                ' cac:Tariff groups three rate blocks. The child
                                                ' names cbc:DutyRate, cbc:DutyRateUnit and
                                                ' cbc:DutyAmount go to excise or customs fields
                                                ' depending on which parent block they sit under.
                                                Case "cac:Tariff"
                                                    For Each xmlNodeI_TF In xmlNodeI_Child
                                                        xmlNodeI_Child_TF = xmlNodeI_TF.ChildNodes
                                                        Select Case xmlNodeI_TF.Name
                                                            ' The element name is matched exactly as spelled in
                                                            ' this Case. Any other spelling falls through and
                                                            ' leaves PreferentialCode unchanged.
                                                            Case "cbc:PerferentialCode"
                                                                objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).PreferentialCode = xmlNodeI_TF.InnerText.Trim
                                                            Case "cac:GoodsAndServicesTax"
                                                                For Each xmlNodeI_7 In xmlNodeI_Child_TF
                                                                    Select Case xmlNodeI_7.Name
                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                            ' The percentage is parsed as a whole number, so a
                                                                            ' fractional rate throws FormatException. The tax
                                                                            ' amount on the next branch is parsed as a Double
                                                                            ' and allows fractions.
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).GoodsServicesTaxPercent = Convert.ToInt32(xmlNodeI_7.InnerText.Trim)
                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).GoodsServicesTaxAmount = Convert.ToDouble(xmlNodeI_7.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                            Case "cac:ExciseDuty"
                                                                For Each xmlNodeI_1 In xmlNodeI_Child_TF
                                                                    Select Case xmlNodeI_1.Name
                                                                        Case "cbc:DutyRate"
                                                                            ' The rate and amount are Doubles, while the unit is
                                                                            ' plain element text rather than an attribute.
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ExciseDutyRateValue = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                        Case "cbc:DutyRateUnit"
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ExciseDutyRateUOM = xmlNodeI_1.InnerText.Trim
                                                                        Case "cbc:DutyAmount"
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).ExciseDutyRateAmount = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                            Case "cac:CustomsDuty"
                                                                For Each xmlNodeI_1 In xmlNodeI_Child_TF
                                                                    Select Case xmlNodeI_1.Name
                                                                        Case "cbc:DutyRate"
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CustomsDutyRateValue = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                        Case "cbc:DutyRateUnit"
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CustomsDutyRateUOM = xmlNodeI_1.InnerText.Trim
                                                                        Case "cbc:DutyAmount"
                                                                            objOutwardUpdatePermit.Outward.Items(ns_ItemSequence).CustomsDutyRateAmount = Convert.ToDouble(xmlNodeI_1.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                            End Select
                                        Next

                                        ' These counters index rows inside one item, so they are
                                        ' cleared before the next out:Item block. Otherwise the
                                        ' next item would index past the end of its own empty
                                        ' lists.
                                        j_Party = 0
                                        ns_CertifDesc = 0
                                        ns_MarksAndNumbers = 0

                                        ns_SDF = 0
                                        ns_ItemCASC = 0
                                        ' k_SDF is cleared here as well as after each product, so
                                        ' the next item or section starts it at 0.
                                        k_SDF = 0
                                        ' The counter advances only for kept items. From the 51st
                                        ' out:Item on, it stays at 50 and every further item is
                                        ' skipped.
                                        ns_ItemSequence = ns_ItemSequence + 1
                                    End If
                                ' out:Summary stores its totals as received. None of them is
                                ' recomputed from the items read above.
                                Case "out:Summary"
                                    For Each xmlNode2 In xmlNode1Child
                                        xmlNode2Child = xmlNode2.ChildNodes
                                        Select Case xmlNode2.Name
                                            Case "cbc:NumberOfItems"
                                                ' NumberOfItems is parsed as Int32, so blank or
                                                ' fractional text throws.
                                                objOutwardUpdatePermit.Outward.Summary.NumberOfItems = Convert.ToInt32(xmlNode2.InnerText.Trim)
                                            Case "cbc:TotalCIFFOBValue"
                                                objOutwardUpdatePermit.Outward.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNode2.InnerText.Trim)
                                            Case "cbc:TotalOuterPack"
                                                objOutwardUpdatePermit.Outward.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNode2.InnerText.Trim)
                                                ' The unit is read only when the first attribute is
                                                ' named unitCode. Otherwise the earlier unit value
                                                ' is kept.
                                                If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                    objOutwardUpdatePermit.Outward.Summary.TotalOuterPackUOM = xmlNode2.Attributes(0).Value
                                                End If
                                            Case "cbc:TotalGrossWeight"
                                                ' The gross weight is a Double with an optional
                                                ' unit, read the same way as the total outer pack.
                                                objOutwardUpdatePermit.Outward.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNode2.InnerText.Trim)
                                                If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                    objOutwardUpdatePermit.Outward.Summary.TotalGrossWeightUOM = xmlNode2.Attributes(0).Value
                                                End If
                                        End Select
                                    Next
                            End Select
                        Next
                        ' The item counter and the shared counters return to 0 after the
                        ' declaration, so a later declaration or permit block starts its lists
                        ' from index 0.
                        i_Declaration = 0
                        i_Permit = 0
                        ns_ItemSequence = 0
                        j_Party = 0


                    ' The permit is stamped with job, CR and user as soon as a cac:Permit block is
                    ' present, even if none of its children are recognised.
                    Case "cac:Permit"   'OutwardUpdate
                        objOutwardUpdatePermit.Permit.JobNumber = strJobNumber
                        objOutwardUpdatePermit.Permit.CRNumber = strCRNumber
                        objOutwardUpdatePermit.Permit.UserID = strUserID
                        ' The permit's children are read in document order. Several of its
                        ' timestamps use the same positional parse as the header's submission
                        ' time.
                        For Each xmlNode1 As XmlNode In xmlBase2Child
                            xmlNode1Child = xmlNode1.ChildNodes
                            strNodeName = xmlNode1.Name
                            Select Case strNodeName
                                Case "cbc:PermitNumber"
                                    objOutwardUpdatePermit.Permit.PermitNumber = xmlNode1.InnerText.Trim
                                    ' The permit number is also written into
                                    ' UpdateOutward.UpdatePermitNumber. Whichever of cac:Update
                                    ' and cac:Permit comes later in the reply decides that field's
                                    ' final value.
                                    objOutwardUpdatePermit.UpdateOutward.UpdatePermitNumber = xmlNode1.InnerText.Trim
                                Case "cbc:CertificateNumber"
                                    objOutwardUpdatePermit.Permit.CertificateNumber = xmlNode1.InnerText.Trim
                                Case "cbc:OriginalApprovalDatetime"
                                    ' This uses the same positional yyyyMMddHHmmss read as
                                    ' cbc:SubmissionDatetime, with the same exceptions on short or
                                    ' malformed text. The value is tagged Local and never
                                    ' converted.
                                    dtmTempDate = New Date(Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    objOutwardUpdatePermit.Permit.OriginalApprovalDate = dtmTempDate
                                Case "cac:PermitValidityPeriod"
                                    For Each xmlNode2 In xmlNode1Child
                                        Select Case xmlNode2.Name
                                            Case "cbc:StartDate"
                                                ' Validity start and end are read as yyyyMMdd by
                                                ' position. Any time part is dropped, so both hold
                                                ' midnight values.
                                                dtmTempDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)))
                                                objOutwardUpdatePermit.Permit.PermitValidityStartDate = dtmTempDate
                                            Case "cbc:EndDate"
                                                dtmTempDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)))
                                                ' The end date uses the same eight-character read as
                                                ' the start date. Nothing checks that it falls on or
                                                ' after the start date.
                                                objOutwardUpdatePermit.Permit.PermitValidityEndDate = dtmTempDate
                                        End Select
                                    Next
                                ' The CA approval time uses the yyyyMMddHHmmss read tagged Local
                                ' and keeps only the full timestamp. The permit approval below
                                ' also stores a date-only copy.
                                Case "cbc:CAApprovalDatetime"
                                    dtmTempDate = New Date(Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    objOutwardUpdatePermit.Permit.CAApprovalDateTime = dtmTempDate
                                Case "cbc:PermitApprovalDatetime"
                                    dtmTempDate = New Date(Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    objOutwardUpdatePermit.Permit.PermitApprovalDateTime = dtmTempDate
                                    ' The same text is read a second time using only its first
                                    ' eight characters, so PermitApprovalDate holds the calendar
                                    ' day with a midnight time. PermitApprovalDateTime keeps the
                                    ' full time.
                                    dtmTempDate = New Date(Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim.Substring(6, 2)))
                                    objOutwardUpdatePermit.Permit.PermitApprovalDate = dtmTempDate
                                Case "cac:CAApprovalCondition"
                                    ' At most 20 CA approval conditions are kept, numbered 1 to
                                    ' 20. Later ones are skipped whole.
                                    If j_Party < 20 Then
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions.Add(New UC.PermitApprovalCondition)
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).JobNumber = strJobNumber
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).CRNumber = strCRNumber
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).UserID = strUserID
                                        ' Example: the third kept CA condition gets SequenceNumber
                                        ' 3.
                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).SequenceNumber = j_Party + 1
                                        For Each xmlNode2 In xmlNode1Child
                                            Select Case xmlNode2.Name
                                                Case "cbc:AgencyCode"
                                                    objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).AgencyCode = xmlNode2.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).ConditionCode = xmlNode2.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' Texts longer than 512 characters are passed
                                                    ' through RemoveExtraSpaces before being stored.
                                                    ' Shorter texts are kept exactly as received,
                                                    ' without Trim, unlike most fields in this method.
                                                    If Len(xmlNode2.InnerText) > 512 Then
                                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode2.InnerText)
                                                    Else
                                                        objOutwardUpdatePermit.Permit.CAApprovalConditions(j_Party).ConditionCodeDescription1 = xmlNode2.InnerText
                                                    End If

                                            End Select
                                        Next
                                        ' The counter advances only when a condition was kept, so
                                        ' the cap of 20 counts stored conditions.
                                        j_Party = j_Party + 1
                                    End If
                                Case "cac:SCApprovalCondition"
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions.Add(New UC.PermitApprovalCondition)
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).JobNumber = strJobNumber
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).CRNumber = strCRNumber
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).UserID = strUserID
                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).SequenceNumber = i_Permit + 1
                                    If i_Permit < 20 Then
                                        For Each xmlNode2 In xmlNode1Child
                                            Select Case xmlNode2.Name
                                                Case "cbc:AgencyCode"
                                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).AgencyCode = xmlNode2.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).ConditionCode = xmlNode2.InnerText.Trim
                                                ' SC condition descriptions follow the same
                                                ' 512-character rule as CA conditions. Longer text
                                                ' goes through RemoveExtraSpaces, and shorter text
                                                ' is stored without trimming.
                                                Case "cbc:ConditionDescription"
                                                    If Len(xmlNode2.InnerText) > 512 Then
                                                        objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode2.InnerText)
                                                    Else
                                                        objOutwardUpdatePermit.Permit.SCApprovalConditions(i_Permit).ConditionCodeDescription1 = xmlNode2.InnerText
                                                    End If
                                            End Select
                                        Next
                                        i_Permit = i_Permit + 1
                                    End If
                            End Select
                        Next
                        ' Approval conditions use these counters as indexes, so they are cleared
                        ' in case another cac:Permit block follows.
                        i_Permit = 0
                        j_Party = 0
                End Select
            End If
        Next

        ' This runs only after every section has been read, so it sees the fully filled permit.
        objOutwardUpdatePermit.Update_MessageType()


        ' The message record is built for the same job, CR and user that were stamped on every row
        ' above.
        tnTemp = New UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' OUTUPT is assigned before LoadRecord is called, the same order used for the header
        ' below. Keep that order when changing either block.
        tnTemp.MessageType = "OUTUPT"
        ' The four assignments below come after this call, so they are the values in place for
        ' those fields when Update_MessageType runs.
        tnTemp.LoadRecord()
        Dim dtmSubmit As Date = tnTemp.DateSubmitted
        tnTemp.DateSubmitted = dtmSubmit
        ' The message is marked printable and received now with status "R", and Update_MessageType
        ' applies these values. This runs only if the whole reply was read without an exception.
        tnTemp.PermitPrintIndicator = True
        ' Date.Now is the machine's local time, the same kind used for the parsed timestamps.
        tnTemp.DateReceived = Date.Now
        tnTemp.MessageStatus = "R"
        tnTemp.Update_MessageType()


        ' The header for the same job, CR and user is loaded under OUTUPT and written back through
        ' Update_MessageType after the message record.
        Dim hdrTemp As New UC.Header(strJobNumber, strCRNumber, strUserID, True)
        hdrTemp.MessageType = "OUTUPT"
        hdrTemp.LoadRecord()
        ' No header fields are changed between loading and updating here. The header is written
        ' back as loaded, under OUTUPT.
        hdrTemp.Update_MessageType()


        Dim rptTemp As CalnoRix.Reports.Reports
        ' A new Reports instance is created just for this single audit write.
        rptTemp = New CalnoRix.Reports.Reports
        ' The audit entry records the job number followed by /OUTUPT under the "Communication -
        ' In-Tray" heading, for the CR number and user of this reply.
        rptTemp.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/OUTUPT")

        ' The reference is cleared once the audit entry has been written, and nothing after this
        ' point uses it.
        rptTemp = Nothing


        ' Returns the message record whose received status, date and print flag were set above.
        Return tnTemp
    End Function


End Class
