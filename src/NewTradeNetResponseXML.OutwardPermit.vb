Imports System.Xml
Imports TradEPermit
Imports System.Data.SQLite
Imports CalnoRix.Utilities
Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Walks the children of the reply in xmlBase2 and fills objOutwardPermit in place. Declaration
    ''' content is read under out:Declaration and approval data under cac:Permit. Every child record
    ''' gets strJobNumber, strCRNumber and strUserID as its keys. After parsing, it marks the stored
    ''' OUTPMT trade message as received, saves it and its header, writes an audit entry and reports
    ''' success with the permit number and validity dates. Parsing has no error handling, so a
    ''' malformed number or date throws out of this method before anything is saved. Returns the
    ''' updated trade message.
    ''' </summary>
    Private Shared Function saveOutwardPermit(ByRef objOutwardPermit As TradEPermit.UC.OutwardPermit, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As System.Xml.XmlNodeList) As TradEPermit.UC.TradeNetMessage
        ' Created only after the whole reply has been parsed. It is used for one audit entry and
        ' then set to Nothing, so no report object is held while the XML is walked.
        Dim objReport As CalnoRix.Reports.Reports
        ' A separate Header record, built after parsing from the three keys and the OUTPMT message
        ' type. None of the values parsed into objOutwardPermit.Outward.Header are assigned to it
        ' in this method. It is loaded and written straight back.
        Dim objHeader As TradEPermit.UC.Header
        ' Most counters below do two jobs: the current value is the index of the record just
        ' added, and the value plus one is that record's 1-based sequence number. An Item(index)
        ' call reaches the intended record only if the target list was empty when this method
        ' started and nothing else adds to it meanwhile. Lists read with Count - 1 do not depend
        ' on that.
        Dim intItemRecCount As Integer = 0
        ' Index into the current item's ItemDescriptions, and, plus one, the SequenceNumber of a
        ' goods description. It is zeroed when an item within the 50-item cap finishes, so each
        ' item's descriptions start at index 0 and number 1.
        Dim intItemDescriptionRecCount As Integer = 0
        ' Index into the current ItemCertificate's description list, capped at ten. It is zeroed
        ' after each ItemCertificate element, not after each item, so Item(counter) reaches the
        ' new record only while that certificate's list started empty.
        Dim intItemCertificateDescriptionRecCount As Integer = 0
        ' Counts the shipping marks added to the current item. It is the list index and, plus one,
        ' the mark's number, and it is zeroed when the item finishes.
        Dim intItemMarksRecCount As Integer = 0
        ' Index of the CASC product within the current item, zeroed per item. Under cac:Permit the
        ' same variable indexes CA approval conditions, which is why it is also zeroed at the end
        ' of every top-level node.
        Dim intItemCASCProductRecCount As Integer = 0
        ' Index of the additional identification within the current CASC product, zeroed after
        ' each product. An EndUseDescription reads it minus one to reach the identification added
        ' last.
        Dim intItemCASCProductAdditionalRecCount As Integer = 0
        ' Does two jobs: it numbers header remarks, and it caps and numbers supporting document
        ' references at ten. The Remarks and SupportingDocumentReference Cases show how the two
        ' uses affect each other.
        Dim intHeaderRemarkRecCount As Integer = 0
        ' Guards the five CertificateAdditionalInformation slots of the header. It is zeroed after
        ' each child of out:Header and again after each Certificate element.
        Dim intCertificateOtherDetailRecCount As Integer = 0
        ' List index of the cargo transport equipment being filled. It is capped at 99 and zeroed
        ' after each out:Cargo element.
        Dim intCargoTransportEquipmentRecCount As Integer = 0
        ' List index into Outward.Transports, shared by inward and outward transports. It is
        ' zeroed after each out:Transport element.
        Dim intTransportRecCount As Integer = 0
        ' Counts cac:Licence elements across the whole reply. Only the first five produce records.
        Dim intLicenceRecCount As Integer = 0
        ' Starts at 1, not 0. The value is the 1-based SequenceNumber of the procedure code, and
        ' the value minus one is the index of the record just added for the current block. It is
        ' never set back to 1, so the index matches the list only if HeaderCustomsProcedureCodes
        ' was empty when the method began. Example: the third CustomsProcedureCodeInformation
        ' block writes index 2 with SequenceNumber 3.
        Dim intCustomsProcedureCodeRecCount As Integer = 1
        ' Index of the processing code within the current procedure-code block. Plus one, it gives
        ' the AdditionalSequenceNumber, and it is zeroed after each block.
        Dim intCustomsProcessingCodeRecCount As Integer = 0


        ' Reused by every party Case. Each Case assigns a fresh Party before filling it, so fields
        ' read for one party element do not carry into the next one.
        Dim objParty As TradEPermit.UC.Party
        ' Set only after parsing, from the stored OUTPMT record, and returned as the method's
        ' result.
        Dim objTradeNetMessage As TradEPermit.UC.TradeNetMessage

        ' Only out:Declaration and cac:Permit are handled at this level. Any other top-level node
        ' is walked past without effect, although the counter resets at the bottom of this loop
        ' still run for it when its Name is non-empty.
        For Each xmlNode2 As Xml.XmlNode In xmlBase2
            ' ChildNodes holds text, comment and whitespace nodes as well as elements. Their
            ' names, such as "#text", match no Case below, so they are passed over without error.
            Dim xmlNodeList2 As System.Xml.XmlNodeList = xmlNode2.ChildNodes

            ' Text and comment nodes pass this test too, because their Name is "#text" or
            ' "#comment". They match no Case, but they still reach the two counter resets at the
            ' end of this block.
            If xmlNode2.Name.Length > 0 Then
                ' Select Case compares XmlNode.Name, which includes the prefix, using plain string
                ' equality; under the default Option Compare Binary this comparison is
                ' case-sensitive. A reply that binds the same namespaces to other prefixes, or
                ' uses no prefixes, matches no Case, and its content is skipped silently. The same
                ' holds for every nested Select in this method.
                Select Case xmlNode2.Name
                    ' Each child of out:Declaration is one part of the declaration: Header,
                    ' Certificate, Cargo, Transport, Party, Licence, SupportingDocumentReference,
                    ' Item or Summary. Each part has its own Case. A part may repeat, and the
                    ' effect of a repeat depends on whether its Case overwrites scalar fields or
                    ' appends to a list.
                    Case "out:Declaration"
                        For Each xmlNode3 As Xml.XmlNode In xmlNodeList2
                            Dim xmlNodeList3 As System.Xml.XmlNodeList = xmlNode3.ChildNodes
                            ' Part names are matched with their out: or cac: prefix exactly as the
                            ' reply spells them. Licence and SupportingDocumentReference are
                            ' expected with the cac: prefix, and the other parts with out:.
                            Select Case xmlNode3.Name
                                Case "out:Header"
                                    ' Scalar header fields below are plain assignments, so when an
                                    ' element repeats the last occurrence wins. Only remarks,
                                    ' procedure codes, additional information and additional
                                    ' recipients accumulate. IssuingAuthorityID and
                                    ' ApplicationType are also conditional on other fields, as
                                    ' noted at their Cases.
                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                        ' Runs for every child node of out:Header before the
                                        ' Select. Any header with at least one child therefore
                                        ' gets strRecipientID as its DeclarantID, whatever the XML
                                        ' says.
                                        objOutwardPermit.Outward.Header.DeclarantID = strRecipientID
                                        Select Case xmlNode4.Name
                                            Case "cbc:MessageReference"
                                                objOutwardPermit.Outward.Header.MessageReference = xmlNode4.InnerText.Trim
                                            ' The three UCR parts come from nested children. A
                                            ' missing child leaves that part as it was on the
                                            ' record, and a repeated UniqueReferenceNumber block
                                            ' overwrites only the parts it contains.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cbc:ID"
                                                            objOutwardPermit.Outward.Header.UCRID = xmlNode5.InnerText.Trim
                                                        Case "cbc:Date"
                                                            objOutwardPermit.Outward.Header.UCRDate = xmlNode5.InnerText.Trim
                                                        Case "cbc:SequenceNumeric"
                                                            objOutwardPermit.Outward.Header.UCRSequence = xmlNode5.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cbc:IssuingAuthorityID"
                                                ' DeclarantID has already been set from
                                                ' strRecipientID above, so the authority ID is
                                                ' stored only when strRecipientID is empty.
                                                If Len(objOutwardPermit.Outward.Header.DeclarantID) <= 0 Then
                                                    objOutwardPermit.Outward.Header.IssuingAuthorityID = xmlNode4.InnerText.Trim
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The same code becomes the MessageType of both the
                                                ' trade message and the header.
                                                objOutwardPermit.Outward.TradeNetMessage.MessageType = xmlNode4.InnerText.Trim
                                                objOutwardPermit.Outward.Header.MessageType = xmlNode4.InnerText.Trim
                                            Case "cbc:DeclarationType"
                                                objOutwardPermit.Outward.Header.DeclarationType = xmlNode4.InnerText.Trim
                                            Case "cbc:ApplicationType"
                                                ' Depends on element order. ApplicationType is kept
                                                ' only if no non-empty DeclarationType was read
                                                ' before it, and none was already on the record when
                                                ' the method began.
                                                If Len(objOutwardPermit.Outward.Header.DeclarationType) <= 0 Then
                                                    objOutwardPermit.Outward.Header.ApplicationType = xmlNode4.InnerText.Trim
                                                End If
                                            Case "cbc:DeclarationIndicator"
                                                ' Convert.ToBoolean on a string accepts only "true"
                                                ' or "false", in any letter case. "1", "0", "Y" or
                                                ' an empty element throw FormatException, which
                                                ' aborts the whole parse.
                                                objOutwardPermit.Outward.Header.DeclarationIndicator = Convert.ToBoolean(xmlNode4.InnerText.Trim)
                                            Case "cbc:PreviousPermitNumber"
                                                objOutwardPermit.Outward.Header.PreviousPermitNumber = xmlNode4.InnerText.Trim
                                            ' Each FreeText child becomes its own remark, numbered
                                            ' 1, 2, 3 within one Remarks block. Because of the
                                            ' reset below, a second Remarks block numbers from 1
                                            ' again.
                                            Case "cac:Remarks"
                                                ' Only cbc:FreeText children of a Remarks block
                                                ' become remarks. Other children are ignored and do
                                                ' not advance the numbering.
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Select Case xmlNode5.Name
                                                        Case "cbc:FreeText"
                                                            objOutwardPermit.Outward.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks)
                                                            ' Count - 1 is always the record added on the line
                                                            ' above, whatever the list held on entry.
                                                            objOutwardPermit.Outward.HeaderRemarks.Item(objOutwardPermit.Outward.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                            objOutwardPermit.Outward.HeaderRemarks.Item(objOutwardPermit.Outward.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                            objOutwardPermit.Outward.HeaderRemarks.Item(objOutwardPermit.Outward.HeaderRemarks.Count - 1).UserID = strUserID
                                                            objOutwardPermit.Outward.HeaderRemarks.Item(objOutwardPermit.Outward.HeaderRemarks.Count - 1).Remarks = xmlNode5.InnerText.Trim
                                                            objOutwardPermit.Outward.HeaderRemarks.Item(objOutwardPermit.Outward.HeaderRemarks.Count - 1).SequenceNumber = intHeaderRemarkRecCount + 1
                                                            intHeaderRemarkRecCount += 1
                                                    End Select
                                                Next
                                                ' The counter is shared with supporting document
                                                ' references further down. Zeroing it here means a
                                                ' reference read after a remarks block numbers from
                                                ' 1.
                                                intHeaderRemarkRecCount = 0
                                            Case "cac:CertificateAdditionalInformation"
                                                If intCertificateOtherDetailRecCount < 5 Then
                                                    ' Each value fills the first empty slot of five. An
                                                    ' empty value leaves its slot empty, so the next
                                                    ' value lands in that same slot. Once all five slots
                                                    ' hold text, further values are dropped.
                                                    If Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation1) <= 0 Then
                                                        objOutwardPermit.Outward.Header.CertificateAdditionalInformation1 = xmlNode4.InnerText.Trim
                                                    ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation2) <= 0 Then
                                                        objOutwardPermit.Outward.Header.CertificateAdditionalInformation2 = xmlNode4.InnerText.Trim
                                                    ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation3) <= 0 Then
                                                        objOutwardPermit.Outward.Header.CertificateAdditionalInformation3 = xmlNode4.InnerText.Trim
                                                    ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation4) <= 0 Then
                                                        objOutwardPermit.Outward.Header.CertificateAdditionalInformation4 = xmlNode4.InnerText.Trim
                                                    ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation5) <= 0 Then
                                                        objOutwardPermit.Outward.Header.CertificateAdditionalInformation5 = xmlNode4.InnerText.Trim
                                                    End If
                                                    intCertificateOtherDetailRecCount += 1
                                                End If


                                            Case "AdditionalRecipientID"
                                                ' Same first-empty-slot rule with three slots; a
                                                ' fourth recipient is dropped. This Case has no
                                                ' prefix, unlike its siblings, so only an unprefixed
                                                ' AdditionalRecipientID element reaches it.
                                                If Len(objOutwardPermit.Outward.Header.AdditionalRecipientID1) <= 0 Then
                                                    objOutwardPermit.Outward.Header.AdditionalRecipientID1 = xmlNode4.InnerText.Trim
                                                ElseIf Len(objOutwardPermit.Outward.Header.AdditionalRecipientID2) <= 0 Then
                                                    objOutwardPermit.Outward.Header.AdditionalRecipientID2 = xmlNode4.InnerText.Trim
                                                ElseIf Len(objOutwardPermit.Outward.Header.AdditionalRecipientID3) <= 0 Then
                                                    objOutwardPermit.Outward.Header.AdditionalRecipientID3 = xmlNode4.InnerText.Trim
                                                End If
                                            Case "cbc:BankerGuaranteeCode"
                                                objOutwardPermit.Outward.Header.BankerGuaranteeCode = xmlNode4.InnerText.Trim

                                            ' Each block adds one procedure-code record before its
                                            ' children are read. Processing codes inside the block
                                            ' are indexed from 0, given AdditionalSequenceNumber
                                            ' 1, 2, and so on, and copy the parent's
                                            ' SequenceNumber. Example: a second block with two
                                            ' CPCProcessingCode children gives processing rows
                                            ' (2,1) and (2,2).
                                            Case "cac:CustomsProcedureCodeInformation"
                                                ' The record is appended before its children are
                                                ' read. A block whose children are all "#text" nodes
                                                ' leaves that record without keys or SequenceNumber,
                                                ' because those are written only inside the filter
                                                ' below. The procedure counter still advances for
                                                ' such a block.
                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode)
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    ' Only "#text" is excluded. A comment node, or a
                                                    ' whitespace node when whitespace is preserved, also
                                                    ' enters this branch. It writes the keys and
                                                    ' SequenceNumber and then matches no inner Case.
                                                    If xmlNode5.Name <> "#text" Then
                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).JobNumber = strJobNumber
                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).CRNumber = strCRNumber
                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).UserID = strUserID
                                                        ' Keys and SequenceNumber are written again for
                                                        ' every child. The values are the same each time, so
                                                        ' the record is keyed even when the block contains
                                                        ' only processing codes.
                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).SequenceNumber = intCustomsProcedureCodeRecCount
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:CustomsProcedureCode"
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).CustomsProcedureCode = xmlNode5.InnerText.Trim
                                                            Case "cac:CPCProcessingCode"
                                                                ' The processing list belongs to the procedure
                                                                ' record added for this block. Indexing it from 0
                                                                ' lines up with that list only while it starts empty
                                                                ' on a newly created HeaderCustomsProcedureCode.
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode)
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).JobNumber = strJobNumber
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).CRNumber = strCRNumber
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).UserID = strUserID
                                                                ' A procedure code and its processing codes share
                                                                ' one SequenceNumber and are told apart only by
                                                                ' AdditionalSequenceNumber.
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).SequenceNumber = objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).SequenceNumber
                                                                objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).AdditionalSequenceNumber = intCustomsProcessingCodeRecCount + 1
                                                                ' Up to three codes are read per CPCProcessingCode.
                                                                ' A repeated ProcessingCodeOne, Two or Three child
                                                                ' overwrites the earlier value instead of adding a
                                                                ' record.
                                                                For Each xmlNode6 As Xml.XmlNode In xmlNode5.ChildNodes
                                                                    Select Case xmlNode6.Name
                                                                        Case "cbc:ProcessingCodeOne"
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).ProcessingCodeOne = xmlNode6.InnerText.Trim
                                                                        Case "cbc:ProcessingCodeTwo"
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).ProcessingCodeTwo = xmlNode6.InnerText.Trim
                                                                        Case "cbc:ProcessingCodeThree"
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Item(intCustomsProcedureCodeRecCount - 1).HeaderCustomsProcessingCodes.Item(intCustomsProcessingCodeRecCount).ProcessingCodeThree = xmlNode6.InnerText.Trim
                                                                    End Select
                                                                Next
                                                                ' Advances once per CPCProcessingCode, so the next
                                                                ' processing code under the same procedure block
                                                                ' gets the next index and the next
                                                                ' AdditionalSequenceNumber.
                                                                intCustomsProcessingCodeRecCount += 1
                                                        End Select
                                                    End If

                                                Next
                                                ' Advances once per CustomsProcedureCodeInformation
                                                ' block, even one with no CustomsProcedureCode
                                                ' child. Block positions and SequenceNumbers
                                                ' therefore stay in step with document order.
                                                intCustomsProcedureCodeRecCount += 1
                                                ' Processing codes restart at index 0 for the next
                                                ' procedure block, so AdditionalSequenceNumber
                                                ' counts within one parent, not across the header.
                                                intCustomsProcessingCodeRecCount = 0

                                            Case "cbc:SubmissionDatetime"
                                                Dim strSubmissionDateTime As String = xmlNode4.InnerText.Trim
                                                ' The text must hold at least 14 digits: year at
                                                ' positions 0-3, month 4-5, day 6-7, hour 8-9,
                                                ' minute 10-11 and second 12-13. Anything after the
                                                ' fourteenth character is ignored, including any
                                                ' zone offset. Shorter text makes Substring throw
                                                ' ArgumentOutOfRangeException. Non-digits make
                                                ' Convert.ToInt32 throw FormatException. An
                                                ' impossible month, day or hour makes the DateTime
                                                ' constructor throw. The result is marked as local
                                                ' time.
                                                objOutwardPermit.Outward.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(strSubmissionDateTime.Substring(0, 4)), Convert.ToInt32(strSubmissionDateTime.Substring(4, 2)), Convert.ToInt32(strSubmissionDateTime.Substring(6, 2)), Convert.ToInt32(strSubmissionDateTime.Substring(8, 2)), Convert.ToInt32(strSubmissionDateTime.Substring(10, 2)), Convert.ToInt32(strSubmissionDateTime.Substring(12, 2)), DateTimeKind.Local)
                                        End Select


                                        intCertificateOtherDetailRecCount = 0
                                    Next
                                ' The certificate part fills the single Outward.Certificate
                                ' object. A repeated scalar element overwrites the earlier value,
                                ' while CertificateDetails and CertificateDetailsOthers are
                                ' appended to.
                                Case "out:Certificate"

                                    ' Declared with an initializer inside the loop, so both
                                    ' counters start at zero for each Certificate element.
                                    Dim intCertificateDetailRecCount As Integer = 0
                                    Dim intCertificateDetailOtherRecCount As Integer = 0


                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes

                                        Select Case xmlNode4.Name
                                            ' The certificate's keys are written only here. A
                                            ' Certificate without an ApplicationProductType
                                            ' element leaves JobNumber, CRNumber and UserID as
                                            ' they were on the record.
                                            Case "cbc:ApplicationProductType"
                                                objOutwardPermit.Outward.Certificate.ApplicationProductType = xmlNode4.InnerText.Trim
                                                objOutwardPermit.Outward.Certificate.JobNumber = strJobNumber
                                                objOutwardPermit.Outward.Certificate.CRNumber = strCRNumber
                                                objOutwardPermit.Outward.Certificate.UserID = strUserID
                                            Case "cbc:EntryYear"
                                                ' Convert.ToInt32 on empty or non-numeric text
                                                ' throws FormatException, so an empty EntryYear
                                                ' element aborts parsing. Every Convert call in this
                                                ' method behaves the same way.
                                                objOutwardPermit.Outward.Certificate.EntryYear = Convert.ToInt32(xmlNode4.InnerText.Trim)
                                            Case "cbc:GSPDonorCountry"
                                                objOutwardPermit.Outward.Certificate.GSPDonorCountry = xmlNode4.InnerText.Trim
                                            Case "cac:CertificateDetail"
                                                ' At most two certificate details are kept; a third
                                                ' is ignored. SequenceNumber comes from the XML, not
                                                ' from the counter, so it can differ from the list
                                                ' position.
                                                If intCertificateDetailRecCount < 2 Then
                                                    ' Indexed by intCertificateDetailRecCount, which
                                                    ' starts at 0 for each Certificate element.
                                                    ' Item(counter) reaches the record just added only
                                                    ' when CertificateDetails held no records before
                                                    ' this Certificate element.
                                                    objOutwardPermit.Outward.Certificate.CertificateDetails.Add(New TradEPermit.UC.CertificateDetails)
                                                    objOutwardPermit.Outward.Certificate.CertificateDetails.Item(intCertificateDetailRecCount).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.Certificate.CertificateDetails.Item(intCertificateDetailRecCount).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.Certificate.CertificateDetails.Item(intCertificateDetailRecCount).UserID = strUserID
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Select Case xmlNode5.Name
                                                            ' A detail without a SequenceNumeric child keeps
                                                            ' whatever SequenceNumber a new CertificateDetails
                                                            ' starts with. The counter is not used as a
                                                            ' fallback.
                                                            Case "cbc:SequenceNumeric"
                                                                objOutwardPermit.Outward.Certificate.CertificateDetails.Item(intCertificateDetailRecCount).SequenceNumber = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                            Case "cbc:CertificateType"
                                                                objOutwardPermit.Outward.Certificate.CertificateDetails.Item(intCertificateDetailRecCount).CertificateType = xmlNode5.InnerText.Trim
                                                            Case "cbc:CopiesNumeric"
                                                                objOutwardPermit.Outward.Certificate.CertificateDetails.Item(intCertificateDetailRecCount).CopiesNumeric = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                        End Select
                                                    Next
                                                    intCertificateDetailRecCount += 1
                                                End If

                                            Case "cbc:PreferenceContentPercent"
                                                ' Read as Int32, so a fractional percentage such as
                                                ' 12.5 throws FormatException.
                                                objOutwardPermit.Outward.Certificate.PreferenceContentPercent = Convert.ToInt32(xmlNode4.InnerText.Trim)
                                            Case "cbc:CurrencyCode"
                                                objOutwardPermit.Outward.Certificate.CurrencyCode = xmlNode4.InnerText.Trim

                                            ' Additional details and transport details share one
                                            ' counter and one cap of five, and their sequence
                                            ' numbers run on across both kinds. Example: three ADD
                                            ' entries followed by three TRA entries give ADD 1-3
                                            ' and TRA 4-5, and the third TRA is dropped.
                                            Case "cbc:AdditionalCertificateDetails"
                                                If intCertificateDetailOtherRecCount < 5 Then
                                                    ' Count - 1 addresses the record appended on the
                                                    ' line above. This list therefore does not depend on
                                                    ' being empty on entry, unlike CertificateDetails.
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Add(New TradEPermit.UC.CertificateDetailsOthers)
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = intCertificateDetailOtherRecCount + 1
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNode4.InnerText.Trim
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "ADD"
                                                    intCertificateDetailOtherRecCount += 1
                                                End If

                                            Case "cbc:TransportDetails"
                                                If intCertificateDetailOtherRecCount < 5 Then
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Add(New TradEPermit.UC.CertificateDetailsOthers)
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = intCertificateDetailOtherRecCount + 1
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNode4.InnerText.Trim
                                                    objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Item(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "TRA"
                                                    intCertificateDetailOtherRecCount += 1
                                                End If


                                        End Select

                                    Next
                                    intCertificateDetailRecCount = 0
                                    intCertificateDetailOtherRecCount = 0
                                    ' Also zeroes the header's additional-information counter,
                                    ' which is shared with the out:Header Case.
                                    intCertificateOtherDetailRecCount = 0
                                ' The cargo part fills scalar fields on Outward.Cargo, where the
                                ' last value wins. It appends transport equipment to the
                                ' Outward-level CargoTransportEquipments list, not to the Cargo
                                ' object.
                                Case "out:Cargo"
                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                        Select Case xmlNode4.Name
                                            Case "cbc:CargoPackingType"
                                                objOutwardPermit.Outward.Cargo.CargoPackingType = xmlNode4.InnerText.Trim
                                            ' The release location's code and name are stored
                                            ' separately, and the name goes into
                                            ' ReleaseLocationNameAddress. A missing child leaves
                                            ' its field unchanged, and a repeated block overwrites
                                            ' both.
                                            Case "cac:ReleaseLocation"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cbc:LocationCode"
                                                            objOutwardPermit.Outward.Cargo.ReleaseLocationCode = xmlNode5.InnerText.Trim
                                                        Case "cbc:LocationName"
                                                            objOutwardPermit.Outward.Cargo.ReleaseLocationNameAddress = xmlNode5.InnerText.Trim
                                                    End Select
                                                Next
                                            ' Same handling as the release location, with its own
                                            ' pair of fields.
                                            Case "cac:ReceiptLocation"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cbc:LocationCode"
                                                            objOutwardPermit.Outward.Cargo.ReceiptLocationCode = xmlNode5.InnerText.Trim
                                                        Case "cbc:LocationName"
                                                            objOutwardPermit.Outward.Cargo.ReceiptLocationNameAddress = xmlNode5.InnerText.Trim
                                                    End Select
                                                Next
                                            ' Only LocationCode is read for the storage location.
                                            ' A LocationName child is ignored, unlike for the
                                            ' release and receipt locations.
                                            Case "cac:StorageLocation"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cbc:LocationCode"
                                                            objOutwardPermit.Outward.Cargo.StorageLocationCode = xmlNode5.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cac:TransportEquipment"
                                                ' Up to 99 equipment entries per Cargo element. The
                                                ' counter is the list index, so
                                                ' CargoTransportEquipments must be empty on entry.
                                                If intCargoTransportEquipmentRecCount < 99 Then
                                                    objOutwardPermit.Outward.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment)
                                                    objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).UserID = strUserID
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:SequenceNumeric"
                                                                ' SequenceNumber is taken from the XML, not from the
                                                                ' list position.
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).SequenceNumber = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                            Case "cbc:EquipmentID"
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).EquipmentID = xmlNode5.InnerText.Trim
                                                            ' Clears the three code fields. The next three
                                                            ' assignments set all of them again, so the stored
                                                            ' values depend only on the current SizeTypeCode
                                                            ' text.
                                                            Case "cbc:SizeTypeCode"
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).SizeTypeCode = String.Empty
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).SizeCode = String.Empty
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).TypeCode = String.Empty

                                                                ' SizeTypeCode is split by position: the first three
                                                                ' characters become TypeCode and the next up to five
                                                                ' become SizeCode. The full text is also kept in
                                                                ' SizeTypeCode. Example: "ABCDEFG" gives TypeCode
                                                                ' "ABC" and SizeCode "DEFG". Mid returns an empty
                                                                ' string when the text is shorter than the start
                                                                ' position.
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).TypeCode = Mid(xmlNode5.InnerText.Trim, 1, 3)
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).SizeCode = Mid(xmlNode5.InnerText.Trim, 4, 5)

                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).SizeTypeCode = xmlNode5.InnerText.Trim
                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                ' Weight is Int32, so a decimal weight in the reply
                                                                ' throws FormatException.
                                                                objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                            ' Several seals share one TransportEquipmentSealID
                                                            ' field. With two TransportEquipmentSeal children,
                                                            ' only the second SealID remains.
                                                            Case "cac:TransportEquipmentSeal"
                                                                For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                    Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                    Select Case xmlNode6.Name
                                                                        Case "cbc:SealID"
                                                                            objOutwardPermit.Outward.CargoTransportEquipments.Item(intCargoTransportEquipmentRecCount).TransportEquipmentSealID = xmlNode6.InnerText.Trim
                                                                    End Select
                                                                Next

                                                        End Select
                                                    Next
                                                    ' Advances once per accepted TransportEquipment,
                                                    ' whatever its children. The entry at index 98 is
                                                    ' the 99th and last one stored, and later ones are
                                                    ' skipped.
                                                    intCargoTransportEquipmentRecCount += 1
                                                End If


                                            Case "cbc:BlanketStartDate"
                                                Dim strSubmissionDateTime As String = xmlNode4.InnerText.Trim
                                                ' Only the first eight characters are read, as year,
                                                ' month and day. The result has a zero time of day
                                                ' and DateTimeKind.Unspecified, unlike the
                                                ' submission date-time, which is marked Local.
                                                objOutwardPermit.Outward.Cargo.ExhibitionTemporaryImportPeriodStart = New DateTime(Convert.ToInt32(strSubmissionDateTime.Substring(0, 4)), Convert.ToInt32(strSubmissionDateTime.Substring(4, 2)), Convert.ToInt32(strSubmissionDateTime.Substring(6, 2)))
                                        End Select
                                    Next
                                    intCargoTransportEquipmentRecCount = 0


                                ' Inward and outward transports are appended to Outward.Transports
                                ' in the order they appear in the reply.
                                Case "out:Transport"
                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                        Select Case xmlNode4.Name
                                            ' Inward and outward transports share one counter and
                                            ' one list, kept in document order and told apart by
                                            ' Direction "IN" or "OU". The counter is the list
                                            ' index, so Transports must be empty when the method
                                            ' begins.
                                            Case "cac:InwardTransport"
                                                objOutwardPermit.Outward.Transports.Add(New TradEPermit.UC.Transport)
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).JobNumber = strJobNumber
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).CRNumber = strCRNumber
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).UserID = strUserID
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).Direction = "IN"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:TransportMeans"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    ' Inside TransportMode, ModeCode is stored in
                                                                    ' TransportModeCode, ConveyanceReferenceNumber in
                                                                    ' TransportID and TransportIdentifier in VesselName.
                                                                    ' The field names differ from the element names.
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Dim xmlNodeList7 As System.Xml.XmlNodeList = xmlNode7.ChildNodes
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:ModeCode"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TransportModeCode = xmlNode7.InnerText.Trim
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TransportID = xmlNode7.InnerText.Trim
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).VesselName = xmlNode7.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        ' MAWBOUCROBLNumber is read as a sibling of
                                                                        ' TransportMode inside TransportMeans, not from
                                                                        ' inside TransportMode.
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).MAWBOUCROBLNumber = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cbc:ArrivalDate"
                                                            Dim strArrivalDatetime As String = xmlNode5.InnerText.Trim
                                                            ' Date only, from yyyyMMdd in the first eight
                                                            ' characters; the rest is ignored and the Kind is
                                                            ' Unspecified.
                                                            objOutwardPermit.Outward.Transports.Item(intTransportRecCount).ArrivalDate = New DateTime(Convert.ToInt32(strArrivalDatetime.Substring(0, 4)), Convert.ToInt32(strArrivalDatetime.Substring(4, 2)), Convert.ToInt32(strArrivalDatetime.Substring(6, 2)))
                                                        Case "cbc:LoadingPort"
                                                            objOutwardPermit.Outward.Transports.Item(intTransportRecCount).LoadingPort = xmlNode5.InnerText.Trim
                                                    End Select
                                                Next
                                                ' Advances after each inward transport, so the next
                                                ' transport of either direction uses the next list
                                                ' index.
                                                intTransportRecCount += 1
                                            ' Built the same way as the inward transport and
                                            ' tagged "OU". Its TransportMeans handling is
                                            ' identical, but it reads a different set of sibling
                                            ' elements.
                                            Case "cac:OutwardTransport"
                                                objOutwardPermit.Outward.Transports.Add(New TradEPermit.UC.Transport)
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).JobNumber = strJobNumber
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).CRNumber = strCRNumber
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).UserID = strUserID
                                                objOutwardPermit.Outward.Transports.Item(intTransportRecCount).Direction = "OU"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:TransportMeans"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Dim xmlNodeList7 As System.Xml.XmlNodeList = xmlNode7.ChildNodes
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:ModeCode"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TransportModeCode = xmlNode7.InnerText.Trim
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TransportID = xmlNode7.InnerText.Trim
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).VesselName = xmlNode7.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).MAWBOUCROBLNumber = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                        ' Only the outward transport reads vessel details,
                                                        ' departure date, discharge port and final
                                                        ' destination. The inward one reads arrival date and
                                                        ' loading port instead.
                                                        Case "cac:AdditionalVesselInformation"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:VesselType"
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).VesselType = xmlNode6.InnerText.Trim
                                                                    Case "cbc:NetRegisterTonnage"
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).NetRegisterTonnage = Convert.ToDouble(xmlNode6.InnerText.Trim)
                                                                    Case "cbc:VesselNationality"
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).VesselNationality = xmlNode6.InnerText.Trim

                                                                    ' A TowingVessel ModeCode writes the same
                                                                    ' TransportModeCode field as the ModeCode under
                                                                    ' TransportMode. Whichever of the two appears later
                                                                    ' in the reply wins.
                                                                    Case "cac:TowingVessel"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:ModeCode"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TransportModeCode = xmlNode7.InnerText.Trim
                                                                                Case "cbc:VesselID"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TowingVesselID = xmlNode7.InnerText.Trim
                                                                                Case "cbc:VesselName"
                                                                                    objOutwardPermit.Outward.Transports.Item(intTransportRecCount).TowingVesselName = xmlNode7.InnerText.Trim

                                                                            End Select
                                                                        Next


                                                                    Case "cbc:LoadingNextPort"
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).LoadingNextPort = xmlNode6.InnerText.Trim
                                                                    Case "cbc:LoadingFinalPort"
                                                                        objOutwardPermit.Outward.Transports.Item(intTransportRecCount).LoadingFinalPort = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next

                                                        ' Parsed like ArrivalDate on the inward transport:
                                                        ' date only, from the first eight characters.
                                                        ' Shorter text throws and stops the parse.
                                                        Case "cbc:DepartureDate"
                                                            Dim strDepartureDatetime As String = xmlNode5.InnerText.Trim
                                                            objOutwardPermit.Outward.Transports.Item(intTransportRecCount).DepartureDate = New DateTime(Convert.ToInt32(strDepartureDatetime.Substring(0, 4)), Convert.ToInt32(strDepartureDatetime.Substring(4, 2)), Convert.ToInt32(strDepartureDatetime.Substring(6, 2)))
                                                        Case "cbc:DischargePort"
                                                            objOutwardPermit.Outward.Transports.Item(intTransportRecCount).DischargePort = xmlNode5.InnerText.Trim
                                                        Case "cbc:FinalDestinationCountry"
                                                            objOutwardPermit.Outward.Transports.Item(intTransportRecCount).FinalDestinationCountry = xmlNode5.InnerText.Trim
                                                    End Select
                                                Next
                                                intTransportRecCount += 1
                                        End Select
                                    Next
                                    intTransportRecCount = 0

                                Case "out:Party"
                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                        Select Case xmlNode4.Name
                                            ' Each party element adds a new Party to Parties in
                                            ' document order, tagged with a two-letter Type: DT
                                            ' declarant, AE declaring agent, FW freight forwarder,
                                            ' CG inward carrier agent, IM importer, CA outward
                                            ' carrier agent, EX exporter, CN consignee, UC end
                                            ' user, MF manufacturer. A repeated element gives a
                                            ' second party of the same Type; nothing merges them.
                                            Case "cac:DeclarantParty"
                                                ' A fresh party per element. Keys and Type are set
                                                ' before any child is read, so they are present even
                                                ' if no child matches.
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "DT"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        ' PersonInformation supplies CodeValue as ICNumber
                                                        ' and the declarant's name. No PartyIdentification
                                                        ' or PartyName is read for the declarant.
                                                        Case "cac:PersonInformation"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:CodeValue"
                                                                        objParty.ICNumber = xmlNode6.InnerText.Trim
                                                                    Case "cbc:Name"
                                                                        ' Name1 takes the first Name whose trimmed text is
                                                                        ' non-empty. An empty Name leaves the slot open for
                                                                        ' the next one, and later names are ignored. The
                                                                        ' declarant's name is stored untruncated.
                                                                        If Len(objParty.Name1) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 0 Then
                                                                                objParty.Name1 = xmlNode6.InnerText.Trim
                                                                            Else
                                                                                objParty.Name1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        ' A repeated Telephone overwrites the earlier
                                                        ' number.
                                                        Case "cbc:Telephone"
                                                            objParty.TelephoneNumber = xmlNode5.InnerText.Trim

                                                    End Select
                                                Next
                                                ' The party is added after its children are read. A
                                                ' party element with none of the expected children
                                                ' is still stored, with its keys and Type only.
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' The declaring agent reads PartyIdentification/ID
                                            ' into PartyCRNumber and up to two names through
                                            ' PartyName. No address or telephone is read for this
                                            ' party.
                                            Case "cac:DeclaringAgentParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "AE"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        ' Several ID children overwrite one another, so the
                                                        ' last ID wins.
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' Name slots here hold 50 characters. A first name
                                                                            ' longer than 50 is cut to its first 50 characters
                                                                            ' in PartyName1, and the rest is not carried into
                                                                            ' PartyName2. PartyName2 is filled from the next
                                                                            ' Name element, and names after the second are
                                                                            ' dropped.
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' Same identification and two 50-character name slots
                                            ' as the declaring agent. No address is read.
                                            Case "cac:FreightForwarderParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "FW"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' Same identification and 50-character name handling
                                            ' as the declaring agent.
                                            Case "cac:InwardCarrierAgentParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CG"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' The importer reads identification and up to three
                                            ' names in 35-character slots. No address is read.
                                            Case "cac:ImporterParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "IM"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                ' String.Equals and Select Case under Option Compare
                                                                ' Binary both compare the whole name ordinally, so
                                                                ' this test behaves like the Select Case used by the
                                                                ' other parties.
                                                                If xmlNode6.Name.Equals("cbc:ID") Then
                                                                    objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' The importer uses 35-character name slots and has
                                                                            ' a third slot, PartyName3, for a third Name
                                                                            ' element.
                                                                            If Len(xmlNode6.InnerText.Trim) > 35 Then
                                                                                ' Example: a 40-character first name keeps
                                                                                ' characters 1 to 35 in PartyName1.
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 36, 35)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName3 = Mid(xmlNode6.InnerText.Trim, 71, 35)
                                                                            Else
                                                                                objParty.PartyName3 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' The outward carrier agent reads identification and
                                            ' two 50-character name slots, like the declaring
                                            ' agent. No address is read.
                                            Case "cac:OutwardCarrierAgentParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CA"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                If xmlNode6.Name.Equals("cbc:ID") Then
                                                                    objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' For the exporter, identification and names sit one
                                            ' level deeper, inside PartyDetail, and names use
                                            ' 35-character slots. Address fields come from a
                                            ' sibling AddressLine block.
                                            Case "cac:ExporterParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "EX"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Dim xmlNodeList7 As System.Xml.XmlNodeList = xmlNode7.ChildNodes
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' Names are read from the PartyName inside
                                                                    ' PartyDetail. A PartyName placed directly under the
                                                                    ' exporter element matches no Case and is ignored.
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Dim xmlNodeList7 As System.Xml.XmlNodeList = xmlNode7.ChildNodes
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:Name"
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(xmlNode7.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName1 = Mid(xmlNode7.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objParty.PartyName1 = xmlNode7.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                        If Len(xmlNode7.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName2 = Mid(xmlNode7.InnerText.Trim, 36, 35)
                                                                                        Else
                                                                                            objParty.PartyName2 = xmlNode7.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Line"
                                                                        ' Address lines fill PartyAddress1 and then
                                                                        ' PartyAddress2; a third line is dropped. City,
                                                                        ' subentity, postal zone and country keep the last
                                                                        ' value seen.
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNode6.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNode6.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNode6.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next


                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            Case "cac:ConsigneeParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                ' Only names and address lines are read for the
                                                ' consignee; no identification is taken.
                                                objParty.Type = "CN"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 36, 35)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNode6.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNode6.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNode6.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' The end user reads names in 50-character slots and
                                            ' an address, but no identification.
                                            Case "cac:EndUserParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "UC"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyName"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNode6.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNode6.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNode6.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNode6.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                            ' Same layout as the exporter: identification and
                                            ' 35-character names inside PartyDetail, and the
                                            ' address from AddressLine.
                                            Case "cac:ManufacturerParty"
                                                objParty = New TradEPermit.UC.Party
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "MF"
                                                For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                    Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                    Select Case xmlNode5.Name
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Dim xmlNodeList7 As System.Xml.XmlNodeList = xmlNode7.ChildNodes
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = xmlNode6.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNode7 As Xml.XmlNode In xmlNodeList6
                                                                            Dim xmlNodeList7 As System.Xml.XmlNodeList = xmlNode7.ChildNodes
                                                                            Select Case xmlNode7.Name
                                                                                Case "cbc:Name"
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(xmlNode7.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName1 = Mid(xmlNode7.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objParty.PartyName1 = xmlNode7.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                        If Len(xmlNode7.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName2 = Mid(xmlNode7.InnerText.Trim, 36, 35)
                                                                                        Else
                                                                                            objParty.PartyName2 = xmlNode7.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                Select Case xmlNode6.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNode6.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNode6.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNode6.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNode6.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNode6.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objOutwardPermit.Outward.Parties.Add(objParty)
                                        End Select
                                    Next
                                ' At most five licences are kept, numbered 1 to 5 in document
                                ' order. The counter keeps rising past five and is never reset in
                                ' this method, so it counts across the whole reply. IDNumber takes
                                ' the InnerText of the Licence element itself, which joins the
                                ' text of all its descendants.
                                Case "cac:Licence"
                                    If intLicenceRecCount < 5 Then
                                        ' Appended and addressed through Count - 1, so records
                                        ' already in Licences do not shift the index.
                                        objOutwardPermit.Outward.Licences.Add(New TradEPermit.UC.Licence)
                                        objOutwardPermit.Outward.Licences.Item(objOutwardPermit.Outward.Licences.Count - 1).JobNumber = strJobNumber
                                        objOutwardPermit.Outward.Licences.Item(objOutwardPermit.Outward.Licences.Count - 1).CRNumber = strCRNumber
                                        objOutwardPermit.Outward.Licences.Item(objOutwardPermit.Outward.Licences.Count - 1).UserID = strUserID
                                        objOutwardPermit.Outward.Licences.Item(objOutwardPermit.Outward.Licences.Count - 1).IDNumber = xmlNode3.InnerText.Trim
                                        objOutwardPermit.Outward.Licences.Item(objOutwardPermit.Outward.Licences.Count - 1).SequenceNumber = intLicenceRecCount + 1
                                    End If
                                    intLicenceRecCount += 1
                                Case "cac:SupportingDocumentReference"
                                    ' Shares its counter with header remarks. Up to 10 references
                                    ' are kept, each numbered counter + 1. The counter is zeroed
                                    ' at the end of every header Remarks block but not at the end
                                    ' of top-level nodes, so numbering otherwise runs on across
                                    ' the reply.
                                    If intHeaderRemarkRecCount < 10 Then
                                        ' The reference is built in a local object and appended
                                        ' only after its children are read, so no index into
                                        ' SupportingDocRefs is needed.
                                        Dim objSupportingDocRef As TradEPermit.UC.SupportingDocRef
                                        objSupportingDocRef = New TradEPermit.UC.SupportingDocRef
                                        objSupportingDocRef.JobNumber = strJobNumber
                                        objSupportingDocRef.CRNumber = strCRNumber
                                        objSupportingDocRef.UserID = strUserID
                                        ' The number is fixed before the children are read. A
                                        ' reference with neither DocumentID nor Filename is still
                                        ' stored and still uses up a number.
                                        objSupportingDocRef.SequenceNumber = intHeaderRemarkRecCount + 1
                                        For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                            Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                            Select Case xmlNode4.Name
                                                ' A repeated DocumentID or Filename overwrites the
                                                ' earlier one within the same reference.
                                                Case "cbc:DocumentID"
                                                    objSupportingDocRef.DocumentID = xmlNode4.InnerText.Trim
                                                Case "cbc:Filename"
                                                    objSupportingDocRef.FileName = xmlNode4.InnerText.Trim
                                            End Select
                                        Next
                                        objOutwardPermit.Outward.SupportingDocRefs.Add(objSupportingDocRef)
                                        intHeaderRemarkRecCount += 1
                                    End If
                                Case "out:Item"
                                    ' The item index is intItemRecCount, which advances only
                                    ' inside the cap check below. This relies on Items being empty
                                    ' on entry.
                                    objOutwardPermit.Outward.Items.Add(New TradEPermit.UC.Item)
                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).JobNumber = strJobNumber
                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).CRNumber = strCRNumber
                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).UserID = strUserID

                                    ' Only the first 50 items have their child elements read.
                                    If intItemRecCount < 50 Then

                                        For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                            Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                            Select Case xmlNode4.Name

                                                ' The item's own SequenceNumber comes from the
                                                ' reply. An item without ItemSequenceNumeric keeps
                                                ' whatever a new Item starts with.
                                                Case "cbc:ItemSequenceNumeric"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).SequenceNumber = Convert.ToInt32(xmlNode4.InnerText.Trim)
                                                Case "cbc:ItemHarmonizedSystemCode"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).HSCode = xmlNode4.InnerText.Trim
                                                Case "cbc:GoodsDescription"
                                                    ' Each GoodsDescription element adds one description
                                                    ' record of type GDS, numbered 1, 2, and so on
                                                    ' within the item. Its text is cut into 50-character
                                                    ' slices across Description1 to Description11, where
                                                    ' slot n holds characters 50(n-1)+1 to 50n. Text
                                                    ' past character 550 is dropped. Example: a
                                                    ' 120-character text gives Description1 = characters
                                                    ' 1-50, Description2 = 51-100 and Description3 =
                                                    ' 101-120, leaving Description4 onward empty.
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription)
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).DescriptionType = "GDS"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).UserID = strUserID
                                                    ' ItemNumber is the item's position plus one, not
                                                    ' the ItemSequenceNumeric from the XML. The same
                                                    ' applies to every child record of an item.
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).ItemNumber = intItemRecCount + 1

                                                    ' Len returns 0 for Nothing as well as for an empty
                                                    ' string. On a newly added description this check
                                                    ' therefore passes whichever of the two the field
                                                    ' starts with.
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description1) <= 0 Then
                                                        ' SequenceNumber is written again before each slot
                                                        ' with the same value. The record is numbered
                                                        ' whichever slots end up filled.
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 50 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description1 = Mid(xmlNode4.InnerText.Trim, 1, 50)
                                                        Else
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description1 = xmlNode4.InnerText.Trim
                                                        End If
                                                    End If
                                                    ' The eleven slot checks are separate If blocks, not
                                                    ' ElseIf. One GoodsDescription is therefore spread
                                                    ' across all its slots in a single pass.
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description2) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 51 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description2 = Mid(xmlNode4.InnerText.Trim, 51, 50)
                                                        End If

                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description3) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 101 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description3 = Mid(xmlNode4.InnerText.Trim, 101, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description4) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 151 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description4 = Mid(xmlNode4.InnerText.Trim, 151, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description5) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 201 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description5 = Mid(xmlNode4.InnerText.Trim, 201, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description6) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 251 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description6 = Mid(xmlNode4.InnerText.Trim, 251, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description7) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 301 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description7 = Mid(xmlNode4.InnerText.Trim, 301, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description8) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 351 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description8 = Mid(xmlNode4.InnerText.Trim, 351, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description9) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 401 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description9 = Mid(xmlNode4.InnerText.Trim, 401, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description10) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 451 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description10 = Mid(xmlNode4.InnerText.Trim, 451, 50)
                                                        End If
                                                    End If
                                                    If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description11) <= 0 Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).SequenceNumber = intItemDescriptionRecCount + 1
                                                        If Len(xmlNode4.InnerText.Trim) > 501 Then
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemDescriptions.Item(intItemDescriptionRecCount).Description11 = Mid(xmlNode4.InnerText.Trim, 501, 50)
                                                        End If
                                                    End If
                                                    ' Zeroed when the item ends, so description
                                                    ' numbering restarts at 1 for each item.
                                                    intItemDescriptionRecCount += 1


                                                ' ItemQuantity children are read independently. A
                                                ' missing one leaves the matching item field as it
                                                ' was.
                                                Case "cac:ItemQuantity"
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                                ' Attributes.Item(0) is the first attribute. The
                                                                ' unit is stored only when unitCode is that first
                                                                ' attribute; an element with no attributes keeps
                                                                ' no unit. Every quantity-with-unit below and in
                                                                ' the summary uses this pattern.
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:TotalDutiableQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).TotalDutiableQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).TotalDutiableUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:DutiableQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).DutiableQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).DutiableUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            ' AlcoholPercent is stored as a Double with no unit.
                                                            Case "cbc:AlcoholPercent"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).AlcoholPercentQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                        End Select


                                                    Next

                                                Case "cbc:OriginCountry"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).CountryOrigin = xmlNode4.InnerText.Trim
                                                    'ItemCIFFOBValue
                                                Case "cac:TransactionValue"
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        If xmlNode5.Name = "cbc:ItemCIFFOBValue" Then
                                                            ' Only ItemCIFFOBValue is read from
                                                            ' TransactionValue; other children are ignored.
                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).CIFFOBAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                        End If
                                                    Next
                                                Case "cac:CASCProduct"
                                                    ' Up to five CASC products per item, indexed by a
                                                    ' counter that is zeroed when the item ends.
                                                    ' ItemNumber is the item's position plus one, and
                                                    ' SequenceNumber is the product's position plus one.
                                                    If intItemCASCProductRecCount < 5 Then
                                                        ' Item(counter) reaches the product just added only
                                                        ' if the item's ItemCASCProducts list was empty
                                                        ' before its first CASCProduct.
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct)
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).JobNumber = strJobNumber
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).CRNumber = strCRNumber
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).UserID = strUserID
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemNumber = intItemRecCount + 1
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).SequenceNumber = intItemCASCProductRecCount + 1
                                                        For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                            Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                            Select Case xmlNode5.Name
                                                                ' Must come before any AdditionalCASCIdentification
                                                                ' in the same product, because each identification
                                                                ' copies this code when it is created.
                                                                Case "cbc:CASCProductCode"
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).CASCProductCode = xmlNode5.InnerText.Trim
                                                                Case "cbc:CASCProductQuantity"
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).CASCProductQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                                    If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).CASCProductUOM = xmlNode5.Attributes.Item(0).Value
                                                                    End If

                                                                Case "cac:AdditionalCASCIdentification"
                                                                    ' At most five identifications per product. The
                                                                    ' counter is also the list index and is zeroed after
                                                                    ' the product.
                                                                    If intItemCASCProductAdditionalRecCount < 5 Then
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional)
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).JobNumber = strJobNumber
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).CRNumber = strCRNumber
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).UserID = strUserID
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).ItemNumber = intItemRecCount + 1
                                                                        ' The identification's SequenceNumber is its parent
                                                                        ' product's number. AdditionalSequenceNumber on the
                                                                        ' next line tells the identifications of one product
                                                                        ' apart.
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).SequenceNumber = intItemCASCProductRecCount + 1
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).AdditionalSequenceNumber = intItemCASCProductAdditionalRecCount + 1
                                                                        ' Copies the parent's code with Trim. If the
                                                                        ' parent's CASCProductCode is still Nothing when an
                                                                        ' identification is read, Trim throws
                                                                        ' NullReferenceException and the parse stops.
                                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).CASCProductCode = objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).CASCProductCode.Trim
                                                                        For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                            Dim xmlNodeList6 As System.Xml.XmlNodeList = xmlNode6.ChildNodes
                                                                            Select Case xmlNode6.Name
                                                                                Case "cbc:CASCCodeOne"
                                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).CASCCodeOne = xmlNode6.InnerText.Trim
                                                                                Case "cbc:CASCCodeTwo"
                                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).CASCCodeTwo = xmlNode6.InnerText.Trim
                                                                                Case "cbc:CASCCodeThree"
                                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount).CASCCodeThree = xmlNode6.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                        intItemCASCProductAdditionalRecCount += 1
                                                                    End If
                                                                ' Writes into the identification added most recently
                                                                ' in this product, found at counter - 1. An
                                                                ' EndUseDescription therefore needs at least one
                                                                ' AdditionalCASCIdentification before it in the same
                                                                ' product. Only the first non-empty EndUseLine is
                                                                ' kept, in EndUseDescription1.
                                                                Case "cac:EndUseDescription"
                                                                    For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                        If xmlNode6.Name.Equals("cbc:EndUseLine") Then
                                                                            If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount - 1).EndUseDescription1) <= 0 Then
                                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCASCProducts.Item(intItemCASCProductRecCount).ItemCASCProductAdditionals.Item(intItemCASCProductAdditionalRecCount - 1).EndUseDescription1 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                    Next

                                                            End Select
                                                        Next
                                                        intItemCASCProductRecCount += 1
                                                        ' Additional identifications number from 1 again
                                                        ' under the next CASC product.
                                                        intItemCASCProductAdditionalRecCount = 0
                                                    End If
                                                Case "cbc:BrandName"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).BrandName = xmlNode4.InnerText.Trim
                                                Case "cbc:ModelDescription"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ModelDescription = xmlNode4.InnerText.Trim
                                                Case "cbc:DangerousGoodsIndicator"
                                                    ' Only the exact lowercase text "true" sets the flag
                                                    ' to "Y". "True", "1" or "false" leave
                                                    ' DangerousGoodsIndicator unchanged, so a value
                                                    ' already on the record is not cleared.
                                                    If xmlNode4.InnerText.Trim = "true" Then
                                                        objOutwardPermit.Outward.Items.Item(intItemRecCount).DangerousGoodsIndicator = "Y"
                                                    End If

                                                Case "cac:PackingDescription"
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:OuterPackQuantity"
                                                                ' Pack quantities are Int32, so a fractional count
                                                                ' throws FormatException. Units follow the
                                                                ' first-attribute rule described above.
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).OuterPackQuantity = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).OuterPackUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:InPackQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).InPackQuantity = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).InPackUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:InnerPackQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).InnerPackQuantity = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).InnerPackUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:InmostPackQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).InmostPackQuantity = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).InmostPackUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                        End Select
                                                    Next
                                                Case "cac:ShippingMarksInformation"
                                                    ' ShippingMarksInformation blocks are read while the
                                                    ' item has fewer than 31 marks. The counter counts
                                                    ' each mark and is zeroed when the item ends.
                                                    If intItemMarksRecCount < 31 Then
                                                        For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                            Select Case xmlNode5.Name
                                                                Case "cbc:ShippingMarks"
                                                                    ' Each ShippingMarks element becomes its own record,
                                                                    ' numbered within the item and tagged with the
                                                                    ' item's position plus one.
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers)
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers(intItemMarksRecCount).JobNumber = strJobNumber
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers(intItemMarksRecCount).CRNumber = strCRNumber
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers(intItemMarksRecCount).UserID = strUserID
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers(intItemMarksRecCount).ItemNumber = intItemRecCount + 1
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers(intItemMarksRecCount).SequenceNumber = intItemMarksRecCount + 1
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemMarksAndNumbers(intItemMarksRecCount).MarksAndNumbers = xmlNode5.InnerText.Trim
                                                                    intItemMarksRecCount += 1
                                                            End Select
                                                        Next
                                                    End If


                                                ' Lot numbers and marking are scalar fields on the
                                                ' item, so a repeated child overwrites the earlier
                                                ' value.
                                                Case "cac:LotIdentification"
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:CurrentLotNumber"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).CurrentLotNumber = xmlNode5.InnerText.Trim
                                                            Case "cbc:PreviousLotNumber"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).PreviousLotNumber = xmlNode5.InnerText.Trim
                                                            Case "cbc:Marking"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).Marking = xmlNode5.InnerText.Trim
                                                        End Select
                                                    Next

                                                ' The inward and outward house bill numbers are
                                                ' separate fields on the item.
                                                Case "cbc:InHAWBHUCRHBLNumber"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).InHAWBHUCRHBLNumber = xmlNode4.InnerText.Trim
                                                Case "cbc:OutHAWBHUCRHBLNumber"
                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).OutHAWBHUCRHBLNumber = xmlNode4.InnerText.Trim

                                                ' ItemCertificate data goes into the item's single
                                                ' ItemCertificate object. A later ItemCertificate in
                                                ' the same item overwrites its scalar fields, while
                                                ' its descriptions are appended.
                                                Case "cac:ItemCertificate"
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:ItemCertificateQuantity"
                                                                ' Writes into the item's existing ItemCertificate;
                                                                ' no instance is created here, so a new Item must
                                                                ' already carry one.
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemCertificateQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemCertificateUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:ItemValue"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemValue = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                            Case "cac:ItemCertificateDescription"
                                                                ' Up to ten certificate descriptions of type CDS are
                                                                ' kept per ItemCertificate. Each takes up to five
                                                                ' Line children, filling the first empty slot; a
                                                                ' sixth line is dropped. Trim is called on the
                                                                ' Description fields, so they must not be Nothing on
                                                                ' a newly created ItemCertificateDescription.
                                                                If intItemCertificateDescriptionRecCount < 10 Then
                                                                    ' Item(counter) reaches the description just added
                                                                    ' only while this ItemCertificate's description list
                                                                    ' started empty.
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Add(New TradEPermit.UC.ItemCertificateDescription)
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).JobNumber = strJobNumber
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).CRNumber = strCRNumber
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).UserID = strUserID
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).DescriptionType = "CDS"
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).SequenceNumber = intItemCertificateDescriptionRecCount + 1
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).ItemNumber = intItemRecCount + 1
                                                                    For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                        ' Children other than cbc:Line are ignored.
                                                                        If xmlNode6.Name.Equals("cbc:Line") Then
                                                                            ' Unlike the goods descriptions, a slot counts as
                                                                            ' empty here after Trim, so a slot holding only
                                                                            ' spaces is filled by the next line.
                                                                            If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description1.Trim) = 0 Then
                                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description1 = xmlNode6.InnerText.Trim
                                                                            ElseIf Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description2.Trim) = 0 Then
                                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description2 = xmlNode6.InnerText.Trim
                                                                            ElseIf Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description3.Trim) = 0 Then
                                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description3 = xmlNode6.InnerText.Trim
                                                                            ElseIf Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description4.Trim) = 0 Then
                                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description4 = xmlNode6.InnerText.Trim
                                                                            ElseIf Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description5.Trim) = 0 Then
                                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemDescriptions.Item(intItemCertificateDescriptionRecCount).Description5 = xmlNode6.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    intItemCertificateDescriptionRecCount += 1
                                                                End If
                                                            Case "cbc:ManufacturerCostDate"
                                                                Dim strManufacturerCostDate As String = xmlNode5.InnerText.Trim
                                                                ' Date only, from yyyyMMdd in the first eight
                                                                ' characters, with DateTimeKind.Unspecified. Shorter
                                                                ' text throws.
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ManufacturingCostDate = New DateTime(Convert.ToInt32(strManufacturerCostDate.Substring(0, 4)), Convert.ToInt32(strManufacturerCostDate.Substring(4, 2)), Convert.ToInt32(strManufacturerCostDate.Substring(6, 2)))
                                                            Case "cbc:TextileCategoryCode"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.TextileCategoryCode = xmlNode5.InnerText.Trim
                                                            Case "cbc:TextileQuotaQuantity"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.TextileQuotaQuantity = Convert.ToDouble(xmlNode5.InnerText.Trim)
                                                                If xmlNode5.Attributes.Count > 0 AndAlso xmlNode5.Attributes.Item(0).Name = "unitCode" Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.TextileQuotaUOM = xmlNode5.Attributes.Item(0).Value
                                                                End If
                                                            Case "cbc:ItemInvoiceNumber"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemInvoiceNumber = xmlNode5.InnerText.Trim
                                                            ' Same yyyyMMdd, date-only parse as
                                                            ' ManufacturerCostDate. The local variable name is
                                                            ' reused in this Case's own scope.
                                                            Case "cbc:ItemInvoiceDate"
                                                                Dim strManufacturerCostDate As String = xmlNode5.InnerText.Trim
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ItemInvoiceDate = New DateTime(Convert.ToInt32(strManufacturerCostDate.Substring(0, 4)), Convert.ToInt32(strManufacturerCostDate.Substring(4, 2)), Convert.ToInt32(strManufacturerCostDate.Substring(6, 2)))
                                                            Case "cbc:OriginCriterion"
                                                                ' Up to three origin criteria fill the first empty
                                                                ' slot; a fourth is dropped.
                                                                If Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.OriginCriterion1) = 0 Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.OriginCriterion1 = xmlNode5.InnerText.Trim
                                                                ElseIf Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.OriginCriterion2) = 0 Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.OriginCriterion2 = xmlNode5.InnerText.Trim
                                                                ElseIf Len(objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.OriginCriterion3) = 0 Then
                                                                    objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.OriginCriterion3 = xmlNode5.InnerText.Trim
                                                                End If
                                                            ' The certificate's HS code is kept apart from the
                                                            ' item's own HSCode, which comes from
                                                            ' ItemHarmonizedSystemCode.
                                                            Case "cbc:HarmonizedSystemCode"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.CertificateHSCode = xmlNode5.InnerText.Trim
                                                            Case "cbc:ContentPercent"
                                                                ' Int32, so a fractional content percentage throws
                                                                ' FormatException.
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).ItemCertificate.ContentPercent = Convert.ToInt32(xmlNode5.InnerText.Trim)
                                                        End Select
                                                    Next
                                                    ' Zeroed after each ItemCertificate, so a second
                                                    ' ItemCertificate in the same item numbers its
                                                    ' descriptions from 1.
                                                    intItemCertificateDescriptionRecCount = 0


                                                ' Tariff values are scalar item fields, so a
                                                ' repeated element overwrites. Rates and amounts are
                                                ' Double, except the tax percentage.
                                                Case "cac:Tariff"
                                                    For Each xmlNode5 As Xml.XmlNode In xmlNodeList4
                                                        Dim xmlNodeList5 As System.Xml.XmlNodeList = xmlNode5.ChildNodes
                                                        Select Case xmlNode5.Name
                                                            Case "cbc:PerferentialCode"
                                                                objOutwardPermit.Outward.Items.Item(intItemRecCount).PreferentialCode = xmlNode5.InnerText.Trim
                                                            Case "cac:GoodsAndServicesTax"
                                                                For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                    Select Case xmlNode6.Name
                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                            ' The rate is read as Int32 while the tax amount is
                                                                            ' Double, so a fractional rate throws
                                                                            ' FormatException.
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).GoodsServicesTaxPercent = Convert.ToInt32(xmlNode6.InnerText.Trim)
                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).GoodsServicesTaxAmount = Convert.ToDouble(xmlNode6.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                            ' Excise duty and customs duty use the same three
                                                            ' child names. The enclosing element decides which
                                                            ' item fields receive them. The rate unit is plain
                                                            ' element text, not a unitCode attribute.
                                                            Case "cac:ExciseDuty"
                                                                For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                    Select Case xmlNode6.Name
                                                                        Case "cbc:DutyRate"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ExciseDutyRateValue = Convert.ToDouble(xmlNode6.InnerText.Trim)
                                                                        Case "cbc:DutyRateUnit"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ExciseDutyRateUOM = xmlNode6.InnerText.Trim
                                                                        Case "cbc:DutyAmount"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).ExciseDutyRateAmount = Convert.ToDouble(xmlNode6.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                            Case "cac:CustomsDuty"
                                                                For Each xmlNode6 As Xml.XmlNode In xmlNodeList5
                                                                    Select Case xmlNode6.Name
                                                                        Case "cbc:DutyRate"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).CustomsDutyRateValue = Convert.ToDouble(xmlNode6.InnerText.Trim)
                                                                        Case "cbc:DutyRateUnit"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).CustomsDutyRateUOM = xmlNode6.InnerText.Trim
                                                                        Case "cbc:DutyAmount"
                                                                            objOutwardPermit.Outward.Items.Item(intItemRecCount).CustomsDutyRateAmount = Convert.ToDouble(xmlNode6.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                            End Select

                                        Next
                                        ' These per-item counters are zeroed, and the item index
                                        ' advanced, only for items within the 50 cap.
                                        intItemDescriptionRecCount = 0
                                        intItemMarksRecCount = 0
                                        intItemCASCProductRecCount = 0
                                        intItemCASCProductAdditionalRecCount = 0
                                        intItemRecCount += 1
                                    End If
                                ' Summary values are scalar fields on Outward.Summary, so a
                                ' repeated element overwrites the earlier value.
                                Case "out:Summary"
                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Dim xmlNodeList4 As System.Xml.XmlNodeList = xmlNode4.ChildNodes
                                        Select Case xmlNode4.Name
                                            Case "cbc:NumberOfItems"
                                                ' Summary values are stored as reported. Nothing
                                                ' here compares NumberOfItems with the items read or
                                                ' with the 50-item cap.
                                                objOutwardPermit.Outward.Summary.NumberOfItems = Convert.ToInt32(xmlNode4.InnerText.Trim)
                                            Case "cbc:TotalCIFFOBValue"
                                                objOutwardPermit.Outward.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
                                            ' The outer-pack total is read as a Double, while the
                                            ' per-item pack quantities are Int32.
                                            Case "cbc:TotalOuterPack"
                                                objOutwardPermit.Outward.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNode4.InnerText.Trim)
                                                If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes.Item(0).Name = "unitCode" Then
                                                    objOutwardPermit.Outward.Summary.TotalOuterPackUOM = xmlNode4.Attributes.Item(0).Value
                                                End If
                                            Case "cbc:TotalGrossWeight"
                                                objOutwardPermit.Outward.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNode4.InnerText.Trim)
                                                If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes.Item(0).Name = "unitCode" Then
                                                    objOutwardPermit.Outward.Summary.TotalGrossWeightUOM = xmlNode4.Attributes.Item(0).Value
                                                End If
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "cac:Permit"
                        ' Each cac:Permit element replaces the Permit object. Only the last one in
                        ' the reply survives, along with the conditions read under it.
                        objOutwardPermit.Permit = New TradEPermit.UC.Permit
                        ' Walks the children of the permit element itself. Approval conditions sit
                        ' at the same level as the permit number and dates.
                        For Each xmlNode3 As Xml.XmlNode In xmlNodeList2
                            Dim xmlNodeList3 As System.Xml.XmlNodeList = xmlNode3.ChildNodes
                            Select Case xmlNode3.Name
                                Case "cbc:PermitNumber"
                                    ' Passed to the status update after parsing. A permit without
                                    ' this element reports whatever PermitNumber a new Permit
                                    ' starts with.
                                    objOutwardPermit.Permit.PermitNumber = xmlNode3.InnerText.Trim

                                Case "cbc:CertificateNumber"
                                    objOutwardPermit.Permit.CertificateNumber = xmlNode3.InnerText.Trim
                                Case "cbc:OriginalApprovalDatetime"
                                    Dim strOriginalApprovalDatetime As String = xmlNode3.InnerText.Trim
                                    ' Same 14-digit year-to-second layout as SubmissionDatetime,
                                    ' marked Local.
                                    objOutwardPermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(strOriginalApprovalDatetime.Substring(0, 4)), Convert.ToInt32(strOriginalApprovalDatetime.Substring(4, 2)), Convert.ToInt32(strOriginalApprovalDatetime.Substring(6, 2)), Convert.ToInt32(strOriginalApprovalDatetime.Substring(8, 2)), Convert.ToInt32(strOriginalApprovalDatetime.Substring(10, 2)), Convert.ToInt32(strOriginalApprovalDatetime.Substring(12, 2)), DateTimeKind.Local)
                                Case "cac:PermitValidityPeriod"
                                    For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                        Select Case xmlNode4.Name
                                            Case "cbc:StartDate"
                                                Dim strPermitValidityPeriodStartDate As String = xmlNode4.InnerText.Trim
                                                ' Validity dates are date only, from yyyyMMdd in the
                                                ' first eight characters, with
                                                ' DateTimeKind.Unspecified.
                                                objOutwardPermit.Permit.PermitValidityStartDate = New DateTime(Convert.ToInt32(strPermitValidityPeriodStartDate.Substring(0, 4)), Convert.ToInt32(strPermitValidityPeriodStartDate.Substring(4, 2)), Convert.ToInt32(strPermitValidityPeriodStartDate.Substring(6, 2)))

                                            Case "cbc:EndDate"
                                                Dim strPermitValidityEndDate As String = xmlNode4.InnerText.Trim
                                                objOutwardPermit.Permit.PermitValidityEndDate = New DateTime(Convert.ToInt32(strPermitValidityEndDate.Substring(0, 4)), Convert.ToInt32(strPermitValidityEndDate.Substring(4, 2)), Convert.ToInt32(strPermitValidityEndDate.Substring(6, 2)))
                                        End Select
                                    Next
                                ' The CA approval time uses the same 14-digit layout as the other
                                ' approval times and is marked Local.
                                Case "cbc:CAApprovalDatetime"
                                    Dim strCAApprovalDatetime As String = xmlNode3.InnerText.Trim
                                    objOutwardPermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(strCAApprovalDatetime.Substring(0, 4)), Convert.ToInt32(strCAApprovalDatetime.Substring(4, 2)), Convert.ToInt32(strCAApprovalDatetime.Substring(6, 2)), Convert.ToInt32(strCAApprovalDatetime.Substring(8, 2)), Convert.ToInt32(strCAApprovalDatetime.Substring(10, 2)), Convert.ToInt32(strCAApprovalDatetime.Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:PermitApprovalDatetime"
                                    Dim strPermitApprovalDatetime As String = xmlNode3.InnerText.Trim
                                    objOutwardPermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(strPermitApprovalDatetime.Substring(0, 4)), Convert.ToInt32(strPermitApprovalDatetime.Substring(4, 2)), Convert.ToInt32(strPermitApprovalDatetime.Substring(6, 2)), Convert.ToInt32(strPermitApprovalDatetime.Substring(8, 2)), Convert.ToInt32(strPermitApprovalDatetime.Substring(10, 2)), Convert.ToInt32(strPermitApprovalDatetime.Substring(12, 2)), DateTimeKind.Local)
                                    ' The same text yields both the full approval time and a
                                    ' date-only copy with a midnight time.
                                    objOutwardPermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(strPermitApprovalDatetime.Substring(0, 4)), Convert.ToInt32(strPermitApprovalDatetime.Substring(4, 2)), Convert.ToInt32(strPermitApprovalDatetime.Substring(6, 2)))

                                Case "cac:SCApprovalCondition"
                                    ' The item counter is borrowed here as the index for SC
                                    ' approval conditions. It was reset to zero at the end of the
                                    ' previous top-level node, so inside a cac:Permit element the
                                    ' conditions are indexed 0, 1, 2 and numbered 1, 2, 3. Up to
                                    ' 20 are kept and later ones are skipped without error. The
                                    ' index matches the list position only while
                                    ' SCApprovalConditions holds nothing but the conditions added
                                    ' by this loop.
                                    If intItemRecCount < 20 Then
                                        objOutwardPermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).JobNumber = strJobNumber
                                        objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).CRNumber = strCRNumber
                                        objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).UserID = strUserID
                                        objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).SequenceNumber = intItemRecCount + 1
                                        ' Condition children are read into the record just added.
                                        ' A repeated child overwrites the earlier value.
                                        For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                            Select Case xmlNode4.Name
                                                Case "cbc:AgencyCode"
                                                    objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).AgencyCode = xmlNode4.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).ConditionCode = xmlNode4.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' Descriptions of up to 512 characters are stored
                                                    ' exactly as received, surrounding whitespace
                                                    ' included. Longer ones pass through
                                                    ' RemoveExtraSpaces first. Unlike the other fields,
                                                    ' neither branch calls Trim.
                                                    If Len(xmlNode4.InnerText) > 512 Then
                                                        objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode4.InnerText)
                                                    Else
                                                        objOutwardPermit.Permit.SCApprovalConditions(intItemRecCount).ConditionCodeDescription1 = xmlNode4.InnerText
                                                    End If
                                            End Select
                                        Next
                                        ' Advances only when a condition was stored. Once it
                                        ' reaches 20, further SC conditions in this Permit are
                                        ' skipped.
                                        intItemRecCount += 1
                                    End If
                                Case "cac:CAApprovalCondition"
                                    ' The CASC product counter is borrowed the same way for CA
                                    ' approval conditions, starting at zero after the reset at the
                                    ' end of the previous top-level node. SC and CA conditions use
                                    ' separate counters. Example: a permit with three SC and two
                                    ' CA conditions numbers them SC 1-3 and CA 1-2. Up to 20 CA
                                    ' conditions are kept.
                                    If intItemCASCProductRecCount < 20 Then
                                        ' The keys are passed to the constructor and then assigned
                                        ' again on the next lines, so the stored keys do not
                                        ' depend on what that constructor does with them. SC
                                        ' conditions use the parameterless constructor instead.
                                        objOutwardPermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition(strJobNumber, strCRNumber, strUserID))
                                        objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).JobNumber = strJobNumber
                                        objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).CRNumber = strCRNumber
                                        objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).UserID = strUserID
                                        objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).SequenceNumber = intItemCASCProductRecCount + 1
                                        For Each xmlNode4 As Xml.XmlNode In xmlNodeList3
                                            Select Case xmlNode4.Name
                                                Case "cbc:AgencyCode"
                                                    objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).AgencyCode = xmlNode4.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).ConditionCode = xmlNode4.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    If Len(xmlNode4.InnerText) > 512 Then
                                                        objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode4.InnerText)
                                                    Else
                                                        objOutwardPermit.Permit.CAApprovalConditions.Item(intItemCASCProductRecCount).ConditionCodeDescription1 = xmlNode4.InnerText
                                                    End If
                                            End Select
                                        Next
                                        intItemCASCProductRecCount += 1
                                    End If

                            End Select
                        Next
                End Select

                ' These two resets run after every top-level node, not after each Declaration
                ' part. Both counters are reused as condition indexes under cac:Permit, so this
                ' reset is what lets those conditions start at index 0. Other counters, such as
                ' the licence and customs procedure counters, carry over between top-level nodes.
                intItemRecCount = 0
                intItemCASCProductRecCount = 0
            End If
        Next
        ' Everything from here on runs only after the whole reply has been parsed. If a conversion
        ' above throws, the method exits before this line. objOutwardPermit is then left partly
        ' filled, and no status message, trade message, header, audit entry or permit status is
        ' written.
        CheckAndClearStatusMessage(strJobNumber, strCRNumber, strUserID)
        ' Called on the filled permit object before the stored trade message and header are
        ' loaded.
        objOutwardPermit.Update_MessageType()
        ' Loads the stored OUTPMT message for this job, CR number and user. The fields set below
        ' are written back by Update.
        objTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True) With {.MessageType = "OUTPMT"}
        ' LoadRecord reads by the keys and MessageType set on the line above. The fields changed
        ' below are applied to the loaded record before Update writes it.
        objTradeNetMessage.LoadRecord()
        Dim DateSubmitted As DateTime = objTradeNetMessage.DateSubmitted
        objTradeNetMessage.DateSubmitted = DateSubmitted


        ' Set to True whenever parsing finishes, together with the received status below.
        objTradeNetMessage.PermitPrintIndicator = True
        ' DateReceived uses the local clock, and MessageStatus "R" marks the message as received.
        objTradeNetMessage.DateReceived = Date.Now
        objTradeNetMessage.MessageStatus = "R"
        ' Persists the print indicator, the received date and the "R" status set above.
        objTradeNetMessage.Update()

        ' Built with the same keys and OUTPMT message type as the trade message, so both stored
        ' records refer to the same job.
        objHeader = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True) With {.MessageType = "OUTPMT"}

        objHeader.LoadRecord()
        ' Written back right after loading. No header field is changed between the two calls in
        ' this method.
        objHeader.Update()


        objReport = New CalnoRix.Reports.Reports
        ' The audit text has the form "Receive Document References : <job number>/OUTPMT".
        objReport.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " + strJobNumber + "/" + "OUTPMT")
        objReport = Nothing

        ' Reports status "0" with "Success" against the received interchange number.
        ' objOutwardPermit.Permit must not be Nothing here. It is replaced only when the reply
        ' contains cac:Permit; otherwise the Permit the caller passed in is used. Success is
        ' reported whenever parsing finished, whether or not a permit number was read.
        Call UpdatetPermitStatus(objTradeNetMessage.ReceivedInterchangeNumber, "0", "Success", objOutwardPermit.Permit.PermitNumber, objOutwardPermit.Permit.PermitApprovalDateTime, objOutwardPermit.Permit.PermitValidityStartDate, objOutwardPermit.Permit.PermitValidityEndDate)
        ' Returns the message just updated, carrying the received date and status.
        Return objTradeNetMessage
    End Function

End Class
