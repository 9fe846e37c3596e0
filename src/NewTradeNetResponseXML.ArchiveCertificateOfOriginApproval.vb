Option Explicit On
Imports System.Xml
Imports TradEPermit
Partial Public Class NewTradeNetResponseXML

#Region "COODCI"

    ''' <summary>
    ''' Fills the certificate-of-origin approval passed in from a list of top-level response nodes,
    ''' then saves it and updates the related records. Each node is matched by qualified name, and
    ''' its children are copied either into CertificateOfOrigin (header, certificate, transports,
    ''' parties, supporting documents, items, summary) or into the approval's own Header. After the
    ''' loop, the approval is updated. The COODCI trade message is then loaded, given its dates and
    ''' status R, and updated, and the COODCI header is loaded and updated. One audit line is
    ''' written last.
    ''' </summary>
    Private Shared Function saveArchiveCertificateOfOriginApproval(ByRef objCertificateOfOriginApproval As UC.CertificateOfOriginApproval, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As UC.TradeNetMessage

        ' Shared row counter for several sections in turn. It indexes CertificateDetails inside
        ' coo:Certificate, Transports inside coo:Transport and SCApprovalConditions inside
        ' coo:Approval. Every section that raises it clears it again on exit, so it is 0 whenever
        ' one of those sections starts. Because it is also the list index, the list it indexes
        ' must hold exactly that many rows before each Add.
        Dim intCtrApproval As Integer = 0

        ' Position of the current kept item. It is the index into CertificateOfOrigin.Items, and
        ' plus one it is the ItemNumber written on that item's marks and description rows. It
        ' grows only when a coo:Item is kept, and it returns to 0 after each
        ' coo:OriginalApplication.
        Dim intCtrItems As Integer = 0
        ' Index into the current item's ItemMarksAndNumbers, and the source of each mark's
        ' SequenceNumber. The cap of 10 is tested when a cac:ShippingMarksInformation element
        ' begins, not for each mark. Once an element is entered, every cbc:ShippingMarks inside it
        ' is added, and a later element is skipped only when the count has already reached 10.
        Dim intCtrMarks As Integer = 0
        ' Index into the current item's ItemCertificate.ItemDescriptions, and the source of each
        ' description's SequenceNumber. It is cleared when each kept item finishes, so the cap of
        ' ten applies per item.
        Dim intCtrCtfDesc As Integer = 0
        ' Counts supporting documents over the whole call. Nothing in this method resets it, so
        ' the cap of ten applies across every cac:SupportingDocumentReference in the message, even
        ' when they sit under different coo:OriginalApplication elements.
        Dim intCtrSupportDoc As Integer = 0
        Dim intCtrApprovalDetail As Integer = 0

        Dim intCtrTransport As Integer = 0
        ' Unlike the other row counters, this one has no cap. Every cbc:Line under every
        ' cac:CertificateAdditionalInformation adds a remark row.
        Dim intCtrHeaderRemarks As Integer = 0

        ' Both dates keep the default Date value unless cbc:DateSubmitted or cbc:DateReceived is
        ' found under cac:OriginalDateDetails. They are not written to the approval; they are used
        ' only after the loop, on the trade message.
        Dim datDateSubmitted As Date
        Dim datDateReceived As Date
        ' One name variable serves every nesting level. Each loop overwrites it before its own
        ' Select Case, so once an inner loop returns, the value no longer names the outer node.
        ' This does not matter because the outer Select has already chosen its branch by then.
        Dim strNodeName As String
        ' Each list holds the ChildNodes of the node at one depth: xmlChild for a top-level node,
        ' xmlGrandChild1 for its child, and so on down five levels. Each is reassigned at the top
        ' of a loop body, before that node's children are walked.
        Dim xmlChild, xmlGrandChild1, xmlGrandChild2, xmlGrandChild3, xmlGrandChild4, xmlGrandChild5 As XmlNodeList
        Dim xmlTraverseNode As XmlNode
        ' Created only after the loop, for the single audit write at the end.
        Dim objAudit As CalnoRix.Reports.Reports
        Dim objHeader As UC.Header
        ' A fresh Party object is created for each recognised party element. It is appended to
        ' CertificateOfOrigin.Parties only after all of that element's children are read, so a
        ' party with no recognised children is still added, carrying only its keys and type.
        Dim objParty As UC.Party
        ' Created anew for each coo:Approval element with the three keys. In this method it
        ' receives only the approval date.
        Dim objPermit As UC.Permit

        ' Loop variables, one per depth to match the node lists above, so no two nested For Each
        ' loops share a control variable.
        Dim xmlNodeChild, xmlNodeGrandChild1, xmlNodeGrandChild2, xmlNodeGrandChild3, xmlNodeGrandChild4, xmlNodeGrandChild5 As XmlNode

        ' Built only after the loop. It is returned to the caller once its dates and status are
        ' updated.
        Dim objTradeNetMessage As UC.TradeNetMessage
        ' Top-level elements are handled in document order. A section that appears twice is read
        ' twice, and its counters continue or restart as noted at each reset.
        For Each xmlTraverseNode In xmlBase2

            ' The child list is taken before the name test, so it is ready for whichever section
            ' branch runs below.
            xmlChild = xmlTraverseNode.ChildNodes
            ' A node whose Name is empty is skipped entirely. Every other node goes through the
            ' name match below.
            If xmlTraverseNode.Name.Length > 0 Then
                strNodeName = xmlTraverseNode.Name
                ' Name is the qualified name with its prefix, such as "coo:Approval". Matching
                ' therefore depends on the exact prefixes the sender uses, not on namespace URIs.
                ' The same element under another prefix falls through every Case and is ignored.
                Select Case strNodeName
                    ' Text nodes get their own empty Case, but any name not listed is ignored in
                    ' the same way because there is no Case Else.
                    Case "#text"
                    ' The original application carries the submitted certificate content. Its
                    ' children are matched one by one in document order, and each recognised child
                    ' fills its own part of CertificateOfOrigin. Several sections rely on the
                    ' counters having been cleared by the section that ran before them.
                    Case "coo:OriginalApplication"
                        ' Each direct child of the application is dispatched by its qualified
                        ' name. Text nodes and unlisted names fall through without effect.
                        For Each xmlNodeChild In xmlChild
                            xmlGrandChild1 = xmlNodeChild.ChildNodes
                            strNodeName = xmlNodeChild.Name
                            Select Case strNodeName
                                Case "#text"
                                ' Header fields are plain assignments on
                                ' CertificateOfOrigin.Header, so if an element appears twice, the
                                ' later value replaces the earlier one. Only cbc:ApplicationType
                                ' and cbc:IssuingAuthorityID depend on what was stored before
                                ' them.
                                Case "coo:Header"
                                    For Each xmlNodeGrandChild1 In xmlGrandChild1
                                        xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                                        strNodeName = xmlNodeGrandChild1.Name
                                        ' This runs for every child of coo:Header, text nodes
                                        ' included, before the branch is chosen. DeclarantID
                                        ' therefore already holds strRecipientID by the time
                                        ' cbc:IssuingAuthorityID is reached.
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarantID = strRecipientID
                                        Select Case strNodeName
                                            Case "#text"

                                            ' Stored as trimmed text. An empty element stores an
                                            ' empty string rather than leaving the field
                                            ' untouched.
                                            Case "cbc:MessageReference"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.MessageReference = xmlNodeGrandChild1.InnerText.Trim

                                            ' The unique reference is spread over three header
                                            ' fields. Each part is assigned from its trimmed text
                                            ' without being parsed here, and children with other
                                            ' names are ignored.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"
                                                        Case "cbc:ID"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Header.UCRID = xmlNodeGrandChild2.InnerText.Trim
                                                        Case "cbc:Date"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Header.UCRDate = xmlNodeGrandChild2.InnerText.Trim
                                                        Case "cbc:SequenceNumeric"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Header.UCRSequence = xmlNodeGrandChild2.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cbc:IssuingAuthorityID"
                                                ' Because DeclarantID was just set from
                                                ' strRecipientID, this branch stores the authority
                                                ' ID only when the recipient ID passed in has no
                                                ' characters. Len of Nothing is 0 in Visual Basic,
                                                ' so a Nothing recipient counts as empty here.
                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarantID) <= 0 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Header.IssuingAuthorityID = xmlNodeGrandChild1.InnerText.Trim
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The same reference is written both to the trade
                                                ' message and to the header as MessageType.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.MessageType = xmlNodeGrandChild1.InnerText.Trim
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.MessageType = xmlNodeGrandChild1.InnerText.Trim
                                            ' When this element comes before cbc:ApplicationType
                                            ' in document order, its non-empty value stops
                                            ' ApplicationType from being stored.
                                            Case "cbc:DeclarationType"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarationType = xmlNodeGrandChild1.InnerText.Trim
                                            Case "cbc:ApplicationType"
                                                ' This depends on element order. ApplicationType is
                                                ' skipped only when cbc:DeclarationType came earlier
                                                ' in the header. If DeclarationType comes later,
                                                ' both values are stored.
                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarationType) <= 0 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Header.ApplicationType = xmlNodeGrandChild1.InnerText.Trim
                                                End If
                                            Case "cbc:DeclarationIndicator"
                                                ' Convert.ToBoolean accepts only "True" or "False"
                                                ' in any letter case. A value such as "1", "0" or
                                                ' "Y" throws FormatException.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarationIndicator = Convert.ToBoolean(xmlNodeGrandChild1.InnerText.Trim)

                                            ' Copied as trimmed text. A missing element leaves
                                            ' whatever value the header already held.
                                            Case "cbc:PreviousPermitNumber"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.PreviousPermitNumber = xmlNodeGrandChild1.InnerText.Trim

                                            ' Only cbc:Line children are read. The Select has no
                                            ' text case because any name other than cbc:Line
                                            ' already falls through.
                                            Case "cac:CertificateAdditionalInformation"
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "cbc:Line"
                                                            ' Each cbc:Line becomes one remark row. Other
                                                            ' children do not use up a sequence number.
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Add(New UC.HeaderRemarks)
                                                            ' Count - 1 is the index of the row added on the
                                                            ' line before. The fields below are therefore set on
                                                            ' the new remark, however many rows the list held
                                                            ' before this call.
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).UserID = strUserID
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).Remarks = xmlNodeGrandChild2.InnerText.Trim
                                                            ' Numbering is 1-based and is never reset in this
                                                            ' method. Three lines give sequences 1, 2 and 3, and
                                                            ' a second CertificateAdditionalInformation block
                                                            ' carries on from 4.
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).SequenceNumber = intCtrHeaderRemarks + 1
                                                            intCtrHeaderRemarks = intCtrHeaderRemarks + 1
                                                    End Select
                                                Next
                                            Case "cbc:SubmissionDatetime"
                                                ' The text must be at least 14 digits in the form
                                                ' yyyyMMddHHmmss. Positions 0-3 are the year, 4-5
                                                ' the month, 6-7 the day, 8-9 the hour, 10-11 the
                                                ' minute and 12-13 the second. A shorter value
                                                ' throws ArgumentOutOfRangeException from Substring,
                                                ' and non-digits throw FormatException. An
                                                ' out-of-range month, day or hour throws from the
                                                ' Date constructor. Any characters after the
                                                ' fourteenth are ignored, and the result is marked
                                                ' as local time.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.SubmissionDatetime = New Date(Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                        End Select
                                    Next

                                    ' The counters are cleared at the end of the header, so the
                                    ' next section starts indexing its own list from 0.
                                    intCtrApproval = 0
                                    intCtrCtfDesc = 0

                                Case "coo:Certificate"
                                    ' These two counters are declared inside this Case, so they
                                    ' restart at 0 each time a coo:Certificate element is read.
                                    ' They number the ADD and TRA rows separately, even though
                                    ' both kinds go into the same CertificateDetailsOthers list.
                                    Dim ctrCertDet As Integer = 0
                                    Dim ctrTrans As Integer = 0
                                    ' The certificate's children are matched in document order.
                                    ' Scalar fields are plain assignments, so a repeated element
                                    ' overwrites the earlier value, while list elements add rows
                                    ' up to their caps.
                                    For Each xmlNodeGrandChild1 In xmlGrandChild1
                                        xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                                        strNodeName = xmlNodeGrandChild1.Name
                                        Select Case strNodeName
                                            Case "#text"
                                            ' The job number, CR number and user ID are written
                                            ' onto the Certificate only in this branch. A
                                            ' certificate section without
                                            ' cbc:ApplicationProductType does not set those keys
                                            ' here.
                                            Case "cbc:ApplicationProductType"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.ApplicationProductType = xmlNodeGrandChild1.InnerText.Trim
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.JobNumber = strJobNumber
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CRNumber = strCRNumber
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.UserID = strUserID
                                            ' Parsed with Convert.ToInt32, so a four-digit year
                                            ' string becomes that number. Empty or non-numeric
                                            ' text throws FormatException, which ends the method
                                            ' before anything is saved.
                                            Case "cbc:EntryYear"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.EntryYear = Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim)
                                            Case "cbc:GSPDonorCountry"
                                                ' The donor country and currency code are stored as
                                                ' trimmed text, and a repeated element overwrites
                                                ' the earlier value.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.GSPDonorCountry = xmlNodeGrandChild1.InnerText.Trim

                                            Case "cac:CertificateDetail"
                                                ' Only the first two CertificateDetail elements are
                                                ' kept; a third and later ones are skipped without
                                                ' error. The counter is used as the list position,
                                                ' which assumes CertificateDetails was empty when
                                                ' this section began.
                                                If intCtrApproval < 2 Then
                                                    ' The new row is written through intCtrApproval
                                                    ' rather than through Count - 1. The two agree only
                                                    ' when the list held intCtrApproval rows before this
                                                    ' Add.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails.Add(New UC.CertificateDetails)
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(intCtrApproval).JobNumber = strJobNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(intCtrApproval).CRNumber = strCRNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(intCtrApproval).UserID = strUserID

                                                    ' The detail's children are matched by name. Text
                                                    ' nodes and unlisted names fall through the Select
                                                    ' without a case.
                                                    For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                        strNodeName = xmlNodeGrandChild2.Name
                                                        Select Case strNodeName
                                                            Case "cbc:SequenceNumeric"
                                                                ' The sequence number is taken from the XML, not
                                                                ' from the counter. A missing or non-numeric value
                                                                ' throws or leaves the field at its default.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(intCtrApproval).SequenceNumber = Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim)
                                                            Case "cbc:CertificateType"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(intCtrApproval).CertificateType = xmlNodeGrandChild2.InnerText.Trim
                                                            ' Parsed as a whole number, so "3" becomes 3. A
                                                            ' decimal form such as "3.0" throws FormatException.
                                                            Case "cbc:CopiesNumeric"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(intCtrApproval).CopiesNumeric = Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim)
                                                        End Select

                                                    Next
                                                    ' The counter advances once per kept detail, after
                                                    ' its children are read. The second detail therefore
                                                    ' writes to index 1, and the cap check sees 2 after
                                                    ' it.
                                                    intCtrApproval = intCtrApproval + 1
                                                End If

                                            Case "cbc:PreferenceContentPercent"
                                                ' Convert.ToInt32 accepts whole numbers only. A
                                                ' value such as "45.5" throws FormatException, and
                                                ' so does an empty element.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.PreferenceContentPercent = Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim)

                                            Case "cbc:CurrencyCode"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CurrencyCode = xmlNodeGrandChild1.InnerText.Trim

                                            ' Each cbc:AdditionalCertificateDetails element
                                            ' becomes one ADD row, up to five per coo:Certificate
                                            ' element. A sixth and later ones are skipped without
                                            ' error. The sequence is ctrCertDet + 1, so three
                                            ' elements give ADD 1, 2 and 3.
                                            Case "cbc:AdditionalCertificateDetails"
                                                If ctrCertDet < 5 Then
                                                    ' Rows are reached through Count - 1 after the Add.
                                                    ' ADD and TRA rows therefore land at the end of the
                                                    ' shared list, however many rows it already held.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Add(New UC.CertificateDetailsOthers)
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = ctrCertDet + 1
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNodeGrandChild1.InnerText.Trim
                                                    ' The DetailsType code tells ADD rows from TRA rows
                                                    ' in the shared list. For elements in the order ADD,
                                                    ' TRA, ADD, the list holds ADD 1, TRA 1 and ADD 2,
                                                    ' in that order.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "ADD"
                                                    ctrCertDet = ctrCertDet + 1
                                                End If

                                            ' Each cbc:TransportDetails element becomes one TRA
                                            ' row. The cap of five per coo:Certificate element is
                                            ' counted by ctrTrans, separately from the ADD cap, so
                                            ' two ADD and seven TRA elements give two ADD rows and
                                            ' five TRA rows.
                                            Case "cbc:TransportDetails"
                                                If ctrTrans < 5 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Add(New UC.CertificateDetailsOthers)
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = ctrTrans + 1
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNodeGrandChild1.InnerText.Trim
                                                    ' TRA rows keep their own sequence through ctrTrans,
                                                    ' which does not depend on how many ADD rows came
                                                    ' before.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "TRA"
                                                    ctrTrans = ctrTrans + 1
                                                End If
                                        End Select
                                    Next
                                    ' The counters are cleared after the certificate section so
                                    ' that the following sections start from 0.
                                    intCtrApproval = 0
                                    intCtrCtfDesc = 0
                                    intCtrMarks = 0


                                ' Only cac:OutwardTransport children are acted on. This Select
                                ' compares the child name directly and has no text case, so any
                                ' other child, text nodes included, is ignored.
                                Case "coo:Transport"
                                    For Each xmlNodeGrandChild1 In xmlGrandChild1
                                        xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes

                                        Select Case xmlNodeGrandChild1.Name

                                            Case "cac:OutwardTransport"
                                                ' The new transport row is written through
                                                ' intCtrApproval, which is 0 when each coo:Transport
                                                ' starts. The index names the new row only when
                                                ' Transports held intCtrApproval rows before this
                                                ' Add.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Transports.Add(New UC.Transport)
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).JobNumber = strJobNumber
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).CRNumber = strCRNumber
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).UserID = strUserID
                                                ' Every transport created here is given the
                                                ' direction OU.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).Direction = "OU"

                                                ' The outward transport's children are read in
                                                ' order. Transport means go down two more levels,
                                                ' while the date, port and country sit directly
                                                ' beneath the transport.
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"
                                                        ' Only cac:TransportMode and cbc:MAWBOUCROBLNumber
                                                        ' are read among the transport means' children;
                                                        ' other children are ignored.
                                                        Case "cac:TransportMeans"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    ' Three transport fields come from the mode element.
                                                                    ' cbc:ModeCode fills TransportModeCode,
                                                                    ' cbc:ConveyanceReferenceNumber fills TransportID
                                                                    ' and cbc:TransportIdentifier fills VesselName. A
                                                                    ' repeated child overwrites the earlier value.
                                                                    Case "cac:TransportMode"
                                                                        For Each xmlNodeGrandChild4 In xmlGrandChild4
                                                                            xmlGrandChild5 = xmlNodeGrandChild4.ChildNodes
                                                                            strNodeName = xmlNodeGrandChild4.Name
                                                                            ' Text nodes are filtered by this If rather than by
                                                                            ' an empty Case. The effect is the same as the text
                                                                            ' cases elsewhere.
                                                                            If strNodeName <> "#text" Then
                                                                                Select Case strNodeName
                                                                                    Case "cbc:ModeCode"
                                                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).TransportModeCode = xmlNodeGrandChild4.InnerText.Trim
                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).TransportID = xmlNodeGrandChild4.InnerText.Trim
                                                                                    Case "cbc:TransportIdentifier"
                                                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).VesselName = xmlNodeGrandChild4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' Copied as trimmed text onto the same transport row
                                                                    ' as the mode fields.
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).MAWBOUCROBLNumber = xmlNodeGrandChild3.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cbc:DepartureDate"
                                                            ' Only the first eight characters are read, as
                                                            ' yyyyMMdd. A shorter value throws, and any time
                                                            ' part after them is ignored.
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).DepartureDate = New Date(Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(6, 2)))
                                                        ' The discharge port and final destination country
                                                        ' are stored as trimmed text on the current
                                                        ' transport row. A repeated element replaces the
                                                        ' earlier value.
                                                        Case "cbc:DischargePort"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).DischargePort = xmlNodeGrandChild2.InnerText.Trim
                                                        Case "cbc:FinalDestinationCountry"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Transports(intCtrApproval).FinalDestinationCountry = xmlNodeGrandChild2.InnerText.Trim
                                                    End Select
                                                Next
                                                ' Advances after each outward transport, so a second
                                                ' cac:OutwardTransport in the same coo:Transport
                                                ' writes to index 1.
                                                intCtrApproval = intCtrApproval + 1

                                        End Select
                                    Next
                                    ' Cleared at the end of the transport section, so a following
                                    ' section that indexes by intCtrApproval starts at 0.
                                    intCtrApproval = 0

                                ' Each recognised party element builds one Party with a two-letter
                                ' type: DT for cac:DeclarantParty, AE for cac:DeclaringAgentParty,
                                ' FW for cac:FreightForwarderParty, CA for
                                ' cac:OutwardCarrierAgentParty, EX for cac:ExporterParty, CN for
                                ' cac:ConsigneeParty and MF for cac:ManufacturerParty. Party
                                ' elements with any other name are ignored.
                                Case "coo:Party"
                                    For Each xmlNodeGrandChild1 In xmlGrandChild1
                                        xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                                        strNodeName = xmlNodeGrandChild1.Name

                                        Select Case strNodeName
                                            Case "#text"
                                            Case "cac:DeclarantParty"
                                                ' The party key is job number, CR number and user ID
                                                ' joined, followed by the two-letter type code. Two
                                                ' parties of the same type in one message therefore
                                                ' get the same key string.
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "DT")
                                                ' The three keys are also set on the Party's own
                                                ' fields after the constructor has received their
                                                ' concatenation.
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "DT"
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        ' For the declarant, the identity number and name
                                                        ' are read from cac:PersonInformation, while
                                                        ' cbc:Telephone sits directly under the party.
                                                        Case "cac:PersonInformation"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"
                                                                    ' Stored as ICNumber by plain assignment, so the
                                                                    ' last cbc:CodeValue in the person information wins.
                                                                    Case "cbc:CodeValue"
                                                                        objParty.ICNumber = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:Name"
                                                                        ' Only the first non-empty cbc:Name is kept for the
                                                                        ' declarant. Later names, and names that are blank
                                                                        ' after Trim, are ignored.
                                                                        If Len(objParty.Name1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 0 Then
                                                                                objParty.Name1 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        ' Taken from the whole trimmed text of the element.
                                                        ' A repeated cbc:Telephone replaces the earlier
                                                        ' number.
                                                        Case "cbc:Telephone"
                                                            objParty.TelephoneNumber = xmlNodeGrandChild2.InnerText.Trim
                                                    End Select
                                                Next
                                                ' Added only after every child has been read, so the
                                                ' object in the list already holds every field that
                                                ' was found.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            ' The declaring agent reads its identifier from
                                            ' cac:PartyIdentification and up to two names from
                                            ' cac:PartyName. This branch reads no address.
                                            Case "cac:DeclaringAgentParty"
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "AE")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "AE"
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"

                                                        ' Only cbc:ID is read. It becomes PartyCRNumber, and
                                                        ' a later cbc:ID overwrites an earlier one.
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNodeGrandChild3.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"
                                                                    Case "cbc:Name" 'Name elements
                                                                        ' The first cbc:Name fills PartyName1 and is cut to
                                                                        ' 50 characters. A 60-character name keeps
                                                                        ' characters 1-50.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild3.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNodeGrandChild3.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        End If

                                                                End Select
                                                            Next

                                                    End Select
                                                Next
                                                ' The agent party joins the list after its
                                                ' identification and names are read.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            ' The freight forwarder follows the same layout and
                                            ' name rules as the declaring agent, with type FW.
                                            Case "cac:FreightForwarderParty"
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "FW")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "FW"

                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"

                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNodeGrandChild3.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"
                                                                    Case "cbc:Name"
                                                                        ' Same 50-character limit on PartyName1 as for the
                                                                        ' declaring agent.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild3.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNodeGrandChild3.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If

                                                                        End If
                                                                End Select
                                                            Next

                                                    End Select
                                                Next
                                                ' Appended after its children are read, as for the
                                                ' other parties.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            ' The outward carrier agent has the same layout as the
                                            ' other agent parties, with type CA. Its inner Selects
                                            ' have no text cases, which changes nothing because
                                            ' text nodes match no listed name.
                                            Case "cac:OutwardCarrierAgentParty"
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "CA")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CA"

                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNodeGrandChild3.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "cbc:Name"
                                                                        ' Same 50-character limit on PartyName1 as for the
                                                                        ' other agent parties.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild3.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(xmlNodeGrandChild3.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If

                                                                        End If
                                                                End Select
                                                            Next

                                                    End Select
                                                Next
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            ' The exporter nests its identification and names one
                                            ' level deeper, inside cac:PartyDetail. Its address
                                            ' lines sit in cac:AddressLine directly under the
                                            ' party.
                                            Case "cac:ExporterParty"
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "EX")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "EX"
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"
                                                        ' Only cac:PartyIdentification and cac:PartyName are
                                                        ' read inside the party detail.
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"

                                                                    ' cbc:ID becomes PartyCRNumber, and a later ID
                                                                    ' overwrites an earlier one.
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNodeGrandChild4 In xmlGrandChild4
                                                                            strNodeName = xmlNodeGrandChild4.Name
                                                                            Select Case strNodeName
                                                                                Case "#text"
                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = xmlNodeGrandChild4.InnerText.Trim
                                                                            End Select
                                                                        Next

                                                                    ' Each cbc:Name is passed to the slot logic below in
                                                                    ' document order.
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNodeGrandChild4 In xmlGrandChild4
                                                                            strNodeName = xmlNodeGrandChild4.Name
                                                                            Select Case strNodeName
                                                                                Case "#text"
                                                                                Case "cbc:Name"
                                                                                    ' Each cbc:Name fills the next empty slot from its
                                                                                    ' own text: PartyName1 takes its first 35
                                                                                    ' characters, PartyName2 the whole text or
                                                                                    ' characters 36-70 of a longer one, and PartyName3
                                                                                    ' characters 71-105 of a text longer than 70.
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(xmlNodeGrandChild4.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName1 = Mid(xmlNodeGrandChild4.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objParty.PartyName1 = xmlNodeGrandChild4.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                        If Len(xmlNodeGrandChild4.InnerText.Trim) > 70 Then
                                                                                            objParty.PartyName2 = Mid(xmlNodeGrandChild4.InnerText.Trim, 36, 35)
                                                                                        ElseIf Len(xmlNodeGrandChild4.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName2 = Mid(xmlNodeGrandChild4.InnerText.Trim, 36, 35)
                                                                                        Else
                                                                                            objParty.PartyName2 = xmlNodeGrandChild4.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                                        If Len(xmlNodeGrandChild4.InnerText.Trim) > 70 Then
                                                                                            objParty.PartyName3 = Mid(xmlNodeGrandChild4.InnerText.Trim, 71, 35)
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next

                                                        Case "cac:AddressLine"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                If strNodeName = "cbc:Line" Then
                                                                    ' Each cbc:Line goes into the first empty address
                                                                    ' slot, up to three; a fourth and later lines are
                                                                    ' dropped. A line that is empty after Trim leaves
                                                                    ' its slot empty, so the next line fills that slot.
                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                        objParty.PartyAddress1 = xmlNodeGrandChild3.InnerText.Trim
                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                        objParty.PartyAddress2 = xmlNodeGrandChild3.InnerText.Trim
                                                                    ElseIf Len(objParty.PartyAddress3) <= 0 Then
                                                                        objParty.PartyAddress3 = xmlNodeGrandChild3.InnerText.Trim
                                                                    End If
                                                                End If
                                                            Next


                                                    End Select
                                                Next
                                                ' The exporter is appended after its details and
                                                ' address lines are read.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            ' The consignee keeps cac:PartyName and
                                            ' cac:AddressLine directly under the party, with no
                                            ' cac:PartyDetail level. There is no identification
                                            ' branch, so PartyCRNumber is not set for it here.
                                            Case "cac:ConsigneeParty"
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "CN")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CN"
                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"

                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"
                                                                    ' The first cbc:Name goes to PartyName1, cut to 35
                                                                    ' characters, so a 40-character name keeps
                                                                    ' characters 1-35 there. A second name fills
                                                                    ' PartyName2. There is no third slot here, so any
                                                                    ' further name is dropped.
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild3.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(xmlNodeGrandChild3.InnerText.Trim) > 70 Then
                                                                                objParty.PartyName2 = Mid(xmlNodeGrandChild3.InnerText.Trim, 36, 35)
                                                                            ElseIf Len(xmlNodeGrandChild3.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName2 = Mid(xmlNodeGrandChild3.InnerText.Trim, 36, 35)
                                                                            Else
                                                                                objParty.PartyName2 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next

                                                        ' Address lines and the city, subentity, postal zone
                                                        ' and country code all come from children of
                                                        ' cac:AddressLine.
                                                        Case "cac:AddressLine"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "cbc:Line"
                                                                        ' The consignee keeps only two address lines, and a
                                                                        ' third and later ones are dropped. A blank line
                                                                        ' leaves its slot free for the next line.
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNodeGrandChild3.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNodeGrandChild3.InnerText.Trim
                                                                        End If
                                                                    ' City, subentity, postal zone and country are plain
                                                                    ' assignments. If an element appears more than once,
                                                                    ' the last occurrence wins.
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNodeGrandChild3.InnerText.Trim
                                                                End Select
                                                            Next

                                                    End Select
                                                Next
                                                ' Appended after its names and address are read.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            ' The manufacturer uses the exporter's cac:PartyDetail
                                            ' layout for its identification and names, and the
                                            ' consignee's cac:AddressLine layout for its address.
                                            ' Its type is MF.
                                            Case "cac:ManufacturerParty"
                                                objParty = New UC.Party(strJobNumber & strCRNumber & strUserID & "MF")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "MF"

                                                For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                    xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                    strNodeName = xmlNodeGrandChild2.Name
                                                    Select Case strNodeName
                                                        Case "#text"

                                                        ' Identification and names are read inside
                                                        ' cac:PartyDetail, as for the exporter.
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                xmlGrandChild4 = xmlNodeGrandChild3.ChildNodes
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "#text"

                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNodeGrandChild4 In xmlGrandChild4
                                                                            strNodeName = xmlNodeGrandChild4.Name
                                                                            Select Case strNodeName
                                                                                Case "#text"
                                                                                ' cbc:ID becomes PartyCRNumber, and the last one
                                                                                ' wins.
                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = xmlNodeGrandChild4.InnerText.Trim
                                                                            End Select
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNodeGrandChild4 In xmlGrandChild4
                                                                            strNodeName = xmlNodeGrandChild4.Name
                                                                            Select Case strNodeName
                                                                                Case "#text"
                                                                                Case "cbc:Name"
                                                                                    ' The same slots as the exporter's, but only two;
                                                                                    ' a third name is not kept.
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(xmlNodeGrandChild4.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName1 = Mid(xmlNodeGrandChild4.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objParty.PartyName1 = xmlNodeGrandChild4.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                        If Len(xmlNodeGrandChild4.InnerText.Trim) > 70 Then
                                                                                            objParty.PartyName2 = Mid(xmlNodeGrandChild4.InnerText.Trim, 36, 35)
                                                                                        ElseIf Len(xmlNodeGrandChild4.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName2 = Mid(xmlNodeGrandChild4.InnerText.Trim, 36, 35)
                                                                                        Else
                                                                                            objParty.PartyName2 = xmlNodeGrandChild4.InnerText.Trim
                                                                                        End If

                                                                                    End If
                                                                            End Select
                                                                        Next

                                                                End Select
                                                            Next


                                                        ' Address data for the manufacturer is read the same
                                                        ' way as for the consignee.
                                                        Case "cac:AddressLine"
                                                            For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                strNodeName = xmlNodeGrandChild3.Name
                                                                Select Case strNodeName
                                                                    Case "cbc:Line"
                                                                        ' As for the consignee, only two address lines are
                                                                        ' kept, filled in order into the first empty slot.
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNodeGrandChild3.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNodeGrandChild3.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNodeGrandChild3.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNodeGrandChild3.InnerText.Trim
                                                                End Select
                                                            Next

                                                    End Select
                                                Next
                                                ' Appended after its identification, names and
                                                ' address are read.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                        End Select
                                    Next


                                Case "cac:SupportingDocumentReference"
                                    ' At most ten supporting documents are kept, and further
                                    ' references are skipped. Sequence numbers run from 1 in the
                                    ' order the kept documents appear.
                                    If intCtrSupportDoc < 10 Then
                                        ' A new SupportingDocRef is built for each kept reference.
                                        ' Its sequence is fixed before the children are read, so
                                        ' the third kept reference gets 3 whatever its DocumentID
                                        ' is.
                                        Dim objSupportDoc As New UC.SupportingDocRef
                                        objSupportDoc.JobNumber = strJobNumber
                                        objSupportDoc.CRNumber = strCRNumber
                                        objSupportDoc.UserID = strUserID
                                        objSupportDoc.SequenceNumber = intCtrSupportDoc + 1
                                        ' Only cbc:DocumentID and cbc:Filename are copied, and a
                                        ' repeated element overwrites the earlier value.
                                        For Each xmlNodeGrandChild1 In xmlGrandChild1
                                            xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                                            strNodeName = xmlNodeGrandChild1.Name
                                            Select Case strNodeName
                                                Case "#text"
                                                Case "cbc:DocumentID"
                                                    objSupportDoc.DocumentID = xmlNodeGrandChild1.InnerText.Trim
                                                Case "cbc:Filename"
                                                    objSupportDoc.FileName = xmlNodeGrandChild1.InnerText.Trim

                                            End Select
                                        Next
                                        ' The document is added only after all its children are
                                        ' read. A reference with no DocumentID or Filename is
                                        ' still added with those fields unset.
                                        objCertificateOfOriginApproval.CertificateOfOrigin.SupportingDocRefs.Add(objSupportDoc)
                                        intCtrSupportDoc = intCtrSupportDoc + 1
                                    End If

                                Case "coo:Item"
                                    ' At most 50 items are kept; the 51st and later coo:Item
                                    ' elements are skipped entirely. The counter is also the list
                                    ' index, which assumes Items was empty when this method began.
                                    If intCtrItems < 50 Then
                                        ' A new Item is added and then written through
                                        ' intCtrItems. The index names the new row only when Items
                                        ' held intCtrItems rows before this Add.
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items.Add(New UC.Item)
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).JobNumber = strJobNumber
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).CRNumber = strCRNumber
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).UserID = strUserID
                                        ' The item's children are matched in document order.
                                        ' Scalar fields are plain assignments, so a repeated
                                        ' element overwrites the earlier value.
                                        For Each xmlNodeGrandChild1 In xmlGrandChild1
                                            xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                                            strNodeName = xmlNodeGrandChild1.Name
                                            Select Case strNodeName
                                                Case "#text"

                                                Case "cbc:ItemSequenceNumeric"
                                                    ' SequenceNumber comes from the XML. The marks and
                                                    ' description rows below take their ItemNumber from
                                                    ' the position counter (intCtrItems + 1) instead. If
                                                    ' the sent sequence is not 1, 2, 3 in document
                                                    ' order, the child rows will not match the item's
                                                    ' SequenceNumber.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).SequenceNumber = Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim)

                                                ' The item's HSCode is stored as trimmed text. It is
                                                ' a different field from cbc:HarmonizedSystemCode
                                                ' under cac:ItemCertificate, which fills
                                                ' CertificateHSCode.
                                                Case "cbc:ItemHarmonizedSystemCode"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).HSCode = xmlNodeGrandChild1.InnerText.Trim

                                                Case "cbc:HarmonizedSystemQuantity"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemQuantity = Convert.ToDouble(xmlNodeGrandChild1.InnerText.Trim)
                                                    ' The unit is stored only when unitCode is the first
                                                    ' attribute of the element. If unitCode comes after
                                                    ' another attribute, ItemUOM stays unset.
                                                    If xmlNodeGrandChild1.Attributes.Count > 0 AndAlso xmlNodeGrandChild1.Attributes(0).Name = "unitCode" Then
                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemUOM = xmlNodeGrandChild1.Attributes(0).Value
                                                    End If

                                                ' Stored as trimmed text, and a repeated element
                                                ' overwrites the earlier value.
                                                Case "cbc:OriginCountry"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).CountryOrigin = xmlNodeGrandChild1.InnerText.Trim

                                                Case "cbc:ItemCIFFOBValue"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).CIFFOBAmount = Convert.ToDouble(xmlNodeGrandChild1.InnerText.Trim)

                                                ' Marks go into the current item's own list and are
                                                ' numbered by intCtrMarks, which starts at 0 for
                                                ' each item.
                                                Case "cac:ShippingMarksInformation"

                                                    If intCtrMarks < 10 Then
                                                        For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                            strNodeName = xmlNodeGrandChild2.Name
                                                            Select Case strNodeName
                                                                Case "#text"
                                                                Case "cbc:ShippingMarks"
                                                                    ' The mark is written through intCtrMarks. The index
                                                                    ' matches the new row only when the item's list held
                                                                    ' intCtrMarks rows before this Add.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers.Add(New UC.ItemMarksAndNumbers)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers(intCtrMarks).JobNumber = strJobNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers(intCtrMarks).CRNumber = strCRNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers(intCtrMarks).UserID = strUserID
                                                                    ' The ItemNumber link is the item's position among
                                                                    ' kept items (first kept item = 1), not its XML
                                                                    ' sequence number.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers(intCtrMarks).ItemNumber = intCtrItems + 1
                                                                    ' Mark sequence numbers run from 1 within each item.
                                                                    ' Two marks under the second kept item get sequences
                                                                    ' 1 and 2, each with ItemNumber 2.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers(intCtrMarks).SequenceNumber = intCtrMarks + 1
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemMarksAndNumbers(intCtrMarks).MarksAndNumbers = xmlNodeGrandChild2.InnerText.Trim
                                                                    intCtrMarks = intCtrMarks + 1
                                                            End Select
                                                        Next
                                                    End If
                                                ' Fields here go onto the single ItemCertificate
                                                ' object of the current item. Scalar children are
                                                ' plain assignments, while descriptions and origin
                                                ' criteria fill numbered slots.
                                                Case "cac:ItemCertificate"

                                                    For Each xmlNodeGrandChild2 In xmlGrandChild2
                                                        xmlGrandChild3 = xmlNodeGrandChild2.ChildNodes
                                                        strNodeName = xmlNodeGrandChild2.Name
                                                        Select Case strNodeName
                                                            Case "#text"
                                                            Case "cbc:ItemCertificateQuantity"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemCertificateQuantity = Convert.ToDouble(xmlNodeGrandChild2.InnerText.Trim)
                                                                If xmlNodeGrandChild2.Attributes.Count > 0 AndAlso xmlNodeGrandChild2.Attributes(0).Name = "unitCode" Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemCertificateUOM = xmlNodeGrandChild2.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemValue"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemValue = Convert.ToDouble(xmlNodeGrandChild2.InnerText.Trim)
                                                            ' Each description element becomes one row, at most
                                                            ' ten per item because intCtrCtfDesc is cleared
                                                            ' after each kept item. Its sequence runs from 1
                                                            ' within the item, and its ItemNumber is the item's
                                                            ' kept position.
                                                            Case "cac:ItemCertificateDescription"
                                                                If intCtrCtfDesc < 10 Then

                                                                    ' The new row is written through intCtrCtfDesc, so
                                                                    ' it matches the Add only when ItemDescriptions held
                                                                    ' that many rows before.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions.Add(New UC.ItemCertificateDescription)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).JobNumber = strJobNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).CRNumber = strCRNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).UserID = strUserID
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).ItemNumber = intCtrItems + 1
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).SequenceNumber = intCtrCtfDesc + 1
                                                                    ' "CDS" is written as the DescriptionType of every
                                                                    ' description row created here.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).DescriptionType = "CDS"
                                                                    For Each xmlNodeGrandChild3 In xmlGrandChild3
                                                                        ' Lines fill Description1 to Description5 in order,
                                                                        ' and a sixth and later lines are dropped. A line
                                                                        ' that is empty after Trim fills no slot, so the
                                                                        ' next line takes that slot.
                                                                        If xmlNodeGrandChild3.Name.Equals("cbc:Line") Then
                                                                            If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description1) = 0 Then
                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description1 = xmlNodeGrandChild3.InnerText.Trim
                                                                            ElseIf Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description2) = 0 Then
                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description2 = xmlNodeGrandChild3.InnerText.Trim
                                                                            ElseIf Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description3) = 0 Then
                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description3 = xmlNodeGrandChild3.InnerText.Trim
                                                                            ElseIf Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description4) = 0 Then
                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description4 = xmlNodeGrandChild3.InnerText.Trim
                                                                            ElseIf Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description5) = 0 Then
                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemDescriptions(intCtrCtfDesc).Description5 = xmlNodeGrandChild3.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    ' Advances once per kept description, after its
                                                                    ' lines are read, so the next description writes to
                                                                    ' the next index.
                                                                    intCtrCtfDesc = intCtrCtfDesc + 1

                                                                End If
                                                            Case "cbc:ManufacturerCostDate"
                                                                ' The date is read as yyyyMMdd from the first eight
                                                                ' characters. A shorter or non-numeric value throws.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ManufacturingCostDate = New Date(Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(6, 2)))
                                                            Case "cbc:TextileCategoryCode"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.TextileCategoryCode = xmlNodeGrandChild2.InnerText.Trim
                                                            Case "cbc:TextileQuotaQuantity"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.TextileQuotaQuantity = Convert.ToDouble(xmlNodeGrandChild2.InnerText.Trim)
                                                                If xmlNodeGrandChild2.Attributes.Count > 0 AndAlso xmlNodeGrandChild2.Attributes(0).Name = "unitCode" Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.TextileQuotaUOM = xmlNodeGrandChild2.Attributes(0).Value
                                                                End If
                                                            ' The invoice number is kept as text, while the
                                                            ' invoice date below is parsed separately.
                                                            Case "cbc:ItemInvoiceNumber"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemInvoiceNumber = xmlNodeGrandChild2.InnerText.Trim
                                                            Case "cbc:ItemInvoiceDate"
                                                                ' Same yyyyMMdd reading as the manufacturing cost
                                                                ' date.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ItemInvoiceDate = New Date(Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim.Substring(6, 2)))
                                                            Case "cbc:OriginCriterion"
                                                                ' Up to three origin criteria are kept, each in the
                                                                ' first empty slot; a fourth and later ones are
                                                                ' dropped. An empty value leaves its slot free for
                                                                ' the next one.
                                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.OriginCriterion1) = 0 Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.OriginCriterion1 = xmlNodeGrandChild2.InnerText.Trim
                                                                ElseIf Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.OriginCriterion2) = 0 Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.OriginCriterion2 = xmlNodeGrandChild2.InnerText.Trim
                                                                ElseIf Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.OriginCriterion3) = 0 Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.OriginCriterion3 = xmlNodeGrandChild2.InnerText.Trim
                                                                End If

                                                            ' Fills CertificateHSCode on the item certificate,
                                                            ' separate from the item's own HSCode.
                                                            Case "cbc:HarmonizedSystemCode"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.CertificateHSCode = xmlNodeGrandChild2.InnerText.Trim
                                                            ' Whole numbers only: "40" gives 40, while "40.5" or
                                                            ' blank text throws FormatException.
                                                            Case "cbc:ContentPercent"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(intCtrItems).ItemCertificate.ContentPercent = Convert.ToInt32(xmlNodeGrandChild2.InnerText.Trim)

                                                        End Select
                                                    Next

                                            End Select
                                        Next
                                        ' The per-item counters are cleared so the next item's
                                        ' marks and descriptions are numbered from 1 again.
                                        intCtrApproval = 0
                                        intCtrCtfDesc = 0
                                        intCtrMarks = 0
                                        ' This advances only for kept items, so item 51 onward
                                        ' never changes the index.
                                        intCtrItems = intCtrItems + 1

                                    End If

                                ' The summary totals are plain assignments on
                                ' CertificateOfOrigin.Summary, so a repeated element overwrites
                                ' the earlier value. They are not checked here against the items
                                ' read above.
                                Case "coo:Summary"
                                    For Each xmlNodeGrandChild1 In xmlGrandChild1
                                        xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                                        strNodeName = xmlNodeGrandChild1.Name
                                        Select Case strNodeName
                                            Case "#text"

                                            Case "cbc:NumberOfItems"
                                                ' A missing or empty element leaves the summary
                                                ' value unset, but an empty element present in the
                                                ' XML throws FormatException.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.NumberOfItems = Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim)
                                            Case "cbc:TotalCIFFOBValue"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNodeGrandChild1.InnerText.Trim)
                                            Case "cbc:TotalOuterPack"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNodeGrandChild1.InnerText.Trim)
                                                ' As with the item quantity, the unit is read only
                                                ' when unitCode is the first attribute.
                                                If xmlNodeGrandChild1.Attributes.Count > 0 AndAlso xmlNodeGrandChild1.Attributes(0).Name = "unitCode" Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalOuterPackUOM = xmlNodeGrandChild1.Attributes(0).Value
                                                End If

                                            Case "cbc:TotalGrossWeight"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNodeGrandChild1.InnerText.Trim)
                                                If xmlNodeGrandChild1.Attributes.Count > 0 AndAlso xmlNodeGrandChild1.Attributes(0).Name = "unitCode" Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalGrossWeightUOM = xmlNodeGrandChild1.Attributes(0).Value
                                                End If

                                        End Select
                                    Next
                            End Select
                        Next
                        ' Cleared once the whole coo:OriginalApplication is read, so the approval
                        ' section indexes its conditions from 0.
                        intCtrApproval = 0
                        intCtrApprovalDetail = 0
                        intCtrTransport = 0
                        intCtrItems = 0

                    ' The original dates are a top-level sibling of the application and are read
                    ' straight from xmlChild. Both dates use the same fourteen-digit layout as
                    ' cbc:SubmissionDatetime and throw on short or non-numeric text in the same
                    ' way.
                    Case "cac:OriginalDateDetails"
                        For Each xmlNodeGrandChild1 In xmlChild
                            xmlGrandChild2 = xmlNodeGrandChild1.ChildNodes
                            strNodeName = xmlNodeGrandChild1.Name
                            Select Case strNodeName
                                Case "#text"

                                ' The parsed value is held in a local and written to the trade
                                ' message after the loop, not to the approval.
                                Case "cbc:DateReceived"
                                    datDateReceived = New Date(Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:DateSubmitted"
                                    datDateSubmitted = New Date(Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                ' Any other child of the date details is ignored.
                                Case Else

                            End Select
                        Next
                    ' The approval section fills the approval's own Header with the certificate
                    ' number, the approval date and up to 20 conditions. It sits outside
                    ' coo:OriginalApplication, so it does not depend on the order of that
                    ' element's children.
                    Case "coo:Approval"
                        ' A new Permit is made for each coo:Approval element, keyed by job number,
                        ' CR number and user ID.
                        objPermit = New UC.Permit(strJobNumber, strCRNumber, strUserID)

                        For Each xmlNodeGrandChild1 In xmlChild
                            xmlGrandChild1 = xmlNodeGrandChild1.ChildNodes
                            strNodeName = xmlNodeGrandChild1.Name
                            Select Case strNodeName
                                Case "#text"
                                Case "cbc:CertificateNumber"
                                    ' The certificate number goes to the approval's own Header,
                                    ' not to CertificateOfOrigin.Header filled above.
                                    objCertificateOfOriginApproval.Header.CertificateNumber = xmlNodeGrandChild1.InnerText.Trim

                                Case "cbc:CertificateApprovalDate"
                                    objPermit.PermitApprovalDate = New Date(Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(6, 2)))
                                    ' Only yyyyMMdd is read from the approval date; any time part
                                    ' is dropped. The same value is written to objPermit on the
                                    ' line above.
                                    objCertificateOfOriginApproval.Header.PermitApprovalDate = New Date(Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeGrandChild1.InnerText.Trim.Substring(6, 2)))
                                Case "cac:SCApprovalCondition"
                                    ' At most 20 approval conditions are kept, and later ones are
                                    ' skipped. Sequence numbers run from 1, and the counter is the
                                    ' list index, so SCApprovalConditions must be empty when this
                                    ' section starts.
                                    If intCtrApproval < 20 Then
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions.Add(New UC.PermitApprovalCondition(strJobNumber, strCRNumber, strUserID))
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).JobNumber = strJobNumber
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).CRNumber = strCRNumber
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).UserID = strUserID
                                        ' The sequence runs from 1 in document order, so the
                                        ' fourth kept condition gets 4.
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).SequenceNumber = intCtrApproval + 1
                                        ' xmlGrandChild1 was set to this condition's children at
                                        ' the top of the loop body, so this loop walks the
                                        ' condition's own elements.
                                        For Each xmlNodeGrandChild2 In xmlGrandChild1
                                            strNodeName = xmlNodeGrandChild2.Name
                                            Select Case strNodeName
                                                Case "#text"
                                                ' Agency and condition codes are trimmed, and a
                                                ' repeated element overwrites the earlier value.
                                                Case "cbc:AgencyCode"
                                                    objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).AgencyCode = xmlNodeGrandChild2.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).ConditionCode = xmlNodeGrandChild2.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' The description is stored as sent, without Trim,
                                                    ' unlike the other fields here, so any surrounding
                                                    ' whitespace is kept.
                                                    objCertificateOfOriginApproval.Header.SCApprovalConditions(intCtrApproval).ConditionCodeDescription1 = xmlNodeGrandChild2.InnerText
                                            End Select
                                        Next
                                        ' Advances once per kept condition, after its children are
                                        ' read, so the next condition writes to the next index.
                                        intCtrApproval = intCtrApproval + 1
                                    End If

                            End Select
                        Next
                        ' Cleared after the approval so that a repeated coo:Approval element
                        ' numbers its conditions from 0 again.
                        intCtrApproval = 0
                End Select
            End If
        Next

        ' The approval record is saved first. The trade message and header are updated only after
        ' this call returns.
        objCertificateOfOriginApproval.Update()
        ' A new trade message object is built from the same three keys with True as the fourth
        ' argument. It is the object returned at the end.
        objTradeNetMessage = New UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' The type COODCI is set before LoadRecord, so the load runs with the type already in
        ' place.
        objTradeNetMessage.MessageType = "COODCI"
        ' Called before any field read from the XML is assigned, so the dates and status below are
        ' set on whatever state the load leaves.
        objTradeNetMessage.LoadRecord()

        ' A missing cbc:DateSubmitted leaves the default Date value. That value is replaced by the
        ' application's MinDate constant, so the default is never stored for the submitted date.
        If datDateSubmitted = New Date Then
            objTradeNetMessage.DateSubmitted = CalnoRix.Utilities.CalnoRixConstant.MinDate()
        Else
            objTradeNetMessage.DateSubmitted = datDateSubmitted
        End If
        objTradeNetMessage.PermitPrintIndicator = objTradeNetMessage.PermitPrintIndicator
        ' DateReceived gets no MinDate substitution. Without cbc:DateReceived, the default Date
        ' value is assigned as it is.
        objTradeNetMessage.DateReceived = datDateReceived
        ' The status is set after the dates so that a single Update call below writes them all
        ' together.
        objTradeNetMessage.MessageStatus = "R"
        ' Runs only after the approval's Update has returned. If that call throws, the exception
        ' leaves the method and the trade message is not written.
        objTradeNetMessage.Update()

        ' This header object is separate from the one inside the approval. It is built from the
        ' same three keys with True, then given type COODCI before loading.
        objHeader = New UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "COODCI"
        ' The header is loaded and saved again after the trade message.
        objHeader.LoadRecord()
        ' Only MessageType is assigned to this object before the load, so none of the XML values
        ' read above are passed through it.
        objHeader.Update()

        ' One audit entry is written per call, under the CR number and user ID, with the category
        ' text Archive - Permit.
        objAudit = New CalnoRix.Reports.Reports()
        ' For a job number of J100, the audit text reads "Save Document References : J100/COODCI".
        objAudit.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", "Save Document References : " & strJobNumber & "/" & "COODCI")
        ' The reference is released once the single audit write is done.
        objAudit = Nothing
        ' The updated trade message is returned so the caller has its dates and status without
        ' loading it again.
        Return objTradeNetMessage
    End Function

#End Region


End Class
