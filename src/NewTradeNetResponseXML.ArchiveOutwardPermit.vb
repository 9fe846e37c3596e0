Imports System
Imports System.Xml
Imports TradEConnectDC
Imports CalnoRix.Utilities
Partial Public Class NewTradeNetResponseXML

#Region "Private Methods"
    ''' <summary>
    ''' Fills objOutwardPermit from the archived response nodes in xmlBase2 and saves it. It then
    ''' marks the OUTPMT message as received, re-saves the header and writes an audit entry. The
    ''' returned object is the message record for strJobNumber, strCRNumber and strUserID, and every
    ''' child row created here is stamped with those three values. All parsing finishes before
    ''' anything is saved, and nothing here catches errors. So a FormatException from Convert, an
    ''' ArgumentOutOfRangeException from Substring, or an invalid month or day in New Date ends the
    ''' call with nothing saved and the message not marked received.
    ''' </summary>
    Private Shared Function saveArchiveOutwardPermit(ByRef objOutwardPermit As TradEPermit.UC.OutwardPermit, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        ' These keep the default Date value unless cac:OriginalDateDetails supplies them. The
        ' message update at the end treats the two differently when they are missing.
        Dim datReceived As Date
        Dim datSubmitted As Date
        ' intCtr1, intCtr2, intCtr3 and intCtr5 are shared by several sections as list indexes and
        ' sequence counters. intCtr4 counts supporting documents, intCtr6 items, intCtr7 CA
        ' approval conditions, intCtr8 goods descriptions within an item, and intCtr10 licences.
        Dim intCtr1 As Integer = 0
        Dim intCtr2 As Integer = 0
        Dim intCtr3 As Integer = 0
        Dim intCtr4 As Integer = 0
        Dim intCtr5 As Integer = 0
        Dim intCtr6 As Integer = 0
        Dim intCtr7 As Integer = 0
        Dim intCtr8 As Integer = 0
        Dim intCtr9 As Integer = 0
        ' Unlike the other counters, this one starts at 1. With the check intCtr10 < 5 in the
        ' licence branch, that admits four cac:Licence elements, for counter values 1 to 4. It is
        ' never reset, so the limit applies across the whole response.
        Dim intCtr10 As Integer = 1
        ' Holds each top-level node of xmlBase2 in turn. Only its name and its ChildNodes are
        ' used, so its own InnerText and attributes are never read.
        Dim objPermitBase As XmlNode
        ' One Party instance is built per party element and kept in this variable while its
        ' children are read. The variable is given a new instance at the start of every party
        ' branch, so values from the previous party never leak into the next one, even though the
        ' variable itself is shared across branches.
        Dim objParty As TradEPermit.UC.Party

        ' Element names are compared through XmlNode.Name, which includes the prefix. The match
        ' therefore depends on the document using exactly the "out:", "cac:" and "cbc:" prefixes,
        ' and the same elements under another prefix are passed over without error.
        For Each objPermitBase In xmlBase2
            ' These node lists are reused at each nesting depth. xmlBase holds the children of the
            ' current top-level node, xmlBaseHeader those of one declaration section, and xmlBase1
            ' those of one element inside a section. xmlBase3 to xmlBase5 go one level deeper
            ' each. A nested loop reassigns a list before walking it, so a list never carries
            ' stale content into the next element.
            Dim xmlBase, xmlBaseHeader, xmlBase1, xmlBase3, xmlBase4, xmlBase5 As XmlNodeList
            ' All three top-level branches walk this list: out:Declaration for its sections,
            ' cac:OriginalDateDetails for the two dates and cac:Permit for the approval fields.
            xmlBase = objPermitBase.ChildNodes

            ' A node whose Name is empty skips the whole body, including the counter resets that
            ' close each top-level node.
            If objPermitBase.Name.Length > 0 Then
                ' Text nodes are skipped here. Comments and other node kinds reach the Select Case
                ' and match nothing.
                If objPermitBase.Name <> "#text" Then
                    ' Three top-level nodes are understood: out:Declaration with the permit
                    ' content, cac:OriginalDateDetails with the message dates, and cac:Permit with
                    ' the approval. Any other node is ignored.
                    Select Case objPermitBase.Name
                        ' The declaration branch fills objOutwardPermit.Outward. It is the only
                        ' branch that creates Party, Item, Transport, Licence and
                        ' supporting-document rows. The cac:Permit branch writes only to
                        ' objOutwardPermit.Permit, and the dates branch writes only to the two
                        ' local dates.
                        Case "out:Declaration"
                            ' Holds one section of the declaration at a time. Its name alone
                            ' chooses the branch, and its children are handed to the branch
                            ' through xmlBaseHeader.
                            Dim objPermitHeader As XmlNode
                            ' The children read from out:Declaration are out:Header,
                            ' out:Certificate, out:Cargo, out:Transport, out:Party, cac:Licence,
                            ' cac:SupportingDocumentReference, out:Item (one per goods item) and
                            ' out:Summary. Anything else falls to Case Else and is ignored.
                            For Each objPermitHeader In xmlBase
                                ' This list is assigned before the Select Case, so every section
                                ' branch below walks the children of the section now being read.
                                ' The cac:Licence branch does not use the list. It reads the text
                                ' of the whole section node instead.
                                xmlBaseHeader = objPermitHeader.ChildNodes
                                Select Case objPermitHeader.Name
                                    ' The header branch fills Outward.Header, HeaderRemarks and
                                    ' HeaderCustomsProcedureCodes. Most fields are plain trimmed
                                    ' copies of element text. The branches with counters, and the
                                    ' ones whose result depends on element order, carry their own
                                    ' notes.
                                    Case "out:Header"
                                        Dim objAuditBase As XmlNode

                                        ' Walks every child of out:Header, text nodes included.
                                        ' The text nodes are filtered out by the check just below,
                                        ' not by this loop.
                                        For Each objAuditBase In xmlBaseHeader
                                            ' xmlBase1 holds the grandchildren of out:Header. The
                                            ' UniqueReferenceNumber, Remarks and
                                            ' CustomsProcedureCodeInformation branches walk it.
                                            xmlBase1 = objAuditBase.ChildNodes
                                            ' This runs for every child of out:Header, text nodes
                                            ' included, so DeclarantID always ends up equal to
                                            ' strRecipientID once a header with children has been
                                            ' read, whatever the message itself carries. The
                                            ' IssuingAuthorityID branch below depends on this.
                                            objOutwardPermit.Outward.Header.DeclarantID = strRecipientID

                                            If objAuditBase.Name <> "#text" Then
                                                Select Case objAuditBase.Name
                                                    ' Later elements win. A second cbc:MessageReference
                                                    ' replaces the first, and so do the other
                                                    ' single-value header fields.
                                                    Case "cbc:MessageReference"
                                                        objOutwardPermit.Outward.Header.MessageReference = objAuditBase.InnerText.Trim

                                                    ' The three parts of the unique reference number are
                                                    ' copied as trimmed text. UCRDate and UCRSequence
                                                    ' are not checked against any date or number format
                                                    ' here, so a badly formed value is stored as sent.
                                                    Case "cac:UniqueReferenceNumber"
                                                        Dim objBase As XmlNode

                                                        For Each objBase In xmlBase1
                                                            xmlBase3 = objBase.ChildNodes

                                                            ' Any child other than the three named ones, text
                                                            ' nodes included, matches nothing and is skipped.
                                                            Select Case objBase.Name
                                                                Case "cbc:ID"
                                                                    objOutwardPermit.Outward.Header.UCRID = objBase.InnerText.Trim
                                                                Case "cbc:Date"
                                                                    objOutwardPermit.Outward.Header.UCRDate = objBase.InnerText.Trim
                                                                Case "cbc:SequenceNumeric"
                                                                    objOutwardPermit.Outward.Header.UCRSequence = objBase.InnerText.Trim
                                                            End Select
                                                        Next

                                                    Case "cbc:IssuingAuthorityID"
                                                        ' DeclarantID was set to strRecipientID just above,
                                                        ' so IssuingAuthorityID is only taken when
                                                        ' strRecipientID is empty or Nothing. Len returns 0
                                                        ' for both.
                                                        If Len(objOutwardPermit.Outward.Header.DeclarantID) <= 0 Then
                                                            objOutwardPermit.Outward.Header.IssuingAuthorityID = objAuditBase.InnerText.Trim
                                                        End If

                                                    ' One element feeds two places: the TradeNetMessage
                                                    ' object held on Outward and the header's
                                                    ' MessageType. These are separate from
                                                    ' objTradeNetMessage, which is created after the
                                                    ' save and is always given "OUTPMT", whatever this
                                                    ' element held.
                                                    Case "cbc:CommonAccessReference"
                                                        objOutwardPermit.Outward.TradeNetMessage.MessageType = objAuditBase.InnerText.Trim
                                                        objOutwardPermit.Outward.Header.MessageType = objAuditBase.InnerText.Trim

                                                    ' Later elements win here as well. Because
                                                    ' cbc:ApplicationType below checks this field, the
                                                    ' position of cbc:DeclarationType among the header
                                                    ' children decides whether ApplicationType survives.
                                                    Case "cbc:DeclarationType"
                                                        objOutwardPermit.Outward.Header.DeclarationType = objAuditBase.InnerText.Trim

                                                    Case "cbc:ApplicationType"
                                                        ' Element order matters here. ApplicationType is
                                                        ' kept only while DeclarationType is still empty, so
                                                        ' it is read when cbc:ApplicationType comes before
                                                        ' cbc:DeclarationType or when no DeclarationType
                                                        ' arrives, and it is dropped when it comes after
                                                        ' one.
                                                        If Len(objOutwardPermit.Outward.Header.DeclarationType) <= 0 Then
                                                            objOutwardPermit.Outward.Header.ApplicationType = objAuditBase.InnerText.Trim
                                                        End If

                                                    Case "cbc:DeclarationIndicator"
                                                        ' Convert.ToBoolean on a string accepts only "true"
                                                        ' or "false", in any letter case. "1", "0", "Y" or
                                                        ' an empty element throw FormatException and stop
                                                        ' the whole save.
                                                        objOutwardPermit.Outward.Header.DeclarationIndicator = Convert.ToBoolean(objAuditBase.InnerText.Trim)

                                                    ' Copied as trimmed text, with no check that the
                                                    ' referenced permit exists.
                                                    Case "cbc:PreviousPermitNumber"
                                                        objOutwardPermit.Outward.Header.PreviousPermitNumber = objAuditBase.InnerText.Trim

                                                    ' The remarks list is only added to here and is
                                                    ' never cleared, so remark rows already on
                                                    ' objOutwardPermit.Outward before this call stay in
                                                    ' the list beside the new ones.
                                                    Case "cac:Remarks"
                                                        Dim objBase As XmlNode

                                                        ' Walks the remark's children. Only cbc:FreeText
                                                        ' elements create rows, and text nodes and other
                                                        ' elements are passed over.
                                                        For Each objBase In xmlBase1
                                                            Select Case objBase.Name
                                                                Case "cbc:FreeText"
                                                                    ' Each cbc:FreeText becomes its own remark row.
                                                                    ' intCtr5 numbers the rows within one cac:Remarks
                                                                    ' element and is reset right after it, so a second
                                                                    ' cac:Remarks element starts again at 1. For
                                                                    ' example, FreeText A and B in the first element and
                                                                    ' C in the second give sequence numbers 1, 2 and 1.
                                                                    objOutwardPermit.Outward.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks)
                                                                    objOutwardPermit.Outward.HeaderRemarks(objOutwardPermit.Outward.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                                    objOutwardPermit.Outward.HeaderRemarks(objOutwardPermit.Outward.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                                    objOutwardPermit.Outward.HeaderRemarks(objOutwardPermit.Outward.HeaderRemarks.Count - 1).UserID = strUserID
                                                                    objOutwardPermit.Outward.HeaderRemarks(objOutwardPermit.Outward.HeaderRemarks.Count - 1).Remarks = objBase.InnerText.Trim
                                                                    objOutwardPermit.Outward.HeaderRemarks(objOutwardPermit.Outward.HeaderRemarks.Count - 1).SequenceNumber = intCtr5 + 1
                                                                    intCtr5 += 1
                                                            End Select
                                                        Next
                                                        intCtr5 = 0

                                                    Case "cac:CertificateAdditionalInformation"
                                                        ' The five slots are filled in order, and the first
                                                        ' empty one wins. An element whose trimmed text is
                                                        ' empty leaves its slot empty, so the next value
                                                        ' lands in that same slot. For example, texts ""
                                                        ' then "X" give CertificateAdditionalInformation1 =
                                                        ' "X" and nothing in slot 2.
                                                        If intCtr2 < 5 Then
                                                            If Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation1) <= 0 Then
                                                                objOutwardPermit.Outward.Header.CertificateAdditionalInformation1 = objAuditBase.InnerText.Trim
                                                            ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation2) <= 0 Then
                                                                objOutwardPermit.Outward.Header.CertificateAdditionalInformation2 = objAuditBase.InnerText.Trim
                                                            ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation3) <= 0 Then
                                                                objOutwardPermit.Outward.Header.CertificateAdditionalInformation3 = objAuditBase.InnerText.Trim
                                                            ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation4) <= 0 Then
                                                                objOutwardPermit.Outward.Header.CertificateAdditionalInformation4 = objAuditBase.InnerText.Trim
                                                            ElseIf Len(objOutwardPermit.Outward.Header.CertificateAdditionalInformation5) <= 0 Then
                                                                objOutwardPermit.Outward.Header.CertificateAdditionalInformation5 = objAuditBase.InnerText.Trim
                                                            End If
                                                            ' The counter advances even when the element is
                                                            ' empty and fills no slot. For example, five empty
                                                            ' elements followed by "X" use up the allowance, and
                                                            ' "X" is never stored.
                                                            intCtr2 += 1
                                                        End If

                                                    Case "AdditionalRecipientID"
                                                        ' This element is matched without a prefix, unlike
                                                        ' its neighbours. Up to three values go to the first
                                                        ' empty slot of AdditionalRecipientID1 to 3, and a
                                                        ' fourth is dropped.
                                                        If Len(objOutwardPermit.Outward.Header.AdditionalRecipientID1) <= 0 Then
                                                            objOutwardPermit.Outward.Header.AdditionalRecipientID1 = objAuditBase.InnerText.Trim
                                                        ElseIf Len(objOutwardPermit.Outward.Header.AdditionalRecipientID2) <= 0 Then
                                                            objOutwardPermit.Outward.Header.AdditionalRecipientID2 = objAuditBase.InnerText.Trim
                                                        ElseIf Len(objOutwardPermit.Outward.Header.AdditionalRecipientID3) <= 0 Then
                                                            objOutwardPermit.Outward.Header.AdditionalRecipientID3 = objAuditBase.InnerText.Trim
                                                        End If
                                                    ' A plain trimmed copy. A later element of the same
                                                    ' name replaces an earlier one.
                                                    Case "cbc:BankerGuaranteeCode"
                                                        objOutwardPermit.Outward.Header.BankerGuaranteeCode = objAuditBase.InnerText.Trim
                                                    ' Each cac:CustomsProcedureCodeInformation element
                                                    ' adds one procedure-code row. The row's identifying
                                                    ' fields are then written while its element children
                                                    ' are read.
                                                    Case "cac:CustomsProcedureCodeInformation"
                                                        ' The row is added before any child is read. An
                                                        ' element that holds only text nodes therefore still
                                                        ' adds an entry to the list.
                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode)
                                                        Dim objBase As XmlNode
                                                        ' Walks the children of the procedure-code element.
                                                        ' Text nodes fall into the empty Case, and every
                                                        ' other child runs the stamping block once.
                                                        For Each objBase In xmlBase1
                                                            Select Case objBase.Name
                                                                ' This Case is deliberately empty, so text nodes
                                                                ' between the child elements neither create nor
                                                                ' touch a procedure-code row.
                                                                Case "#text"
                                                                Case Else
                                                                    ' Job number, CR number, user ID and sequence are
                                                                    ' written again for every element child. The repeats
                                                                    ' write the same values, so the row is complete as
                                                                    ' soon as it has at least one element child.
                                                                    objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).JobNumber = strJobNumber
                                                                    objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).CRNumber = strCRNumber
                                                                    objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).UserID = strUserID
                                                                    objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).SequenceNumber = intCtr1 + 1
                                                                    Dim objBase2 As XmlNode
                                                                    Select Case objBase.Name
                                                                        ' The procedure code is copied as trimmed text.
                                                                        ' Processing codes are read from sibling
                                                                        ' cac:CPCProcessingCode elements, not from inside
                                                                        ' this element.
                                                                        Case "cbc:CustomsProcedureCode"
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).CustomsProcedureCode = objBase.InnerText.Trim
                                                                        Case "cac:CPCProcessingCode"
                                                                            ' One processing-code row is created per
                                                                            ' cac:CPCProcessingCode. intCtr5 numbers these rows
                                                                            ' within the current procedure code as
                                                                            ' AdditionalSequenceNumber 1, 2 and so on. Each row
                                                                            ' copies the parent's SequenceNumber so the two can
                                                                            ' be joined, and intCtr5 is reset once the procedure
                                                                            ' code element is done.
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode)
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).JobNumber = strJobNumber
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).CRNumber = strCRNumber
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).UserID = strUserID
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).SequenceNumber = objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).SequenceNumber
                                                                            objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).AdditionalSequenceNumber = intCtr5 + 1
                                                                            ' An XmlNode can be enumerated over its own child
                                                                            ' nodes, so this loop walks the children of
                                                                            ' cac:CPCProcessingCode without a separate
                                                                            ' ChildNodes list.
                                                                            For Each objBase2 In objBase
                                                                                Select Case objBase2.Name
                                                                                    ' Each of the three processing codes is a separate
                                                                                    ' trimmed copy. A missing one leaves its property as
                                                                                    ' the new row had it.
                                                                                    Case "cbc:ProcessingCodeOne"
                                                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).ProcessingCodeOne = objBase2.InnerText.Trim
                                                                                    Case "cbc:ProcessingCodeTwo"
                                                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).ProcessingCodeTwo = objBase2.InnerText.Trim
                                                                                    Case "cbc:ProcessingCodeThree"
                                                                                        objOutwardPermit.Outward.HeaderCustomsProcedureCodes(intCtr1).HeaderCustomsProcessingCodes(intCtr5).ProcessingCodeThree = objBase2.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                            ' Advancing intCtr5 here keeps the next
                                                                            ' cac:CPCProcessingCode row at the next index. The
                                                                            ' new row's index and its AdditionalSequenceNumber
                                                                            ' then stay one apart.
                                                                            intCtr5 += 1
                                                                    End Select
                                                            End Select
                                                        Next
                                                        intCtr1 += 1
                                                        intCtr5 = 0

                                                    Case "cbc:SubmissionDatetime"
                                                        ' The text is read by position as yyyyMMddHHmmss:
                                                        ' characters 0-3 are the year, 4-5 the month, 6-7
                                                        ' the day, 8-9 the hour, 10-11 the minute and 12-13
                                                        ' the second. Fewer than 14 characters throws
                                                        ' ArgumentOutOfRangeException. Anything after the
                                                        ' fourteenth, such as a zone suffix, is ignored, and
                                                        ' the value is labelled Local without any
                                                        ' conversion.
                                                        objOutwardPermit.Outward.Header.SubmissionDatetime = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                                End Select
                                                intCtr1 = 0
                                            End If
                                        Next
                                        ' Clears the counters the header used, so out:Certificate
                                        ' and the later sections start counting from zero,
                                        ' whatever order the sections come in.
                                        intCtr1 = 0
                                        intCtr5 = 0

                                    ' intCtr12 and intCtr13 are declared inside this branch, so
                                    ' the numbering of additional details and transport details
                                    ' restarts for each out:Certificate element.
                                    Case "out:Certificate"
                                        Dim intCtr12 As Integer = 0
                                        Dim intCtr13 As Integer = 0
                                        ' The certificate branch fills Outward.Certificate
                                        ' together with its CertificateDetails and
                                        ' CertificateDetailsOthers lists.
                                        Dim objAuditBase As XmlNode

                                        ' Like the header, this loop sees text nodes and skips
                                        ' them through the Name check that follows.
                                        For Each objAuditBase In xmlBaseHeader
                                            xmlBase1 = objAuditBase.ChildNodes

                                            If objAuditBase.Name <> "#text" Then
                                                Select Case objAuditBase.Name
                                                    Case "cbc:ApplicationProductType"
                                                        ' Job number, CR number and user are stamped on the
                                                        ' certificate only in this branch, so a certificate
                                                        ' without cbc:ApplicationProductType does not get
                                                        ' them from this method.
                                                        objOutwardPermit.Outward.Certificate.ApplicationProductType = objAuditBase.InnerText.Trim
                                                        objOutwardPermit.Outward.Certificate.JobNumber = strJobNumber
                                                        objOutwardPermit.Outward.Certificate.CRNumber = strCRNumber
                                                        objOutwardPermit.Outward.Certificate.UserID = strUserID

                                                    Case "cbc:EntryYear"
                                                        ' Convert.ToInt32 throws FormatException on an empty
                                                        ' or non-integer value, and that aborts the save.
                                                        objOutwardPermit.Outward.Certificate.EntryYear = Convert.ToInt32(objAuditBase.InnerText.Trim)

                                                    ' Copied as trimmed text, with no check against any
                                                    ' country list.
                                                    Case "cbc:GSPDonorCountry"
                                                        objOutwardPermit.Outward.Certificate.GSPDonorCountry = objAuditBase.InnerText.Trim

                                                    ' A certificate detail row is stamped with job
                                                    ' number, CR number and user ID when it is created.
                                                    ' Its sequence number, by contrast, comes from the
                                                    ' message.
                                                    Case "cac:CertificateDetail"
                                                        If intCtr1 < 2 Then
                                                            objOutwardPermit.Outward.Certificate.CertificateDetails.Add(New TradEPermit.UC.CertificateDetails)
                                                            objOutwardPermit.Outward.Certificate.CertificateDetails(intCtr1).JobNumber = strJobNumber
                                                            objOutwardPermit.Outward.Certificate.CertificateDetails(intCtr1).CRNumber = strCRNumber
                                                            objOutwardPermit.Outward.Certificate.CertificateDetails(intCtr1).UserID = strUserID

                                                            Dim objAuditBase2 As XmlNode
                                                            For Each objAuditBase2 In xmlBase1
                                                                Select Case objAuditBase2.Name
                                                                    Case "cbc:SequenceNumeric"
                                                                        ' The sequence number is taken from the message, not
                                                                        ' from the row's position. An empty or non-integer
                                                                        ' value throws FormatException and stops the save.
                                                                        objOutwardPermit.Outward.Certificate.CertificateDetails(intCtr1).SequenceNumber = Convert.ToInt32(objAuditBase2.InnerText.Trim)
                                                                    Case "cbc:CertificateType"
                                                                        ' Copied as trimmed text.
                                                                        objOutwardPermit.Outward.Certificate.CertificateDetails(intCtr1).CertificateType = objAuditBase2.InnerText.Trim
                                                                    Case "cbc:CopiesNumeric"
                                                                        ' The number of copies must be a whole number, or
                                                                        ' Convert.ToInt32 throws.
                                                                        objOutwardPermit.Outward.Certificate.CertificateDetails(intCtr1).CopiesNumeric = Convert.ToInt32(objAuditBase2.InnerText.Trim)
                                                                End Select
                                                            Next
                                                            intCtr1 += 1
                                                        End If

                                                    Case "cbc:PreferenceContentPercent"
                                                        ' This accepts whole numbers only. "40.5" throws
                                                        ' FormatException.
                                                        objOutwardPermit.Outward.Certificate.PreferenceContentPercent = Convert.ToInt32(objAuditBase.InnerText.Trim)

                                                    ' A plain trimmed copy, with no check of the code
                                                    ' against any currency list.
                                                    Case "cbc:CurrencyCode"
                                                        objOutwardPermit.Outward.Certificate.CurrencyCode = objAuditBase.InnerText.Trim

                                                    ' Additional details and transport details both
                                                    ' become CertificateDetailsOthers rows and are told
                                                    ' apart only by DetailsType.
                                                    Case "cbc:AdditionalCertificateDetails"
                                                        If intCtr2 < 5 Then
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Add(New TradEPermit.UC.CertificateDetailsOthers)
                                                            ' The last index is used here, so the new row is
                                                            ' found wherever the list's count stood before. This
                                                            ' holds even when rows were already present on the
                                                            ' certificate.
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                            ' ADD and TRA rows share the
                                                            ' CertificateDetailsOthers list but are numbered
                                                            ' separately and told apart by DetailsType. For
                                                            ' example, elements ADD, TRA, ADD give rows (ADD,
                                                            ' 1), (TRA, 1) and (ADD, 2).
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = intCtr12 + 1
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = objAuditBase.InnerText.Trim
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "ADD"
                                                            intCtr12 += 1
                                                        End If

                                                    ' Transport details rows are built the same way as
                                                    ' the additional details rows above, but carry
                                                    ' DetailsType "TRA" and their own counter, intCtr13.
                                                    Case "cbc:TransportDetails"
                                                        If intCtr3 < 5 Then
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Add(New TradEPermit.UC.CertificateDetailsOthers)
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = intCtr13 + 1
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = objAuditBase.InnerText.Trim
                                                            objOutwardPermit.Outward.Certificate.CertificateDetailsOthers(objOutwardPermit.Outward.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "TRA"
                                                            intCtr13 += 1
                                                        End If
                                                End Select
                                                intCtr1 = 0
                                                intCtr2 = 0
                                                intCtr3 = 0
                                            End If
                                        Next
                                    ' The cargo branch fills Outward.Cargo and the
                                    ' CargoTransportEquipments list. There is no "#text" check
                                    ' here, and text children simply match no Case.
                                    Case "out:Cargo"
                                        Dim objAuditBase As XmlNode
                                        For Each objAuditBase In xmlBaseHeader
                                            ' xmlBase1 holds the children of the cargo element now
                                            ' being read. The location and equipment branches walk
                                            ' it.
                                            xmlBase1 = objAuditBase.ChildNodes

                                            Select Case objAuditBase.Name
                                                ' A plain trimmed copy.
                                                Case "cbc:CargoPackingType"
                                                    objOutwardPermit.Outward.Cargo.CargoPackingType = objAuditBase.InnerText.Trim

                                                ' A release location yields two values.
                                                ' cbc:LocationCode goes to ReleaseLocationCode, and
                                                ' cbc:LocationName goes to
                                                ' ReleaseLocationNameAddress, so the name and the
                                                ' address share one field.
                                                Case "cac:ReleaseLocation"
                                                    Dim objAuditBase2 As XmlNode
                                                    For Each objAuditBase2 In xmlBase1
                                                        xmlBase3 = objAuditBase2.ChildNodes

                                                        Select Case objAuditBase2.Name
                                                            Case "cbc:LocationCode"
                                                                objOutwardPermit.Outward.Cargo.ReleaseLocationCode = objAuditBase2.InnerText.Trim
                                                            Case "cbc:LocationName"
                                                                objOutwardPermit.Outward.Cargo.ReleaseLocationNameAddress = objAuditBase2.InnerText.Trim
                                                        End Select
                                                    Next

                                                ' Receipt locations follow the same mapping as
                                                ' release locations, into the Receipt fields.
                                                Case "cac:ReceiptLocation"
                                                    Dim objAuditBase2 As XmlNode
                                                    For Each objAuditBase2 In xmlBase1
                                                        xmlBase3 = objAuditBase2.ChildNodes

                                                        Select Case objAuditBase2.Name
                                                            Case "cbc:LocationCode"
                                                                objOutwardPermit.Outward.Cargo.ReceiptLocationCode = objAuditBase2.InnerText.Trim
                                                            Case "cbc:LocationName"
                                                                objOutwardPermit.Outward.Cargo.ReceiptLocationNameAddress = objAuditBase2.InnerText.Trim
                                                        End Select
                                                    Next

                                                ' For storage locations only the code is read. A
                                                ' cbc:LocationName inside cac:StorageLocation is
                                                ' ignored.
                                                Case "cac:StorageLocation"
                                                    Dim objAuditBase2 As XmlNode
                                                    For Each objAuditBase2 In xmlBase1
                                                        xmlBase3 = objAuditBase2.ChildNodes

                                                        Select Case objAuditBase2.Name
                                                            Case "cbc:LocationCode"
                                                                objOutwardPermit.Outward.Cargo.StorageLocationCode = objAuditBase2.InnerText.Trim
                                                        End Select
                                                    Next

                                                Case "cac:TransportEquipment"
                                                    ' Continue For moves on to the next child of
                                                    ' out:Cargo, so at most 99 pieces of equipment are
                                                    ' kept, for intCtr1 values 0 to 98. The rest are
                                                    ' dropped without notice.
                                                    If intCtr1 >= 99 Then
                                                        Continue For
                                                    End If
                                                    ' Rows are addressed by intCtr1, which counts from 0
                                                    ' within this Cargo element. A new row sits at that
                                                    ' index only while CargoTransportEquipments held no
                                                    ' rows before this element.
                                                    objOutwardPermit.Outward.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment)
                                                    ' Each equipment row gets the job number, CR number
                                                    ' and user ID before its children are read, so a row
                                                    ' with no recognised children still carries them.
                                                    objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).UserID = strUserID

                                                    Dim objBase As XmlNode
                                                    ' Walks the children of one cac:TransportEquipment.
                                                    ' Elements that are not named below, text nodes
                                                    ' included, are ignored.
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cbc:SequenceNumeric"
                                                                ' The sequence comes from the message, not from
                                                                ' intCtr1, so gaps or repeats in cbc:SequenceNumeric
                                                                ' are stored as sent.
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).SequenceNumber = Convert.ToInt32(objBase.InnerText.Trim)
                                                            ' A plain trimmed copy of the container or equipment
                                                            ' identifier.
                                                            Case "cbc:EquipmentID"
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).EquipmentID = objBase.InnerText.Trim
                                                            Case "cbc:SizeTypeCode"
                                                                ' The three size and type fields are cleared before
                                                                ' being set. A second cbc:SizeTypeCode in the same
                                                                ' equipment therefore replaces all three together
                                                                ' rather than mixing old and new parts.
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).SizeTypeCode = String.Empty
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).SizeCode = String.Empty
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).TypeCode = String.Empty

                                                                ' Mid is 1-based and never throws on short text. For
                                                                ' example, "ABCDE" gives TypeCode "ABC" and SizeCode
                                                                ' "DE", and a two-character code gives a
                                                                ' two-character TypeCode and an empty SizeCode.
                                                                ' SizeCode takes characters 4 to 8, and SizeTypeCode
                                                                ' keeps the full text.
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).TypeCode = Mid(objBase.InnerText.Trim, 1, 3)
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).SizeCode = Mid(objBase.InnerText.Trim, 4, 5)

                                                                ' The full trimmed code is kept beside its two
                                                                ' parts. This stays true for codes longer than eight
                                                                ' characters, where the split fields hold only the
                                                                ' first eight.
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).SizeTypeCode = objBase.InnerText.Trim
                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                ' The weight must be a whole number. "1200.5" throws
                                                                ' FormatException.
                                                                objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).EquipmentWeightMeasureNumeric = Convert.ToInt32(objBase.InnerText.Trim)
                                                            ' Seal elements are walked one level down. The seal
                                                            ' ID property holds a single value, so when there
                                                            ' are several seals the last one read is kept.
                                                            Case "cac:TransportEquipmentSeal"
                                                                Dim objAuditBase2 As XmlNode

                                                                For Each objAuditBase2 In xmlBase3
                                                                    xmlBase4 = objAuditBase2.ChildNodes

                                                                    Select Case objAuditBase2.Name
                                                                        Case "cbc:SealID"
                                                                            objOutwardPermit.Outward.CargoTransportEquipments(intCtr1).TransportEquipmentSealID = objBase.InnerText.Trim
                                                                    End Select
                                                                Next

                                                        End Select
                                                    Next
                                                    ' Advances to the next equipment row. The count is
                                                    ' cleared once the out:Cargo element is finished.
                                                    intCtr1 += 1

                                                Case "cbc:BlanketStartDate"
                                                    ' Only the first eight characters are used, read as
                                                    ' yyyyMMdd, so the time of day is midnight. Fewer
                                                    ' than eight characters throws
                                                    ' ArgumentOutOfRangeException.
                                                    objOutwardPermit.Outward.Cargo.ExhibitionTemporaryImportPeriodStart = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)))

                                            End Select
                                        Next
                                        ' Clears the equipment count, so a later out:Transport
                                        ' section starts its Transports indexes at zero.
                                        intCtr1 = 0

                                    ' The transport branch adds one Transports row per
                                    ' cac:InwardTransport and cac:OutwardTransport element. The
                                    ' rows are filled through the index in intCtr1.
                                    Case "out:Transport"
                                        Dim objAuditBase As XmlNode
                                        For Each objAuditBase In xmlBaseHeader
                                            xmlBase1 = objAuditBase.ChildNodes

                                            Select Case objAuditBase.Name
                                                Case "cac:InwardTransport"
                                                    ' Inward and outward legs share the Transports list
                                                    ' and are told apart by Direction, which is "IN" or
                                                    ' "OU".
                                                    objOutwardPermit.Outward.Transports.Add(New TradEPermit.UC.Transport)
                                                    ' The new row is addressed by intCtr1. It becomes
                                                    ' the last row when the list held exactly intCtr1
                                                    ' rows before this Add.
                                                    objOutwardPermit.Outward.Transports(intCtr1).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.Transports(intCtr1).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.Transports(intCtr1).UserID = strUserID
                                                    objOutwardPermit.Outward.Transports(intCtr1).Direction = "IN"

                                                    Dim objBase As XmlNode
                                                    ' Walks the inward leg's children. Transport means,
                                                    ' arrival date and loading port are read, and other
                                                    ' elements are ignored.
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            ' The transport means element holds the mode details
                                                            ' and, beside them, the MAWBOUCROBLNumber element.
                                                            Case "cac:TransportMeans"
                                                                Dim objBase2 As XmlNode

                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes

                                                                    Select Case objBase2.Name
                                                                        Case "cac:TransportMode"
                                                                            Dim objBase3 As XmlNode

                                                                            For Each objBase3 In xmlBase4
                                                                                xmlBase5 = objBase3.ChildNodes

                                                                                ' The mapping is: cbc:ModeCode goes to
                                                                                ' TransportModeCode, cbc:ConveyanceReferenceNumber
                                                                                ' goes to TransportID, and cbc:TransportIdentifier
                                                                                ' goes to VesselName. Each is a trimmed copy, and a
                                                                                ' later element of the same name overwrites it.
                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:ModeCode"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TransportModeCode = objBase3.InnerText.Trim
                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TransportID = objBase3.InnerText.Trim
                                                                                    Case "cbc:TransportIdentifier"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).VesselName = objBase3.InnerText.Trim

                                                                                End Select
                                                                            Next

                                                                        ' MAWBOUCROBLNumber is read from inside
                                                                        ' cac:TransportMeans, beside cac:TransportMode, not
                                                                        ' from inside the mode element.
                                                                        Case "cbc:MAWBOUCROBLNumber"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).MAWBOUCROBLNumber = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            Case "cbc:ArrivalDate"
                                                                ' Only the first eight characters are used, read as
                                                                ' yyyyMMdd. A shorter value throws
                                                                ' ArgumentOutOfRangeException.
                                                                objOutwardPermit.Outward.Transports(intCtr1).ArrivalDate = New Date(Convert.ToInt32(objBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objBase.InnerText.Trim.Substring(6, 2)))
                                                            ' A plain trimmed copy of the port code.
                                                            Case "cbc:LoadingPort"
                                                                objOutwardPermit.Outward.Transports(intCtr1).LoadingPort = objBase.InnerText.Trim
                                                        End Select
                                                    Next
                                                    ' Advances intCtr1, so the next transport element
                                                    ' gets the next row index.
                                                    intCtr1 += 1

                                                ' The outward leg reads the same transport means as
                                                ' the inward leg. It also reads vessel details, the
                                                ' departure date, the discharge port and the final
                                                ' destination country.
                                                Case "cac:OutwardTransport"
                                                    objOutwardPermit.Outward.Transports.Add(New TradEPermit.UC.Transport)
                                                    objOutwardPermit.Outward.Transports(intCtr1).JobNumber = strJobNumber
                                                    objOutwardPermit.Outward.Transports(intCtr1).CRNumber = strCRNumber
                                                    objOutwardPermit.Outward.Transports(intCtr1).UserID = strUserID
                                                    objOutwardPermit.Outward.Transports(intCtr1).Direction = "OU"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:TransportMeans"
                                                                Dim objBase2 As XmlNode

                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes

                                                                    Select Case objBase2.Name
                                                                        Case "cac:TransportMode"
                                                                            Dim objBase3 As XmlNode

                                                                            For Each objBase3 In xmlBase4
                                                                                xmlBase5 = objBase3.ChildNodes

                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:ModeCode"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TransportModeCode = objBase3.InnerText.Trim
                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TransportID = objBase3.InnerText.Trim
                                                                                    Case "cbc:TransportIdentifier"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).VesselName = objBase3.InnerText.Trim
                                                                                End Select
                                                                            Next

                                                                        Case "cbc:MAWBOUCROBLNumber"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).MAWBOUCROBLNumber = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            ' Additional vessel information fills vessel type,
                                                            ' tonnage and nationality, towing vessel details and
                                                            ' the next and final loading ports, all on the
                                                            ' outward row.
                                                            Case "cac:AdditionalVesselInformation"
                                                                Dim objBase2 As XmlNode

                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes

                                                                    Select Case objBase2.Name
                                                                        Case "cbc:VesselType"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).VesselType = objBase2.InnerText.Trim
                                                                        Case "cbc:NetRegisterTonnage"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).NetRegisterTonnage = Convert.ToDouble(objBase2.InnerText.Trim)
                                                                        Case "cbc:VesselNationality"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).VesselNationality = objBase2.InnerText.Trim

                                                                        ' The towing vessel's cbc:ModeCode is written to the
                                                                        ' same TransportModeCode as the transport mode's.
                                                                        ' Whichever of the two comes later in the document
                                                                        ' decides the stored mode.
                                                                        Case "cac:TowingVessel"
                                                                            Dim objBase3 As XmlNode

                                                                            For Each objBase3 In xmlBase4
                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:ModeCode"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TransportModeCode = objBase3.InnerText.Trim
                                                                                    Case "cbc:VesselID"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TowingVesselID = objBase3.InnerText.Trim
                                                                                    Case "cbc:VesselName"
                                                                                        objOutwardPermit.Outward.Transports(intCtr1).TowingVesselName = objBase3.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        ' Both next and final loading ports are trimmed
                                                                        ' copies taken from inside
                                                                        ' cac:AdditionalVesselInformation.
                                                                        Case "cbc:LoadingNextPort"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).LoadingNextPort = objBase2.InnerText.Trim
                                                                        Case "cbc:LoadingFinalPort"
                                                                            objOutwardPermit.Outward.Transports(intCtr1).LoadingFinalPort = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            ' This reads only the first eight characters as
                                                            ' yyyyMMdd. A shorter value throws
                                                            ' ArgumentOutOfRangeException, and a non-existent
                                                            ' month or day throws from the Date constructor.
                                                            Case "cbc:DepartureDate"
                                                                objOutwardPermit.Outward.Transports(intCtr1).DepartureDate = New Date(Convert.ToInt32(objBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objBase.InnerText.Trim.Substring(6, 2)))
                                                            ' Discharge port and final destination country are
                                                            ' plain trimmed copies on the outward row.
                                                            Case "cbc:DischargePort"
                                                                objOutwardPermit.Outward.Transports(intCtr1).DischargePort = objBase.InnerText.Trim
                                                            Case "cbc:FinalDestinationCountry"
                                                                objOutwardPermit.Outward.Transports(intCtr1).FinalDestinationCountry = objBase.InnerText.Trim
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' Clears the transport row index after out:Transport. The
                                        ' next section that uses intCtr1 starts from zero.
                                        intCtr1 = 0
                                    ' Each recognised party element below adds one Party to
                                    ' Outward.Parties. Children that are not named in a branch are
                                    ' ignored, as are party elements of kinds not listed.
                                    Case "out:Party"
                                        Dim objAuditBase As XmlNode
                                        For Each objAuditBase In xmlBaseHeader
                                            xmlBase1 = objAuditBase.ChildNodes

                                            Select Case objAuditBase.Name
                                                Case "cac:DeclarantParty"
                                                    ' Each party element creates one Party row tagged
                                                    ' with a two-letter type. The mapping is:
                                                    ' cac:DeclarantParty is DT, cac:DeclaringAgentParty
                                                    ' AE, cac:FreightForwarderParty FW,
                                                    ' cac:InwardCarrierAgentParty CG, cac:ImporterParty
                                                    ' IM, cac:OutwardCarrierAgentParty CA,
                                                    ' cac:ExporterParty EX, cac:ConsigneeParty CN,
                                                    ' cac:EndUserParty UC and cac:ManufacturerParty MF.
                                                    ' A repeated party element of one kind adds another
                                                    ' row rather than merging.
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "DT"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            ' For the declarant, only person information and the
                                                            ' telephone number are read. cbc:CodeValue goes to
                                                            ' ICNumber.
                                                            Case "cac:PersonInformation"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:CodeValue"
                                                                            objParty.ICNumber = objBase2.InnerText.Trim
                                                                        Case "cbc:Name"
                                                                            ' Both inner branches assign the same trimmed text,
                                                                            ' so the first cbc:Name fills Name1. An empty first
                                                                            ' name leaves Name1 empty, and a later cbc:Name can
                                                                            ' then fill it.
                                                                            If Len(objParty.Name1) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 0 Then
                                                                                    objParty.Name1 = objBase2.InnerText.Trim
                                                                                Else
                                                                                    objParty.Name1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                            ' The telephone number is a direct child of the
                                                            ' party element, not of cac:PersonInformation.
                                                            Case "cbc:Telephone"
                                                                objParty.TelephoneNumber = objBase.InnerText.Trim
                                                        End Select
                                                    Next

                                                    ' The party is added after all its children are
                                                    ' read, even when none of them matched, so an empty
                                                    ' party element still adds a row carrying only its
                                                    ' type and the three identifying values.
                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                Case "cac:DeclaringAgentParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "AE"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            ' For the declaring agent, cbc:ID inside
                                                            ' cac:PartyIdentification becomes PartyCRNumber. A
                                                            ' second ID replaces the first.
                                                            Case "cac:PartyIdentification"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes

                                                                    Select Case objBase2.Name
                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            ' A name longer than 50 characters keeps only its
                                                                            ' first 50 in PartyName1. The rest is not carried
                                                                            ' into PartyName2, which is filled only from a later
                                                                            ' cbc:Name element.
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    ' The agent row is added once its identification and
                                                    ' names have been read.
                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The freight forwarder is read exactly as the
                                                ' declaring agent is: ID to PartyCRNumber, and up to
                                                ' two names cut at 50 characters. Only the type "FW"
                                                ' differs.
                                                Case "cac:FreightForwarderParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "FW"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyIdentification"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The inward carrier agent follows the same layout
                                                ' as the declaring agent, under type "CG".
                                                Case "cac:InwardCarrierAgentParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "CG"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyIdentification"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next

                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The importer is read with the 35-character name
                                                ' rule and up to three name slots. Its ID is read
                                                ' through an If test, which gives the same result as
                                                ' the Select Case used elsewhere.
                                                Case "cac:ImporterParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "IM"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyIdentification"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    ' String.Equals is an exact, case-sensitive match,
                                                                    ' the same as the Select Case comparison used for
                                                                    ' the other parties.
                                                                    If objBase2.Name.Equals("cbc:ID") Then
                                                                        objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                    End If
                                                                Next

                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                ' Importer names are cut at 35 characters rather
                                                                                ' than 50, and a third cbc:Name element can fill
                                                                                ' PartyName3.
                                                                                If Len(objBase2.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 35)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 36, 35)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName3 = Mid(objBase2.InnerText.Trim, 71, 35)
                                                                                Else
                                                                                    objParty.PartyName3 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The outward carrier agent is read like the
                                                ' declaring agent, with names cut at 50 characters,
                                                ' under type "CA".
                                                Case "cac:OutwardCarrierAgentParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "CA"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyIdentification"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    If objBase2.Name.Equals("cbc:ID") Then
                                                                        objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                    End If
                                                                Next

                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The exporter wraps its identification and names in
                                                ' cac:PartyDetail, one level deeper than the agent
                                                ' parties. Its address comes from a sibling
                                                ' cac:AddressLine.
                                                Case "cac:ExporterParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "EX"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyDetail"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cac:PartyIdentification"
                                                                            Dim objBase3 As XmlNode
                                                                            For Each objBase3 In xmlBase4
                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            Dim objBase3 As XmlNode
                                                                            ' Exporter names use the 35-character rule with two
                                                                            ' slots. A third cbc:Name is dropped, unlike for the
                                                                            ' importer.
                                                                            For Each objBase3 In xmlBase4
                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(objBase3.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(objBase3.InnerText.Trim, 1, 35)
                                                                                            Else
                                                                                                objParty.PartyName1 = objBase3.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(objBase3.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(objBase3.InnerText.Trim, 36, 35)
                                                                                            Else
                                                                                                objParty.PartyName2 = objBase3.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                Next
                                                            ' Only two address lines are kept: the first
                                                            ' cbc:Line goes to PartyAddress1 and the next to
                                                            ' PartyAddress2. Further lines are dropped, and an
                                                            ' empty line leaves its slot for the next one. The
                                                            ' consignee, end user and manufacturer address
                                                            ' blocks below follow the same rule.
                                                            Case "cac:AddressLine"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Line"
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = objBase2.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = objBase2.InnerText.Trim
                                                                            End If
                                                                        ' City, subdivision code and name, postal zone and
                                                                        ' country code are each plain trimmed copies. A
                                                                        ' repeated element replaces the earlier value.
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = objBase2.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = objBase2.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    ' The exporter row is added after its detail and
                                                    ' address children have been read.
                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' For the consignee only names and address are read.
                                                ' There is no party identification branch, so
                                                ' PartyCRNumber is left as the new Party had it.
                                                Case "cac:ConsigneeParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "CN"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                ' Consignee names are cut at 35 characters, like
                                                                                ' importer names.
                                                                                If Len(objBase2.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 35)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 36, 35)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next

                                                            Case "cac:AddressLine"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Line"
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = objBase2.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = objBase2.InnerText.Trim
                                                                            End If
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = objBase2.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = objBase2.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    ' The consignee row is added after its names and
                                                    ' address have been read.
                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The end user is read like the consignee, names and
                                                ' address only, but its names are cut at 50
                                                ' characters.
                                                Case "cac:EndUserParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "UC"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyName"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                ' End user names are cut at 50 characters, like the
                                                                                ' agent and carrier names.
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(objBase2.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = objBase2.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(objBase2.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(objBase2.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next

                                                            Case "cac:AddressLine"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Line"
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = objBase2.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = objBase2.InnerText.Trim
                                                                            End If
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = objBase2.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = objBase2.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    ' The end-user row is added once names and address
                                                    ' are read.
                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                                ' The manufacturer uses the exporter layout:
                                                ' identification and names under cac:PartyDetail,
                                                ' names cut at 35 characters, and the address from
                                                ' cac:AddressLine.
                                                Case "cac:ManufacturerParty"
                                                    objParty = New TradEPermit.UC.Party
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "MF"

                                                    Dim objBase As XmlNode
                                                    For Each objBase In xmlBase1
                                                        xmlBase3 = objBase.ChildNodes

                                                        Select Case objBase.Name
                                                            Case "cac:PartyDetail"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    xmlBase4 = objBase2.ChildNodes
                                                                    Select Case objBase2.Name
                                                                        Case "cac:PartyIdentification"
                                                                            Dim objBase3 As XmlNode
                                                                            For Each objBase3 In xmlBase4
                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = objBase2.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            Dim objBase3 As XmlNode
                                                                            For Each objBase3 In xmlBase4
                                                                                Select Case objBase3.Name
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(objBase3.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(objBase3.InnerText.Trim, 1, 35)
                                                                                            Else
                                                                                                objParty.PartyName1 = objBase3.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(objBase3.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(objBase3.InnerText.Trim, 36, 35)
                                                                                            Else
                                                                                                objParty.PartyName2 = objBase3.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                Next
                                                            Case "cac:AddressLine"
                                                                Dim objBase2 As XmlNode
                                                                For Each objBase2 In xmlBase3
                                                                    Select Case objBase2.Name
                                                                        Case "cbc:Line"
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = objBase2.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = objBase2.InnerText.Trim
                                                                            End If
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = objBase2.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = objBase2.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = objBase2.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = objBase2.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    ' The manufacturer row is added after its children
                                                    ' have been read.
                                                    objOutwardPermit.Outward.Parties.Add(objParty)

                                            End Select
                                        Next
                                    ' cac:Licence is read as a direct child of out:Declaration,
                                    ' beside out:Header, not from inside the header.
                                    Case "cac:Licence"
                                        ' Counter values 1, 2, 3 and 4 pass this check, so a fifth
                                        ' or later licence is skipped. intCtr10 still advances for
                                        ' the skipped ones.
                                        If intCtr10 < 5 Then
                                            ' The licence row is stamped with the three
                                            ' identifying values. Its IDNumber comes from the
                                            ' element text.
                                            objOutwardPermit.Outward.Licences.Add(New TradEPermit.UC.Licence)
                                            objOutwardPermit.Outward.Licences(objOutwardPermit.Outward.Licences.Count - 1).JobNumber = strJobNumber
                                            objOutwardPermit.Outward.Licences(objOutwardPermit.Outward.Licences.Count - 1).CRNumber = strCRNumber
                                            objOutwardPermit.Outward.Licences(objOutwardPermit.Outward.Licences.Count - 1).UserID = strUserID
                                            ' This uses InnerText of the whole cac:Licence
                                            ' element, which joins the text of all its
                                            ' descendants. A licence built from several child
                                            ' elements is stored as one run-together string.
                                            objOutwardPermit.Outward.Licences(objOutwardPermit.Outward.Licences.Count - 1).IDNumber = objPermitHeader.InnerText.Trim
                                            objOutwardPermit.Outward.Licences(objOutwardPermit.Outward.Licences.Count - 1).SequenceNumber = intCtr10 + 1
                                        End If
                                        intCtr10 += 1
                                    Case "cac:SupportingDocumentReference"
                                        ' intCtr4 is never reset, so at most ten supporting
                                        ' document references are kept for the whole response.
                                        ' They are numbered 1 to 10 in document order, and later
                                        ' ones are skipped without notice.
                                        If intCtr4 < 10 Then
                                            ' The supporting document row is built in full before
                                            ' it is added to the list, so no index into
                                            ' SupportingDocRefs is needed.
                                            Dim objSupportingDocRef As New TradEPermit.UC.SupportingDocRef
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            objSupportingDocRef.SequenceNumber = intCtr4 + 1

                                            Dim objAuditBase As XmlNode
                                            For Each objAuditBase In xmlBaseHeader
                                                xmlBase1 = objAuditBase.ChildNodes

                                                ' Only cbc:DocumentID and cbc:Filename are read, and
                                                ' other children are ignored. A repeated element
                                                ' replaces the earlier value.
                                                Select Case objAuditBase.Name
                                                    Case "cbc:DocumentID"
                                                        objSupportingDocRef.DocumentID = objAuditBase.InnerText.Trim
                                                    Case "cbc:Filename"
                                                        objSupportingDocRef.FileName = objAuditBase.InnerText.Trim
                                                End Select
                                            Next

                                            ' The row is added even when neither child was
                                            ' present, and it then carries only its identifying
                                            ' fields and sequence number.
                                            objOutwardPermit.Outward.SupportingDocRefs.Add(objSupportingDocRef)
                                            intCtr4 += 1
                                        End If

                                    ' Each out:Item is filled through the index intCtr6.
                                    ' Descriptions, CASC products, marks and certificate
                                    ' descriptions hang off that item and are numbered with their
                                    ' own counters.
                                    Case "out:Item"
                                        objOutwardPermit.Outward.Items.Add(New TradEPermit.UC.Item)
                                        objOutwardPermit.Outward.Items(intCtr6).JobNumber = strJobNumber
                                        objOutwardPermit.Outward.Items(intCtr6).CRNumber = strCRNumber
                                        objOutwardPermit.Outward.Items(intCtr6).UserID = strUserID

                                        ' Only the first 50 out:Item elements have their content
                                        ' read, because intCtr6 stops advancing once it reaches
                                        ' 50.
                                        If intCtr6 < 50 Then
                                            Dim objAuditBase As XmlNode

                                            ' Walks the item's children. Each recognised child
                                            ' fills a field of Items(intCtr6) or adds rows below
                                            ' it.
                                            For Each objAuditBase In xmlBaseHeader
                                                xmlBase1 = objAuditBase.ChildNodes

                                                Select Case objAuditBase.Name
                                                    ' The stored sequence comes from the message, while
                                                    ' the child rows below use intCtr6 + 1, which is the
                                                    ' item's position. The two agree only when the
                                                    ' message numbers its items 1, 2, 3 in document
                                                    ' order.
                                                    Case "cbc:ItemSequenceNumeric"
                                                        objOutwardPermit.Outward.Items(intCtr6).SequenceNumber = Convert.ToInt32(objAuditBase.InnerText.Trim)

                                                    Case "cbc:ItemHarmonizedSystemCode"
                                                        ' The HS code is a trimmed copy with no format
                                                        ' check.
                                                        objOutwardPermit.Outward.Items(intCtr6).HSCode = objAuditBase.InnerText.Trim

                                                    Case "cbc:GoodsDescription"
                                                        ' Each cbc:GoodsDescription element becomes one
                                                        ' description row of type "GDS", numbered by intCtr8
                                                        ' from 1 within the item. Its text is cut into
                                                        ' 50-character pieces across Description1 to
                                                        ' Description11. For example, a 120-character text
                                                        ' gives Description1 = characters 1-50, Description2
                                                        ' = characters 51-100 and Description3 = characters
                                                        ' 101-120. At most 550 characters are kept, and
                                                        ' anything beyond that is dropped.
                                                        objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription)
                                                        ' The description row is created empty and filled at
                                                        ' index intCtr8. The Add and the intCtr8 increment
                                                        ' keep that index pointing at the newest row.
                                                        objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).DescriptionType = "GDS"
                                                        objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).JobNumber = strJobNumber
                                                        objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).CRNumber = strCRNumber
                                                        objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).UserID = strUserID

                                                        ' The description row's ItemNumber is the item's
                                                        ' position within this response, not the message's
                                                        ' cbc:ItemSequenceNumeric.
                                                        objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).ItemNumber = intCtr6 + 1

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description1) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1

                                                            If Len(objAuditBase.InnerText.Trim) > 50 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description1 = Mid(objAuditBase.InnerText.Trim, 1, 50)
                                                            Else
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description1 = objAuditBase.InnerText.Trim
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description2) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 51 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description2 = Mid(objAuditBase.InnerText.Trim, 51, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description3) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 101 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description3 = Mid(objAuditBase.InnerText.Trim, 101, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description4) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 151 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description4 = Mid(objAuditBase.InnerText.Trim, 151, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description5) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 201 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description5 = Mid(objAuditBase.InnerText.Trim, 201, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description6) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 251 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description6 = Mid(objAuditBase.InnerText.Trim, 251, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description7) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 301 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description7 = Mid(objAuditBase.InnerText.Trim, 301, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description8) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 351 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description8 = Mid(objAuditBase.InnerText.Trim, 351, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description9) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 401 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description9 = Mid(objAuditBase.InnerText.Trim, 401, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description10) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 451 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description10 = Mid(objAuditBase.InnerText.Trim, 451, 50)
                                                            End If
                                                        End If

                                                        If Len(objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description11) <= 0 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).SequenceNumber = intCtr8 + 1
                                                            If Len(objAuditBase.InnerText.Trim) > 501 Then
                                                                objOutwardPermit.Outward.Items(intCtr6).ItemDescriptions(intCtr8).Description11 = Mid(objAuditBase.InnerText.Trim, 501, 50)
                                                            End If
                                                        End If

                                                        ' Advances to the next description row. intCtr8 is
                                                        ' cleared when the item ends, so each item's
                                                        ' descriptions start again at sequence 1.
                                                        intCtr8 += 1

                                                    ' The quantity block reads four numbers. Three of
                                                    ' them carry a unit taken from the unitCode
                                                    ' attribute, while the alcohol percent has no unit.
                                                    Case "cac:ItemQuantity"
                                                        Dim objBase As XmlNode

                                                        For Each objBase In xmlBase1
                                                            xmlBase3 = objBase.ChildNodes

                                                            Select Case objBase.Name
                                                                Case "cbc:HarmonizedSystemQuantity"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemQuantity = Convert.ToDouble(objBase.InnerText.Trim)

                                                                    ' Only the first attribute is checked. When unitCode
                                                                    ' is not the first attribute, or there is none, the
                                                                    ' unit stays unset even though the quantity is
                                                                    ' stored. The other quantity elements below read
                                                                    ' Attributes(0) the same way.
                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                Case "cbc:TotalDutiableQuantity"
                                                                    ' The total dutiable quantity and its unit follow
                                                                    ' the same parsing and first-attribute rule as the
                                                                    ' HS quantity.
                                                                    objOutwardPermit.Outward.Items(intCtr6).TotalDutiableQuantity = Convert.ToDouble(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).TotalDutiableUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                Case "cbc:DutiableQuantity"
                                                                    ' The dutiable quantity is read the same way, with
                                                                    ' its unit taken from the first attribute when that
                                                                    ' attribute is unitCode.
                                                                    objOutwardPermit.Outward.Items(intCtr6).DutiableQuantity = Convert.ToDouble(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).DutiableUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                Case "cbc:AlcoholPercent"
                                                                    ' The alcohol percentage is stored as a double with
                                                                    ' no range check, so a value over 100 is kept as
                                                                    ' sent.
                                                                    objOutwardPermit.Outward.Items(intCtr6).AlcoholPercentQuantity = Convert.ToDouble(objBase.InnerText.Trim)

                                                            End Select
                                                        Next

                                                    ' The origin country is a trimmed copy of the
                                                    ' element text.
                                                    Case "cbc:OriginCountry"
                                                        objOutwardPermit.Outward.Items(intCtr6).CountryOrigin = objAuditBase.InnerText.Trim

                                                    ' Only cbc:ItemCIFFOBValue is read from the
                                                    ' transaction value. It is parsed as a double under
                                                    ' the current culture.
                                                    Case "cac:TransactionValue"
                                                        Dim objBase As XmlNode
                                                        For Each objBase In xmlBase1
                                                            Select Case objBase.Name
                                                                Case "cbc:ItemCIFFOBValue"
                                                                    objOutwardPermit.Outward.Items(intCtr6).CIFFOBAmount = Convert.ToDouble(objBase.InnerText.Trim)
                                                            End Select
                                                        Next
                                                    Case "cac:CASCProduct"
                                                        ' intCtr1 is kept across the children of one item
                                                        ' and reset after the item. So up to five
                                                        ' cac:CASCProduct elements are kept per item,
                                                        ' numbered 1 to 5, and further ones are skipped.
                                                        If intCtr1 < 5 Then
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct)
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).JobNumber = strJobNumber
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).CRNumber = strCRNumber
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).UserID = strUserID
                                                            ' ItemNumber is the item's position, intCtr6 + 1,
                                                            ' not the value of cbc:ItemSequenceNumeric.
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemNumber = intCtr6 + 1
                                                            ' The product's sequence is its position among the
                                                            ' CASC products of this item, from 1 to 5.
                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).SequenceNumber = intCtr1 + 1

                                                            Dim objBase As XmlNode

                                                            For Each objBase In xmlBase1
                                                                xmlBase3 = objBase.ChildNodes

                                                                Select Case objBase.Name
                                                                    Case "cbc:CASCProductCode"
                                                                        ' The product code must come before any
                                                                        ' cac:AdditionalCASCIdentification to be copied into
                                                                        ' the additional rows.
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).CASCProductCode = objBase.InnerText.Trim

                                                                    Case "cbc:CASCProductQuantity"
                                                                        ' The product quantity is parsed as a double. Its
                                                                        ' unit is taken only when the first attribute is
                                                                        ' unitCode.
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).CASCProductQuantity = Convert.ToDouble(objBase.InnerText.Trim)
                                                                        If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).CASCProductUOM = objBase.Attributes(0).Value
                                                                        End If

                                                                    Case "cac:AdditionalCASCIdentification"
                                                                        ' intCtr2 counts additional identifications within
                                                                        ' the current CASC product. Up to 50 are kept, and
                                                                        ' the counter is cleared when the product is
                                                                        ' finished.
                                                                        If intCtr2 < 50 Then
                                                                            Dim objBase2 As XmlNode
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional)
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).JobNumber = strJobNumber
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).CRNumber = strCRNumber
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).UserID = strUserID
                                                                            ' Each additional row carries the item position, the
                                                                            ' parent product's sequence and its own
                                                                            ' AdditionalSequenceNumber. Together these three
                                                                            ' numbers place it under its product.
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).ItemNumber = intCtr6 + 1
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).SequenceNumber = intCtr1 + 1
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).AdditionalSequenceNumber = intCtr2 + 1
                                                                            ' The code is copied from the parent product as read
                                                                            ' so far. The additional rows only carry it when
                                                                            ' cbc:CASCProductCode comes before
                                                                            ' cac:AdditionalCASCIdentification in the product
                                                                            ' element.
                                                                            objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).CASCProductCode = objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).CASCProductCode.Trim

                                                                            For Each objBase2 In xmlBase3
                                                                                xmlBase4 = objBase2.ChildNodes

                                                                                Select Case objBase2.Name
                                                                                    ' Each of the three codes is a trimmed copy. A
                                                                                    ' missing one leaves its property as the new row had
                                                                                    ' it.
                                                                                    Case "cbc:CASCCodeOne"
                                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).CASCCodeOne = objBase2.InnerText.Trim
                                                                                    Case "cbc:CASCCodeTwo"
                                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).CASCCodeTwo = objBase2.InnerText.Trim
                                                                                    Case "cbc:CASCCodeThree"
                                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2).CASCCodeThree = objBase2.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                            ' Advances the additional-row index, so the next
                                                                            ' identification goes to the next row and an end-use
                                                                            ' description can reach the latest row at intCtr2 -
                                                                            ' 1.
                                                                            intCtr2 += 1
                                                                        End If

                                                                    ' The end-use line goes on the additional row read
                                                                    ' most recently within this product. This relies on
                                                                    ' a cac:AdditionalCASCIdentification having come
                                                                    ' earlier in the same product. Only the first
                                                                    ' non-empty cbc:EndUseLine is kept in
                                                                    ' EndUseDescription1.
                                                                    Case "cac:EndUseDescription"
                                                                        Dim objBase2 As XmlNode
                                                                        For Each objBase2 In xmlBase3
                                                                            Select Case objBase2.Name
                                                                                Case "cbc:EndUseLine"
                                                                                    If Len(objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2 - 1).EndUseDescription1) <= 0 Then
                                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCASCProducts(intCtr1).ItemCASCProductAdditionals(intCtr2 - 1).EndUseDescription1 = objBase2.InnerText.Trim
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                            ' Advances to the next CASC product slot and
                                                            ' restarts the additional-row numbering for it.
                                                            intCtr1 += 1
                                                            intCtr2 = 0
                                                        End If

                                                    ' Brand name and model description are plain trimmed
                                                    ' copies on the item.
                                                    Case "cbc:BrandName"
                                                        objOutwardPermit.Outward.Items(intCtr6).BrandName = objAuditBase.InnerText.Trim

                                                    Case "cbc:ModelDescription"
                                                        objOutwardPermit.Outward.Items(intCtr6).ModelDescription = objAuditBase.InnerText.Trim
                                                    Case "cbc:DangerousGoodsIndicator"
                                                        ' Only the exact lowercase text "true" sets "Y".
                                                        ' "True", "1" or "false" leave
                                                        ' DangerousGoodsIndicator as it was, and nothing
                                                        ' here writes a negative value.
                                                        If objAuditBase.InnerText.Trim = "true" Then
                                                            objOutwardPermit.Outward.Items(intCtr6).DangerousGoodsIndicator = "Y"
                                                        End If
                                                    ' Pack counts are read as integers, so "2.0" throws
                                                    ' FormatException. Each unit is taken from the first
                                                    ' attribute when that attribute is unitCode.
                                                    Case "cac:PackingDescription"
                                                        Dim objBase As XmlNode
                                                        For Each objBase In xmlBase1
                                                            Select Case objBase.Name
                                                                Case "cbc:OuterPackQuantity"
                                                                    objOutwardPermit.Outward.Items(intCtr6).OuterPackQuantity = Convert.ToInt32(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).OuterPackUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                ' The in-pack, inner-pack and inmost-pack counts
                                                                ' follow the same integer and unit rule as the outer
                                                                ' pack.
                                                                Case "cbc:InPackQuantity"
                                                                    objOutwardPermit.Outward.Items(intCtr6).InPackQuantity = Convert.ToInt32(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).InPackUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                Case "cbc:InnerPackQuantity"
                                                                    objOutwardPermit.Outward.Items(intCtr6).InnerPackQuantity = Convert.ToInt32(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).InnerPackUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                Case "cbc:InmostPackQuantity"
                                                                    objOutwardPermit.Outward.Items(intCtr6).InmostPackQuantity = Convert.ToInt32(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).InmostPackUOM = objBase.Attributes(0).Value
                                                                    End If
                                                            End Select
                                                        Next
                                                    Case "cac:ShippingMarksInformation"
                                                        ' intCtr3 counts the marks within the current item;
                                                        ' a cac:ShippingMarksInformation element is read
                                                        ' while it is below 31.
                                                        If intCtr3 < 31 Then
                                                            Dim objBase As XmlNode
                                                            For Each objBase In xmlBase1
                                                                Select Case objBase.Name
                                                                    Case "cbc:ShippingMarks"
                                                                        ' intCtr3 is not reset between
                                                                        ' cac:ShippingMarksInformation elements within one
                                                                        ' item, so marks are numbered continuously across
                                                                        ' them. Each mark row is stamped with the item's
                                                                        ' position and its own sequence.
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers)
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers(intCtr3).JobNumber = strJobNumber
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers(intCtr3).CRNumber = strCRNumber
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers(intCtr3).UserID = strUserID
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers(intCtr3).ItemNumber = intCtr6 + 1
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers(intCtr3).SequenceNumber = intCtr3 + 1
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemMarksAndNumbers(intCtr3).MarksAndNumbers = objBase.InnerText.Trim
                                                                        ' Advances the mark index for the next
                                                                        ' cbc:ShippingMarks. Per-item counters are cleared
                                                                        ' when the item ends.
                                                                        intCtr3 += 1

                                                                End Select
                                                            Next

                                                        End If
                                                    ' Current lot number, previous lot number and
                                                    ' marking are plain trimmed copies on the item.
                                                    Case "cac:LotIdentification"
                                                        Dim objBase As XmlNode
                                                        For Each objBase In xmlBase1
                                                            Select Case objBase.Name
                                                                Case "cbc:CurrentLotNumber"
                                                                    objOutwardPermit.Outward.Items(intCtr6).CurrentLotNumber = objBase.InnerText.Trim
                                                                Case "cbc:PreviousLotNumber"
                                                                    objOutwardPermit.Outward.Items(intCtr6).PreviousLotNumber = objBase.InnerText.Trim
                                                                Case "cbc:Marking"
                                                                    objOutwardPermit.Outward.Items(intCtr6).Marking = objBase.InnerText.Trim
                                                            End Select
                                                        Next

                                                    ' The inward and outward house document numbers are
                                                    ' each trimmed copies on the item.
                                                    Case "cbc:InHAWBHUCRHBLNumber"
                                                        objOutwardPermit.Outward.Items(intCtr6).InHAWBHUCRHBLNumber = objAuditBase.InnerText.Trim
                                                    Case "cbc:OutHAWBHUCRHBLNumber"
                                                        objOutwardPermit.Outward.Items(intCtr6).OutHAWBHUCRHBLNumber = objAuditBase.InnerText.Trim
                                                    ' The item certificate fills
                                                    ' Items(intCtr6).ItemCertificate: quantity, value,
                                                    ' description blocks, dates, textile and quota
                                                    ' fields, invoice details, origin criteria, HS code
                                                    ' and content percent.
                                                    Case "cac:ItemCertificate"
                                                        Dim objBase As XmlNode
                                                        For Each objBase In xmlBase1
                                                            xmlBase3 = objBase.ChildNodes

                                                            Select Case objBase.Name
                                                                Case "cbc:ItemCertificateQuantity"
                                                                    ' The certificate quantity is a double, and its unit
                                                                    ' comes from the first attribute when that attribute
                                                                    ' is unitCode.
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemCertificateQuantity = Convert.ToDouble(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemCertificateUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                Case "cbc:ItemValue"
                                                                    ' The item value is parsed as a double under the
                                                                    ' current culture.
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemValue = Convert.ToDouble(objBase.InnerText.Trim)

                                                                Case "cac:ItemCertificateDescription"
                                                                    ' At most ten description blocks of type "CDS" are
                                                                    ' kept per item certificate, numbered 1 to 10.
                                                                    ' intCtr2 is reset once the cac:ItemCertificate
                                                                    ' element is finished.
                                                                    If intCtr2 < 10 Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions.Add(New TradEPermit.UC.ItemCertificateDescription)
                                                                        ' Each description block is stamped and numbered on
                                                                        ' creation. Its lines are then placed by the loop
                                                                        ' below.
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).JobNumber = strJobNumber
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).CRNumber = strCRNumber
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).UserID = strUserID
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).DescriptionType = "CDS"
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).SequenceNumber = intCtr2 + 1
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).ItemNumber = intCtr6 + 1

                                                                        Dim objBase2 As XmlNode
                                                                        For Each objBase2 In xmlBase3
                                                                            ' Up to five cbc:Line values are kept per
                                                                            ' description block, each placed in the first empty
                                                                            ' slot. A sixth line is dropped.
                                                                            If objBase2.Name.Equals("cbc:Line") Then
                                                                                If Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description1.Trim) = 0 Then
                                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description1 = objBase2.InnerText.Trim
                                                                                ElseIf Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description2.Trim) = 0 Then
                                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description2 = objBase2.InnerText.Trim
                                                                                ElseIf Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description3.Trim) = 0 Then
                                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description3 = objBase2.InnerText.Trim
                                                                                ElseIf Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description4.Trim) = 0 Then
                                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description4 = objBase2.InnerText.Trim
                                                                                ElseIf Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description5.Trim) = 0 Then
                                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemDescriptions(intCtr2).Description5 = objBase2.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                        Next
                                                                        ' Advances to the next description block within this
                                                                        ' certificate.
                                                                        intCtr2 += 1
                                                                    End If

                                                                ' The manufacturing cost date is read as yyyyMMdd
                                                                ' from the first eight characters. A shorter value
                                                                ' throws ArgumentOutOfRangeException.
                                                                Case "cbc:ManufacturerCostDate"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ManufacturingCostDate = New Date(Convert.ToInt32(objBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objBase.InnerText.Trim.Substring(6, 2)))

                                                                ' The textile category code is a trimmed copy. The
                                                                ' quota quantity below is a double with its unit
                                                                ' taken from the first attribute.
                                                                Case "cbc:TextileCategoryCode"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.TextileCategoryCode = objBase.InnerText.Trim
                                                                Case "cbc:TextileQuotaQuantity"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.TextileQuotaQuantity = Convert.ToDouble(objBase.InnerText.Trim)

                                                                    If objBase.Attributes.Count > 0 AndAlso objBase.Attributes(0).Name = "unitCode" Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.TextileQuotaUOM = objBase.Attributes(0).Value
                                                                    End If

                                                                ' The invoice number is a trimmed copy. The invoice
                                                                ' date that follows uses the same eight-character
                                                                ' yyyyMMdd reading as the other dates.
                                                                Case "cbc:ItemInvoiceNumber"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemInvoiceNumber = objBase.InnerText.Trim

                                                                Case "cbc:ItemInvoiceDate"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ItemInvoiceDate = New Date(Convert.ToInt32(objBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objBase.InnerText.Trim.Substring(6, 2)))

                                                                Case "cbc:OriginCriterion"
                                                                    ' Up to three origin criteria are kept in document
                                                                    ' order. A fourth is dropped, and an empty value
                                                                    ' leaves its slot free for the next one.
                                                                    If Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.OriginCriterion1) = 0 Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.OriginCriterion1 = objBase.InnerText.Trim
                                                                    ElseIf Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.OriginCriterion2) = 0 Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.OriginCriterion2 = objBase.InnerText.Trim
                                                                    ElseIf Len(objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.OriginCriterion3) = 0 Then
                                                                        objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.OriginCriterion3 = objBase.InnerText.Trim
                                                                    End If

                                                                ' This certificate HS code is stored apart from the
                                                                ' item's own HSCode read from
                                                                ' cbc:ItemHarmonizedSystemCode.
                                                                Case "cbc:HarmonizedSystemCode"
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.CertificateHSCode = objBase.InnerText.Trim
                                                                Case "cbc:ContentPercent"
                                                                    ' This must be a whole number. A decimal percentage
                                                                    ' throws FormatException.
                                                                    objOutwardPermit.Outward.Items(intCtr6).ItemCertificate.ContentPercent = Convert.ToInt32(objBase.InnerText.Trim)
                                                            End Select
                                                        Next
                                                        ' Clears the description-block count once the
                                                        ' certificate is done, so a second
                                                        ' cac:ItemCertificate in the same item numbers its
                                                        ' blocks from 1 again.
                                                        intCtr2 = 0
                                                    ' The tariff block fills the preferential code, the
                                                    ' goods and services tax, the excise duty and the
                                                    ' customs duty on the item.
                                                    Case "cac:Tariff"
                                                        Dim objBase As XmlNode
                                                        For Each objBase In xmlBase1
                                                            xmlBase3 = objBase.ChildNodes

                                                            Select Case objBase.Name
                                                                ' The element is matched by the exact spelling
                                                                ' cbc:PerferentialCode, and its value is stored in
                                                                ' PreferentialCode.
                                                                Case "cbc:PerferentialCode"
                                                                    objOutwardPermit.Outward.Items(intCtr6).PreferentialCode = objBase.InnerText.Trim

                                                                Case "cac:GoodsAndServicesTax"
                                                                    Dim objBase2 As XmlNode
                                                                    For Each objBase2 In xmlBase3
                                                                        Select Case objBase2.Name
                                                                            Case "cbc:GoodsAndServicesTaxPercent"
                                                                                ' The tax percent is read as an integer, so a rate
                                                                                ' such as "7.5" throws FormatException and aborts
                                                                                ' the save. The amount beside it accepts decimals.
                                                                                objOutwardPermit.Outward.Items(intCtr6).GoodsServicesTaxPercent = Convert.ToInt32(objBase2.InnerText.Trim)
                                                                            ' The tax amount is parsed as a double under the
                                                                            ' current culture.
                                                                            Case "cbc:GoodsAndServicesTaxAmount"
                                                                                objOutwardPermit.Outward.Items(intCtr6).GoodsServicesTaxAmount = Convert.ToDouble(objBase2.InnerText.Trim)
                                                                        End Select
                                                                    Next
                                                                ' The excise duty reads a rate, a unit and an
                                                                ' amount. Rate and amount are doubles, and the unit
                                                                ' is a trimmed string.
                                                                Case "cac:ExciseDuty"
                                                                    Dim objBase2 As XmlNode
                                                                    For Each objBase2 In xmlBase3
                                                                        Select Case objBase2.Name
                                                                            Case "cbc:DutyRate"
                                                                                objOutwardPermit.Outward.Items(intCtr6).ExciseDutyRateValue = Convert.ToDouble(objBase2.InnerText.Trim)
                                                                            Case "cbc:DutyRateUnit"
                                                                                objOutwardPermit.Outward.Items(intCtr6).ExciseDutyRateUOM = objBase2.InnerText.Trim
                                                                            Case "cbc:DutyAmount"
                                                                                objOutwardPermit.Outward.Items(intCtr6).ExciseDutyRateAmount = Convert.ToDouble(objBase2.InnerText.Trim)
                                                                        End Select
                                                                    Next
                                                                ' The customs duty has the same three children as
                                                                ' the excise duty and fills the CustomsDuty fields.
                                                                Case "cac:CustomsDuty"
                                                                    Dim objBase2 As XmlNode

                                                                    For Each objBase2 In xmlBase3
                                                                        Select Case objBase2.Name
                                                                            Case "cbc:DutyRate"
                                                                                objOutwardPermit.Outward.Items(intCtr6).CustomsDutyRateValue = Convert.ToDouble(objBase2.InnerText.Trim)
                                                                            Case "cbc:DutyRateUnit"
                                                                                objOutwardPermit.Outward.Items(intCtr6).CustomsDutyRateUOM = objBase2.InnerText.Trim
                                                                            Case "cbc:DutyAmount"
                                                                                objOutwardPermit.Outward.Items(intCtr6).CustomsDutyRateAmount = Convert.ToDouble(objBase2.InnerText.Trim)
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next

                                                End Select
                                            Next
                                            ' Per-item counters are cleared here, so the next
                                            ' out:Item starts its CASC products, additional CASC
                                            ' rows, shipping marks, certificate descriptions and
                                            ' goods descriptions at index 0.
                                            intCtr1 = 0
                                            intCtr2 = 0
                                            intCtr3 = 0
                                            intCtr8 = 0
                                            ' Moves to the next item slot. Together with the
                                            ' per-item resets, this keeps every child counter
                                            ' aligned with the new item.
                                            intCtr6 += 1
                                        End If
                                    ' The summary fields are totals copied as sent. None of them
                                    ' is checked against the sums of the items read above.
                                    Case "out:Summary"
                                        Dim objAuditBase As XmlNode
                                        For Each objAuditBase In xmlBaseHeader
                                            xmlBase1 = objAuditBase.ChildNodes

                                            Select Case objAuditBase.Name
                                                ' The count is stored as sent and is not compared
                                                ' with the number of out:Item elements read above.
                                                Case "cbc:NumberOfItems"
                                                    objOutwardPermit.Outward.Summary.NumberOfItems = Convert.ToInt32(objAuditBase.InnerText.Trim)
                                                Case "cbc:TotalCIFFOBValue"
                                                    ' The total CIF/FOB value is a double under the
                                                    ' current culture. An empty element throws
                                                    ' FormatException.
                                                    objOutwardPermit.Outward.Summary.TotalCIFFOBAmount = Convert.ToDouble(objAuditBase.InnerText.Trim)
                                                Case "cbc:TotalOuterPack"
                                                    objOutwardPermit.Outward.Summary.TotalOuterPackValue = Convert.ToDouble(objAuditBase.InnerText.Trim)

                                                    ' The same first-attribute rule applies as for the
                                                    ' item quantities.
                                                    If objAuditBase.Attributes.Count > 0 AndAlso objAuditBase.Attributes(0).Name = "unitCode" Then
                                                        objOutwardPermit.Outward.Summary.TotalOuterPackUOM = objAuditBase.Attributes(0).Value
                                                    End If

                                                Case "cbc:TotalGrossWeight"
                                                    ' The total gross weight is a double, and its unit
                                                    ' comes from the first attribute when that attribute
                                                    ' is unitCode.
                                                    objOutwardPermit.Outward.Summary.TotalGrossWeightValue = Convert.ToDouble(objAuditBase.InnerText.Trim)

                                                    If objAuditBase.Attributes.Count > 0 AndAlso objAuditBase.Attributes(0).Name = "unitCode" Then
                                                        objOutwardPermit.Outward.Summary.TotalGrossWeightUOM = objAuditBase.Attributes(0).Value
                                                    End If
                                            End Select
                                        Next
                                    Case Else
                                End Select
                            Next
                            ' The counters are cleared after the whole declaration, so any
                            ' following top-level node starts them from zero.
                            intCtr1 = 0
                            intCtr7 = 0
                            intCtr9 = 0
                            intCtr6 = 0
                            intCtr8 = 0
                        ' This branch only sets the two local dates. They are used after the loop,
                        ' when the message record is updated.
                        Case "cac:OriginalDateDetails"
                            Dim objAuditBase As XmlNode

                            ' Walks the children of the date details. Text nodes and unknown
                            ' elements match no Case.
                            For Each objAuditBase In xmlBase
                                xmlBase1 = objAuditBase.ChildNodes

                                Select Case objAuditBase.Name
                                    Case "cbc:DateReceived"
                                        ' This uses the same fixed yyyyMMddHHmmss layout as
                                        ' cbc:SubmissionDatetime. If cbc:DateReceived is absent,
                                        ' datReceived keeps the default Date value, and that value
                                        ' is later written to DateReceived unchanged.
                                        datReceived = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    ' The submission date uses the same fourteen-character layout.
                                    ' When it is absent, a substitute is written during the
                                    ' message update below.
                                    Case "cbc:DateSubmitted"
                                        datSubmitted = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                End Select
                            Next

                        Case "cac:Permit"
                            ' Any Permit already on objOutwardPermit is replaced here. Approval
                            ' conditions from an earlier load do not carry over, and a second
                            ' cac:Permit element would start afresh as well.
                            objOutwardPermit.Permit = New TradEPermit.UC.Permit
                            Dim objAuditBase As XmlNode
                            For Each objAuditBase In xmlBase
                                xmlBase1 = objAuditBase.ChildNodes

                                Select Case objAuditBase.Name
                                    ' Permit number and certificate number are trimmed copies on
                                    ' the new Permit.
                                    Case "cbc:PermitNumber"
                                        objOutwardPermit.Permit.PermitNumber = objAuditBase.InnerText.Trim
                                    Case "cbc:CertificateNumber"
                                        objOutwardPermit.Permit.CertificateNumber = objAuditBase.InnerText.Trim
                                    Case "cbc:PermitApprovalDate"
                                        ' Only the first eight characters are used, read as
                                        ' yyyyMMdd. A later cbc:PermitApprovalDatetime overwrites
                                        ' this value.
                                        objOutwardPermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)))
                                    ' The original approval time needs at least fourteen
                                    ' characters, read as yyyyMMddHHmmss and labelled Local.
                                    Case "cbc:OriginalApprovalDatetime"
                                        objOutwardPermit.Permit.OriginalApprovalDate = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    ' The validity period is read from cbc:StartDate and
                                    ' cbc:EndDate children, and any other child is ignored.
                                    Case "cac:PermitValidityPeriod"
                                        Dim objAuditBase2 As XmlNode
                                        For Each objAuditBase2 In xmlBase1
                                            Select Case objAuditBase2.Name
                                                Case "cbc:StartDate"
                                                    ' Start and end dates are read as yyyyMMdd from the
                                                    ' first eight characters. A shorter value throws
                                                    ' ArgumentOutOfRangeException.
                                                    objOutwardPermit.Permit.PermitValidityStartDate = New Date(Convert.ToInt32(objAuditBase2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase2.InnerText.Trim.Substring(6, 2)))
                                                Case "cbc:EndDate"
                                                    objOutwardPermit.Permit.PermitValidityEndDate = New Date(Convert.ToInt32(objAuditBase2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase2.InnerText.Trim.Substring(6, 2)))
                                            End Select
                                        Next
                                    ' The CA approval time is read with the same
                                    ' fourteen-character layout as the other date-time fields.
                                    Case "cbc:CAApprovalDatetime"
                                        objOutwardPermit.Permit.CAApprovalDateTime = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    ' Besides the full date and time, this element also sets the
                                    ' date-only approval date just below.
                                    Case "cbc:PermitApprovalDatetime"
                                        objOutwardPermit.Permit.PermitApprovalDateTime = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                        ' The same element also sets the date-only
                                        ' PermitApprovalDate. When both cbc:PermitApprovalDate and
                                        ' cbc:PermitApprovalDatetime are present, whichever comes
                                        ' later in the document decides PermitApprovalDate.
                                        objOutwardPermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(objAuditBase.InnerText.Trim.Substring(6, 2)))
                                    Case "cac:SCApprovalCondition"
                                        ' Continue For moves on to the next child of cac:Permit,
                                        ' so SC conditions after the twentieth are dropped without
                                        ' notice. intCtr1 runs from 0 to 19 and gives sequence
                                        ' numbers 1 to 20.
                                        If intCtr1 >= 20 Then
                                            Continue For
                                        End If
                                        ' The SC row is created with the parameterless constructor
                                        ' and then stamped with the three identifying values and
                                        ' its sequence.
                                        objOutwardPermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objOutwardPermit.Permit.SCApprovalConditions(intCtr1).JobNumber = strJobNumber
                                        objOutwardPermit.Permit.SCApprovalConditions(intCtr1).CRNumber = strCRNumber
                                        objOutwardPermit.Permit.SCApprovalConditions(intCtr1).UserID = strUserID
                                        objOutwardPermit.Permit.SCApprovalConditions(intCtr1).SequenceNumber = intCtr1 + 1
                                        Dim objAuditBase2 As XmlNode
                                        For Each objAuditBase2 In xmlBase1
                                            Select Case objAuditBase2.Name
                                                ' Agency code and condition code are trimmed copies.
                                                Case "cbc:AgencyCode"
                                                    objOutwardPermit.Permit.SCApprovalConditions(intCtr1).AgencyCode = objAuditBase2.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objOutwardPermit.Permit.SCApprovalConditions(intCtr1).ConditionCode = objAuditBase2.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' The description is stored without Trim, unlike the
                                                    ' neighbouring fields, so any leading and trailing
                                                    ' whitespace inside the element is kept.
                                                    objOutwardPermit.Permit.SCApprovalConditions(intCtr1).ConditionCodeDescription1 = objAuditBase2.InnerText
                                            End Select
                                        Next
                                        ' Advances the SC index, so the next condition goes to the
                                        ' next row.
                                        intCtr1 += 1

                                    Case "cac:CAApprovalCondition"
                                        ' CA conditions have their own counter, intCtr7, so SC and
                                        ' CA conditions are numbered independently, each from 1 up
                                        ' to at most 20.
                                        If intCtr7 >= 20 Then
                                            Continue For
                                        End If
                                        ' The CA row is built with a constructor that takes the
                                        ' three identifying values, and the following lines assign
                                        ' the same values again.
                                        objOutwardPermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition(strJobNumber, strCRNumber, strUserID))
                                        objOutwardPermit.Permit.CAApprovalConditions(intCtr7).JobNumber = strJobNumber
                                        objOutwardPermit.Permit.CAApprovalConditions(intCtr7).CRNumber = strCRNumber
                                        objOutwardPermit.Permit.CAApprovalConditions(intCtr7).UserID = strUserID
                                        objOutwardPermit.Permit.CAApprovalConditions(intCtr7).SequenceNumber = intCtr7 + 1
                                        Dim objAuditBase2 As XmlNode
                                        For Each objAuditBase2 In xmlBase1
                                            Select Case objAuditBase2.Name
                                                Case "cbc:AgencyCode"
                                                    objOutwardPermit.Permit.CAApprovalConditions(intCtr7).AgencyCode = objAuditBase2.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objOutwardPermit.Permit.CAApprovalConditions(intCtr7).ConditionCode = objAuditBase2.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' The CA condition description is stored untrimmed,
                                                    ' the same as the SC one.
                                                    objOutwardPermit.Permit.CAApprovalConditions(intCtr7).ConditionCodeDescription1 = objAuditBase2.InnerText
                                            End Select
                                        Next
                                        ' Advances the CA index for the next condition.
                                        intCtr7 += 1
                                End Select
                            Next
                    End Select
                    ' These resets run after every top-level node, so a cac:Permit node starts
                    ' counting its SC and CA conditions at 0.
                    intCtr1 = 0
                    intCtr7 = 0
                End If
            End If
        Next

        'Save to Database
        objOutwardPermit.Update()

        'Update Trade Net message
        Dim objTradeNetMessage As New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' "OUTPMT" here, on the header below and in the audit text all name the same message type,
        ' so they must change together.
        objTradeNetMessage.MessageType = "OUTPMT"
        ' MessageType is assigned before LoadRecord. The header below follows the same order.
        objTradeNetMessage.LoadRecord()

        ' A Date that was never assigned equals Nothing, the default Date. So a response without
        ' cbc:DateSubmitted stores CalnoRixConstant.MinDate instead. datReceived gets no such
        ' substitution.
        If datSubmitted = Nothing Then
            objTradeNetMessage.DateSubmitted = CalnoRixConstant.MinDate
        Else
            objTradeNetMessage.DateSubmitted = datSubmitted
        End If
        objTradeNetMessage.PermitPrintIndicator = objTradeNetMessage.PermitPrintIndicator
        objTradeNetMessage.DateReceived = datReceived
        ' "R" marks the message as received. DateReceived and DateSubmitted come from
        ' cac:OriginalDateDetails, not from the time of this save.
        objTradeNetMessage.MessageStatus = "R"
        ' Saves the message with status "R" and the two dates taken from the response.
        objTradeNetMessage.Update()

        'Update Header Message Status
        Dim objHeader As New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "OUTPMT"
        ' The header is loaded after its MessageType is set, in the same order as the message
        ' record.
        objHeader.LoadRecord()
        ' Nothing is changed between LoadRecord and Update, so the header is re-saved as loaded.
        objHeader.Update()

        ' The audit entry is written only after the permit, the message and the header updates
        ' have all returned without an exception.
        Dim objReports As New CalnoRix.Reports.Reports
        ' The audit entry reads "Save Document References : " followed by the job number, "/" and
        ' "OUTPMT".
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", "Save Document References : " & strJobNumber & "/" & "OUTPMT")
        ' Releases the reports object once the single audit write is done.
        objReports = Nothing

        ' The caller gets the message object after its Update, with status "R" and the dates set
        ' above.
        saveArchiveOutwardPermit = objTradeNetMessage
    End Function
#End Region

End Class
