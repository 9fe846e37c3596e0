Imports System.Windows.Forms
Imports System.Xml
Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography
Imports CalnoRix.Reports

Partial Public Class NewTradeNetResponseXML

#Region "COO XML (COO + COODCI + CODCR)"

    '--------------------------------------------------------------------------------------------------------------------------------------------'
    'Save The CertificateOfOriginApproval Into Memory Class
    '--------------------------------------------------------------------------------------------------------------------------------------------'
    Private Shared Function saveCertificateOfOriginApproval(ByRef objCertificateOfOriginApproval As CertificateOfOriginApproval, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradeNetMessage

        ' Fills objCertificateOfOriginApproval from the child elements of one reply, then marks
        ' the job's COODCI message as received and writes an audit entry. Every row it creates is
        ' stamped with strJobNumber, strCRNumber and strUserID. There is no Try block, so a failed
        ' number or date conversion stops the method before the message update and the audit entry
        ' run. Rows added before the failure stay in objCertificateOfOriginApproval.
        Dim nCounter As Integer = 0
        ' Counts the supporting document references kept in the current run. Each main section and
        ' each kept item clears it, and the cap of 10 is checked against it.
        Dim nCounterSupportingDocuments As Integer = 0
        ' Numbers header remarks across one coo:OriginalApplication. It is cleared only when that
        ' whole element has been read.
        Dim nCounterHeaderRemarks As Integer = 0
        ' Acts as the list index for the next CertificateDetails row and as the cap of 2. It is
        ' cleared when each coo:Certificate section starts.
        Dim nCounterCertificateDetails As Integer = 0
        ' Counts the "ADD" rows written to CertificateDetailsOthers. It gives their sequence
        ' numbers and enforces the cap of 5.
        Dim nCounterCertificateDetailsOthers As Integer = 0
        ' Counts the "TRA" rows written to CertificateDetailsOthers, separately from the "ADD"
        ' rows. It starts at 0 and is cleared only when a Certificate section ends.
        Dim nCounterCertificateTransportDetails As Integer = 0
        ' Indexes and numbers an item's shipping marks. It is cleared after each kept item, so the
        ' cap of 10 applies per item.
        Dim nCounterItemMarksAndNumbers As Integer = 0
        ' Indexes and numbers an item's certificate descriptions. Like the marks counter, it is
        ' cleared after each kept item.
        Dim nCounterItemCertificateDescription As Integer = 0
        ' Indexes and numbers approval conditions up to 20. It is cleared after each coo:Approval
        ' element.
        Dim nCounterApprovalConditions As Integer = 0

        ' These node lists hold the children of the node being examined at each nesting depth.
        ' Several are reused by different sections, so each one only means something inside the
        ' loop that last assigned it.
        Dim xmlOriginalApplication As XmlNodeList
        Dim xmlOriginalApplication_Header As XmlNodeList
        Dim xmlApproval As XmlNodeList
        Dim xmlHeader As XmlNodeList
        Dim xmlCertificate As XmlNodeList
        Dim xmlTransport As XmlNodeList
        Dim xmlTransportMeans As XmlNodeList
        Dim xmlTransportMode As XmlNodeList
        Dim xmlParty As XmlNodeList
        Dim xmlPartyIdentification As XmlNodeList
        Dim xmlPartyName As XmlNodeList
        Dim xmlSupportingDocRef As XmlNodeList
        Dim xmlItem As XmlNodeList
        Dim xmlItemCertificate As XmlNodeList
        Dim xmlSummary As XmlNodeList
        ' These XmlNode variables are the loop variables for each nesting depth. xmlNodeChild and
        ' xmlNodeGrandChild are reused by several sections, so their values from one section must
        ' not be relied on in another.
        Dim xmlNodeBase As XmlNode
        Dim xmlNodeChild As XmlNode
        Dim xmlNodeGrandChild As XmlNode
        Dim xmlNodeCertificateOfOrigin As XmlNode
        Dim xmlNodeCertificateOfOriginHeader As XmlNode
        Dim xmlNodeCertificateOfOriginCertificate As XmlNode
        Dim xmlNodeCertificateOfOriginTransport As XmlNode
        Dim xmlNodeChildCertificateOfOriginTransport As XmlNode
        Dim xmlNodeCertificateOfOriginParty As XmlNode
        Dim xmlNodeChildCertificateOfOriginParty As XmlNode
        Dim xmlNodeChildCertificateOfOriginSupportingDocReference As XmlNode
        Dim xmlNodeChildCertificateOfOriginItems As XmlNode
        Dim xmlNodeCertificateOfOriginSummary As XmlNode
        Dim xmlNodeCertificateOfOriginApproval As XmlNode
        Dim xmlNodeChildCertificateOfOriginApproval As XmlNode
        ' A single Date variable is reused for every date the method builds. After the loop it is
        ' reused once more for the stored submission date, so it holds no parsed value at the end.
        Dim datValue As Date
        ' Used only to write the audit entry once the reply has been read and the message record
        ' updated. It is set to Nothing just before the method returns.
        Dim trademessage As New CalnoRix.Reports.Reports

        ' Holds the party being built in the current party case. Each party case assigns a new
        ' Party before filling it and adds it to Parties when its children are done.
        Dim objParty As Party

        ' Holds the qualified name of the top-level node being examined. Only
        ' "coo:OriginalApplication" and "coo:Approval" lead to any work.
        Dim strParentNode As String
        ' Holds the name of whichever node is being matched, at any depth.
        Dim strChildNode As String

        '=========================================================================================================================================='
        'Loop into nodes
        '=========================================================================================================================================='
        For Each xmlNodeBase In xmlBase2

            ' Both top-level cases walk this list. For an OriginalApplication it holds the
            ' sections; for an Approval it holds the approval fields.
            xmlOriginalApplication = xmlNodeBase.ChildNodes

            ' Text, whitespace and comment nodes report names such as "#text", so they pass this
            ' check. They then match no case and are skipped.
            If xmlNodeBase.Name.Length > 0 Then
                ' The name is read once per top-level node and drives the outer Select below.
                strParentNode = xmlNodeBase.Name
                ' Element names are matched with their prefix ("coo:", "cac:", "cbc:") because
                ' XmlNode.Name returns the qualified name. A reply that binds the same namespaces
                ' to other prefixes matches no case and leaves the object unfilled.
                Select Case strParentNode
                    '=========================================================================================================================================='
                    'Cetificate OF Origin Information
                    '=========================================================================================================================================='
                    Case "coo:OriginalApplication"

                        ' Each child of coo:OriginalApplication is one section: a header,
                        ' certificate, transport, party group, supporting document reference, item
                        ' or summary. Sections are handled in the order they appear, and that
                        ' order decides when the shared counters are cleared.
                        For Each xmlNodeCertificateOfOrigin In xmlOriginalApplication

                            ' Despite its name, this list holds the children of whichever section
                            ' is current. Every section case loops over it.
                            xmlOriginalApplication_Header = xmlNodeCertificateOfOrigin.ChildNodes
                            ' strChildNode is reused at every nesting level. Each Select reads it
                            ' before an inner loop overwrites it, so after an inner loop it holds
                            ' the last inner element's name, not this one.
                            strChildNode = xmlNodeCertificateOfOrigin.Name

                            ' A section with any other name matches no case and is skipped with
                            ' its children.
                            Select Case strChildNode

                                '=========================================================================================================================================='
                                'Header Information
                                '=========================================================================================================================================='
                                Case "coo:Header"

                                    ' Each header child is matched by name. A repeated child
                                    ' overwrites the value set by the one before, except where a
                                    ' Len check below keeps the first value.
                                    For Each xmlNodeCertificateOfOriginHeader In xmlOriginalApplication_Header
                                        ' Only cac:UniqueReferenceNumber and
                                        ' cac:CertificateAdditionalInformation read this list of
                                        ' grandchildren. The other header fields use the child's
                                        ' own trimmed InnerText.
                                        xmlHeader = xmlNodeCertificateOfOriginHeader.ChildNodes
                                        strChildNode = xmlNodeCertificateOfOriginHeader.Name

                                        ' DeclarantID is set from strRecipientID on every header
                                        ' child, before the element itself is examined. Whatever
                                        ' the header contains, DeclarantID ends up as
                                        ' strRecipientID.
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarantID = strRecipientID

                                        Select Case strChildNode
                                            ' The message reference is stored as the trimmed text
                                            ' of the whole element, including the text of any
                                            ' nested elements.
                                            Case "cbc:MessageReference"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.MessageReference = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                            ' The reference ID, date and sequence are stored as
                                            ' three separate header fields, each the trimmed text
                                            ' of its element. saveCUSCOMOutboundMessage instead
                                            ' joins the date and a four-digit sequence into one
                                            ' group ID.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each xmlNodeChild In xmlHeader
                                                    strChildNode = xmlNodeChild.Name
                                                    Select Case strChildNode
                                                        Case "cbc:ID"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Header.UCRID = xmlNodeChild.InnerText.Trim()
                                                        Case "cbc:Date"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Header.UCRDate = xmlNodeChild.InnerText.Trim()
                                                        Case "cbc:SequenceNumeric"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Header.UCRSequence = xmlNodeChild.InnerText.Trim()
                                                    End Select

                                                Next
                                            Case "cbc:IssuingAuthorityID"
                                                ' DeclarantID was already set from strRecipientID
                                                ' above. The issuing authority is therefore stored
                                                ' only when strRecipientID is empty or Nothing,
                                                ' since Len(Nothing) is 0.
                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarantID) <= 0 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Header.IssuingAuthorityID = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The same text fills both the message's MessageType
                                                ' and the header's MessageType, so the two start out
                                                ' equal.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.MessageType = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.MessageType = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                            Case "cbc:DeclarationType"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarationType = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                            Case "cbc:ApplicationType"
                                                ' This depends on element order. If
                                                ' cbc:DeclarationType came earlier in the header
                                                ' with a value, cbc:ApplicationType is dropped. If
                                                ' ApplicationType comes first, both are stored.
                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarationType) <= 0 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Header.ApplicationType = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                                End If
                                            Case "cbc:DeclarationIndicator"
                                                ' Convert.ToBoolean(String) accepts only "True" or
                                                ' "False", in any case and with surrounding spaces.
                                                ' A value such as "1", "0", "Y" or an empty element
                                                ' throws FormatException.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.DeclarationIndicator = Convert.ToBoolean(xmlNodeCertificateOfOriginHeader.InnerText.Trim())
                                            Case "cbc:PreviousPermitNumber"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Header.PreviousPermitNumber = xmlNodeCertificateOfOriginHeader.InnerText.Trim()
                                            ' Only cbc:Line children become remarks, one
                                            ' HeaderRemarks row per line, including blank lines.
                                            ' Any other child of this element is ignored.
                                            Case "cac:CertificateAdditionalInformation"
                                                For Each xmlNodeChild In xmlHeader
                                                    strChildNode = xmlNodeChild.Name
                                                    Select Case strChildNode
                                                        Case "cbc:Line"
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Add(New HeaderRemarks)
                                                            ' The new remark is addressed by Count - 1, so it
                                                            ' lands on the row just added whatever the list held
                                                            ' before.
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).UserID = strUserID
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).Remarks = xmlNodeChild.InnerText.Trim
                                                            ' Remarks are numbered from 1 across every
                                                            ' cac:CertificateAdditionalInformation in this
                                                            ' OriginalApplication. Two blocks holding 2 and 1
                                                            ' lines give sequence numbers 1, 2 and 3. The
                                                            ' counter is only cleared once the whole
                                                            ' OriginalApplication is done.
                                                            objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderRemarks.Count - 1).SequenceNumber = (nCounterHeaderRemarks + 1)
                                                            nCounterHeaderRemarks += 1
                                                    End Select
                                                Next

                                            Case "cbc:SubmissionDatetime"
                                                With objCertificateOfOriginApproval.CertificateOfOrigin.Header
                                                    ' The text must hold at least 14 digits in the
                                                    ' layout yyyyMMddHHmmss, split 4+2+2+2+2+2. A
                                                    ' shorter value makes Substring throw
                                                    ' ArgumentOutOfRangeException. An impossible month,
                                                    ' day or hour makes the Date constructor throw. The
                                                    ' result is tagged DateTimeKind.Local.
                                                    datValue = New Date(Convert.ToInt32(xmlNodeCertificateOfOriginHeader.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeCertificateOfOriginHeader.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeCertificateOfOriginHeader.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNodeCertificateOfOriginHeader.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNodeCertificateOfOriginHeader.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNodeCertificateOfOriginHeader.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                                    ' A second cbc:SubmissionDatetime in the header
                                                    ' replaces the first, because each one is assigned
                                                    ' to the same property.
                                                    .SubmissionDatetime = datValue
                                                End With

                                        End Select
                                    Next

                                    ' Supporting document numbering restarts after each main
                                    ' section. The limit of 10 and the sequence from 1 therefore
                                    ' apply to each run of consecutive
                                    ' cac:SupportingDocumentReference elements, not to the whole
                                    ' reply.
                                    nCounterSupportingDocuments = 0
                                    nCounterCertificateDetailsOthers = 0

                                    '=========================================================================================================================================='
                                    'Certificate Information
                                    '=========================================================================================================================================='
                                Case "coo:Certificate"

                                    ' Both certificate counters are cleared before the section is
                                    ' read, so the caps of 2 and 5 apply to this Certificate
                                    ' element alone.
                                    nCounterCertificateDetails = 0
                                    nCounterCertificateDetailsOthers = 0

                                    ' Each child of coo:Certificate is matched by name. Scalar
                                    ' fields such as EntryYear or CurrencyCode keep the last value
                                    ' when an element repeats.
                                    For Each xmlNodeCertificateOfOriginCertificate In xmlOriginalApplication_Header
                                        xmlCertificate = xmlNodeCertificateOfOriginCertificate.ChildNodes
                                        strChildNode = xmlNodeCertificateOfOriginCertificate.Name

                                        Select Case strChildNode
                                            Case "cbc:ApplicationProductType"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.ApplicationProductType = xmlNodeCertificateOfOriginCertificate.InnerText.Trim()
                                                ' The certificate's job, CR and user keys are
                                                ' stamped only in this case. A Certificate without
                                                ' cbc:ApplicationProductType leaves them as they
                                                ' were.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.JobNumber = strJobNumber
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CRNumber = strCRNumber
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.UserID = strUserID
                                            Case "cbc:EntryYear"
                                                ' The entry year must be a whole number in Int32
                                                ' range. Any other text throws FormatException or
                                                ' OverflowException.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.EntryYear = Convert.ToInt32(xmlNodeCertificateOfOriginCertificate.InnerText.Trim())
                                            Case "cbc:GSPDonorCountry"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.GSPDonorCountry = xmlNodeCertificateOfOriginCertificate.InnerText.Trim()
                                            Case "cac:CertificateDetail"
                                                ' Only the first two cac:CertificateDetail elements
                                                ' are kept; any more are ignored without error. The
                                                ' new row is addressed by the counter, not by Count
                                                ' - 1, so CertificateDetails must be empty when this
                                                ' section starts or the fields land on an older row.
                                                If nCounterCertificateDetails < 2 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails.Add(New CertificateDetails())
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(nCounterCertificateDetails).JobNumber = strJobNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(nCounterCertificateDetails).CRNumber = strCRNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(nCounterCertificateDetails).UserID = strUserID

                                                    ' Only the sequence, certificate type and copies are
                                                    ' read from a certificate detail. Other children of
                                                    ' the detail are ignored, and a detail with none of
                                                    ' them still adds a row that carries only the keys.
                                                    For Each xmlNodeChild In xmlCertificate
                                                        strChildNode = xmlNodeChild.Name
                                                        Select Case strChildNode
                                                            Case "cbc:SequenceNumeric"
                                                                ' SequenceNumber comes from the reply here, not from
                                                                ' the counter, so duplicate or missing sequence
                                                                ' numbers are kept as received.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(nCounterCertificateDetails).SequenceNumber = Convert.ToInt32(xmlNodeChild.InnerText.Trim())
                                                            Case "cbc:CertificateType"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(nCounterCertificateDetails).CertificateType = xmlNodeChild.InnerText.Trim()
                                                            ' The number of copies must be whole-number text. An
                                                            ' empty element or a decimal value throws
                                                            ' FormatException from Convert.ToInt32 and stops the
                                                            ' method.
                                                            Case "cbc:CopiesNumeric"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetails(nCounterCertificateDetails).CopiesNumeric = Convert.ToInt32(xmlNodeChild.InnerText.Trim())
                                                        End Select
                                                    Next

                                                    nCounterCertificateDetails += 1
                                                End If
                                            Case "cbc:PreferenceContentPercent"
                                                ' Convert.ToInt32 rejects a decimal such as "45.5"
                                                ' with FormatException. The percentage must arrive
                                                ' as a whole number.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.PreferenceContentPercent = Convert.ToInt32(xmlNodeCertificateOfOriginCertificate.InnerText.Trim())
                                            Case "cbc:CurrencyCode"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CurrencyCode = xmlNodeCertificateOfOriginCertificate.InnerText.Trim()
                                            Case "cbc:AdditionalCertificateDetails"
                                                ' Up to 5 additional details are kept, numbered 1 to
                                                ' 5 and tagged "ADD". The sixth and later are
                                                ' dropped.
                                                If nCounterCertificateDetailsOthers < 5 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Add(New CertificateDetailsOthers())
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = (nCounterCertificateDetailsOthers + 1)
                                                    ' Count - 1 is used because "ADD" and "TRA" rows are
                                                    ' mixed in one list, so no single counter matches
                                                    ' the list index.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNodeCertificateOfOriginCertificate.InnerText.Trim
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "ADD"
                                                    nCounterCertificateDetailsOthers += 1
                                                End If
                                            Case "cbc:TransportDetails"
                                                ' Transport details share the
                                                ' CertificateDetailsOthers list with the "ADD" rows
                                                ' but keep their own counter. The list can therefore
                                                ' hold up to 10 rows, with "ADD" and "TRA" each
                                                ' numbered from 1. DetailsType, not SequenceNumber,
                                                ' tells them apart.
                                                If nCounterCertificateTransportDetails < 5 Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Add(New CertificateDetailsOthers())
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).JobNumber = strJobNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).CRNumber = strCRNumber
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).UserID = strUserID
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).SequenceNumber = (nCounterCertificateTransportDetails + 1)
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsItem = xmlNodeCertificateOfOriginCertificate.InnerText.Trim
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers(objCertificateOfOriginApproval.CertificateOfOrigin.Certificate.CertificateDetailsOthers.Count - 1).DetailsType = "TRA"
                                                    nCounterCertificateTransportDetails += 1
                                                End If
                                        End Select
                                    Next

                                    ' After a Certificate section, the supporting-document run and
                                    ' both "ADD" and "TRA" counters start again from zero. A later
                                    ' Certificate section therefore numbers its own rows from 1.
                                    nCounterSupportingDocuments = 0
                                    nCounterCertificateDetailsOthers = 0
                                    ' Clearing the transport-detail counter only here means a
                                    ' later Certificate element starts its "TRA" numbering at 1
                                    ' again.
                                    nCounterCertificateTransportDetails = 0
                                    '=========================================================================================================================================='
                                    'Transport Information
                                    '=========================================================================================================================================='
                                Case "coo:Transport"

                                    ' Only children named cac:OutwardTransport create transport
                                    ' rows. One section holding two of them gives two Transport
                                    ' rows, each with Direction "OU".
                                    For Each xmlNodeCertificateOfOriginTransport In xmlOriginalApplication_Header
                                        xmlTransport = xmlNodeCertificateOfOriginTransport.ChildNodes

                                        ' Only cac:OutwardTransport is read, so every stored
                                        ' transport gets Direction "OU". Other transport elements
                                        ' in the section are ignored.
                                        Select Case xmlNodeCertificateOfOriginTransport.Name
                                            Case "cac:OutwardTransport"
                                                Dim objTransport As New Transport()
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Transports.Add(objTransport)
                                                objTransport.JobNumber = strJobNumber
                                                objTransport.CRNumber = strCRNumber
                                                objTransport.UserID = strUserID
                                                objTransport.Direction = "OU"

                                                ' Each child of the outward transport is matched by
                                                ' name. A repeated DischargePort or
                                                ' FinalDestinationCountry leaves the last value on
                                                ' the row.
                                                For Each xmlNodeChildCertificateOfOriginTransport In xmlTransport
                                                    xmlTransportMeans = xmlNodeChildCertificateOfOriginTransport.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginTransport.Name

                                                    Select Case strChildNode
                                                        Case "cac:TransportMeans"
                                                            ' The children of cac:TransportMeans carry the
                                                            ' transport mode details and the MAWBOUCROBLNumber.
                                                            ' Anything else there is ignored.
                                                            For Each xmlNodeChild In xmlTransportMeans
                                                                xmlTransportMode = xmlNodeChild.ChildNodes
                                                                strChildNode = xmlNodeChild.Name

                                                                Select Case strChildNode
                                                                    Case "cac:TransportMode"
                                                                        ' The mode code, conveyance reference and transport
                                                                        ' identifier are read from the children of
                                                                        ' cac:TransportMode. A repeated element overwrites
                                                                        ' the earlier value.
                                                                        For Each xmlNodeGrandChild In xmlTransportMode
                                                                            strChildNode = xmlNodeGrandChild.Name
                                                                            Select Case strChildNode
                                                                                Case "cbc:ModeCode"
                                                                                    objTransport.TransportModeCode = xmlNodeGrandChild.InnerText.Trim
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    ' The mapping is not by name:
                                                                                    ' cbc:ConveyanceReferenceNumber goes to TransportID
                                                                                    ' and cbc:TransportIdentifier goes to VesselName.
                                                                                    ' Any reader of these fields must follow the same
                                                                                    ' mapping.
                                                                                    objTransport.TransportID = xmlNodeGrandChild.InnerText.Trim
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objTransport.VesselName = xmlNodeGrandChild.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' This number is read from a direct child of
                                                                    ' cac:TransportMeans, one level above the mode
                                                                    ' fields.
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objTransport.MAWBOUCROBLNumber = xmlNodeChild.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cbc:DepartureDate"
                                                            With objTransport
                                                                ' Only the first 8 characters, yyyyMMdd, are used;
                                                                ' any time part after them is ignored. The result is
                                                                ' midnight with DateTimeKind.Unspecified. Fewer than
                                                                ' 8 characters makes Substring throw.
                                                                datValue = New Date(Convert.ToInt32(xmlNodeChildCertificateOfOriginTransport.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeChildCertificateOfOriginTransport.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeChildCertificateOfOriginTransport.InnerText.Trim.Substring(6, 2)))
                                                                .DepartureDate = datValue
                                                            End With
                                                        ' The discharge port and final destination are
                                                        ' direct children of cac:OutwardTransport and are
                                                        ' stored as trimmed text.
                                                        Case "cbc:DischargePort"
                                                            objTransport.DischargePort = xmlNodeChildCertificateOfOriginTransport.InnerText.Trim
                                                        Case "cbc:FinalDestinationCountry"
                                                            objTransport.FinalDestinationCountry = xmlNodeChildCertificateOfOriginTransport.InnerText.Trim
                                                    End Select
                                                Next
                                        End Select
                                    Next
                                    ' After a Transport section, the supporting-document numbering
                                    ' starts again at 1.
                                    nCounterSupportingDocuments = 0

                                    '=========================================================================================================================================='
                                    'Party Information
                                    '=========================================================================================================================================='
                                Case "coo:Party"
                                    ' Each recognised party element adds one Party to Parties, in
                                    ' the order the elements appear. Party elements with other
                                    ' names are skipped, and each party type reads its own set of
                                    ' children.
                                    For Each xmlNodeCertificateOfOriginParty In xmlOriginalApplication_Header
                                        xmlParty = xmlNodeCertificateOfOriginParty.ChildNodes
                                        strChildNode = xmlNodeCertificateOfOriginParty.Name
                                        Select Case strChildNode
                                            Case "cac:DeclarantParty"
                                                ' The Party key is the three identifiers joined with
                                                ' the two-letter type code. Job "J1", CR "C1" and
                                                ' user "U1" give "J1C1U1DT". Two declarant elements
                                                ' in one reply therefore produce the same key.
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "DT")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "DT"
                                                ' For the declarant only cac:PersonInformation and
                                                ' cbc:Telephone are read. PartyCRNumber and the
                                                ' PartyName fields are not set for this party.
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        Case "cac:PersonInformation"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:CodeValue"
                                                                        ' The IC number comes from cbc:CodeValue inside the
                                                                        ' person information. A second CodeValue replaces
                                                                        ' the first.
                                                                        objParty.ICNumber = xmlNodeGrandChild.InnerText.Trim
                                                                    Case "cbc:Name"
                                                                        ' The first non-empty cbc:Name wins. Empty names do
                                                                        ' not take the slot, and later names are ignored.
                                                                        If Len(objParty.Name1) <= 0 And Len(xmlNodeGrandChild.InnerText.Trim) > 0 Then
                                                                            objParty.Name1 = xmlNodeGrandChild.InnerText.Trim
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cbc:Telephone"
                                                            ' The telephone number is the trimmed text of a
                                                            ' direct child of the declarant. A repeated element
                                                            ' keeps the last value.
                                                            objParty.TelephoneNumber = xmlNodeChildCertificateOfOriginParty.InnerText.Trim
                                                    End Select
                                                Next
                                                ' The declarant is added after all of its children
                                                ' have been read, so the list receives the filled
                                                ' party.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)

                                            Case "cac:DeclaringAgentParty"
                                                ' Each party element builds a fresh Party, so no
                                                ' values carry over from the previous party in this
                                                ' section.
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "AE")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "AE"
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        ' The party's CR number is the trimmed text of
                                                        ' cbc:ID inside cac:PartyIdentification. A later ID
                                                        ' replaces an earlier one.
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNodeGrandChild.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:Name"
                                                                        ' A name fills PartyName1 while PartyName1 is still
                                                                        ' empty. If the first name was blank, the next name
                                                                        ' also lands in PartyName1.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' The first name is cut to 50 characters. A
                                                                            ' 60-character name keeps characters 1 to 50.
                                                                            If Len(xmlNodeGrandChild.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild.InnerText.Trim
                                                                            End If
                                                                        Else
                                                                            ' A second name fills PartyName2 only if PartyName2
                                                                            ' is still empty. A third or later name is ignored.
                                                                            If Len(objParty.PartyName2) <= 0 Then
                                                                                ' When a second name is longer than 50 characters,
                                                                                ' PartyName2 takes characters 51 to 100 of that
                                                                                ' second name, not its start. A 60-character second
                                                                                ' name therefore stores only characters 51 to 60. A
                                                                                ' name of 50 or fewer characters is stored whole.
                                                                                If Len(xmlNodeGrandChild.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(xmlNodeGrandChild.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = xmlNodeGrandChild.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                ' The agent is added once per
                                                ' cac:DeclaringAgentParty element, even when the
                                                ' element has no recognised children. In that case
                                                ' only the keys and Type are set.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                            ' The freight forwarder is built the same way as the
                                            ' declaring agent: the CR number from
                                            ' cac:PartyIdentification, and names in 50-character
                                            ' slots under the same rules.
                                            Case "cac:FreightForwarderParty"
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "FW")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "FW"
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = xmlNodeGrandChild.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild.InnerText.Trim
                                                                            End If
                                                                        Else
                                                                            ' As for the declaring agent, a second name longer
                                                                            ' than 50 characters keeps only its characters 51 to
                                                                            ' 100, and any later name is ignored.
                                                                            If Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(xmlNodeGrandChild.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(xmlNodeGrandChild.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = xmlNodeGrandChild.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                            ' The carrier agent follows the same rules as the
                                            ' agent and the forwarder, with the type code "CA" in
                                            ' its key.
                                            Case "cac:OutwardCarrierAgentParty"
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "CA")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CA"
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        Case "cac:PartyIdentification"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                ' This is the same test as the Select used for the
                                                                ' other parties, written as a single If.
                                                                If strChildNode.Equals("cbc:ID") Then
                                                                    objParty.PartyCRNumber = xmlNodeGrandChild.InnerText.Trim
                                                                End If
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(xmlNodeGrandChild.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild.InnerText.Trim
                                                                            End If
                                                                        Else
                                                                            ' The same PartyName2 rule applies here. A
                                                                            ' 70-character second name keeps characters 51 to
                                                                            ' 70.
                                                                            If Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(xmlNodeGrandChild.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(xmlNodeGrandChild.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = xmlNodeGrandChild.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                            Case "cac:ExporterParty"
                                                ' Exporter names are kept in 35-character slices
                                                ' rather than the 50 used for the agent, forwarder
                                                ' and carrier agent.
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "EX")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "EX"
                                                ' For the exporter, the identification and name sit
                                                ' one level deeper, inside cac:PartyDetail.
                                                ' cac:AddressLine is a direct child.
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cac:PartyIdentification"
                                                                        ' The CR number is the trimmed text of cbc:ID inside
                                                                        ' the nested cac:PartyIdentification. A later ID
                                                                        ' replaces it.
                                                                        For Each xmlNodeChild In xmlPartyName
                                                                            strChildNode = xmlNodeChild.Name
                                                                            Select Case strChildNode
                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = xmlNodeChild.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNodeChild In xmlPartyName
                                                                            strChildNode = xmlNodeChild.Name
                                                                            Select Case strChildNode
                                                                                Case "cbc:Name"
                                                                                    ' The first name keeps at most its first 35
                                                                                    ' characters. A 40-character first name loses its
                                                                                    ' last 5.
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(xmlNodeChild.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName1 = Mid(xmlNodeChild.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objParty.PartyName1 = xmlNodeChild.InnerText.Trim
                                                                                        End If
                                                                                    Else
                                                                                        ' A second name of 35 or fewer characters is stored
                                                                                        ' whole. A longer one keeps only characters 36 to
                                                                                        ' 70. A 50-character second name therefore stores
                                                                                        ' characters 36 to 50, and both the over-70 branch
                                                                                        ' and the 36-to-70 branch take the same slice.
                                                                                        If Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNodeChild.InnerText.Trim) > 70 Then
                                                                                                objParty.PartyName2 = Mid(xmlNodeChild.InnerText.Trim, 36, 35)
                                                                                            Else
                                                                                                If Len(xmlNodeChild.InnerText.Trim) > 35 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNodeChild.InnerText.Trim, 36, 35)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNodeChild.InnerText.Trim
                                                                                                End If
                                                                                            End If
                                                                                        Else
                                                                                            ' A third name is stored only when it is longer than
                                                                                            ' 70 characters, and then only characters 71 to 105
                                                                                            ' are kept. An 80-character third name stores
                                                                                            ' characters 71 to 80. A third name of 70 or fewer
                                                                                            ' characters leaves PartyName3 empty, and a fourth
                                                                                            ' name can then still fill it.
                                                                                            If Len(objParty.PartyName3) <= 0 Then
                                                                                                If Len(xmlNodeChild.InnerText.Trim) > 70 Then
                                                                                                    objParty.PartyName3 = Mid(xmlNodeChild.InnerText.Trim, 71, 35)
                                                                                                End If
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next

                                                                End Select
                                                            Next
                                                        ' For the exporter only cbc:Line is read from the
                                                        ' address. Any other child of the address line
                                                        ' element is ignored for this party.
                                                        Case "cac:AddressLine"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                If strChildNode.Equals("cbc:Line") Then
                                                                    ' Address lines fill PartyAddress1 to PartyAddress3
                                                                    ' in order, and a fourth or later line is dropped. A
                                                                    ' blank line leaves its slot empty, so the next line
                                                                    ' fills that same slot instead of the following one.
                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                        objParty.PartyAddress1 = xmlNodeGrandChild.InnerText.Trim
                                                                    Else
                                                                        If Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = xmlNodeGrandChild.InnerText.Trim
                                                                        Else
                                                                            If Len(objParty.PartyAddress3) <= 0 Then
                                                                                objParty.PartyAddress3 = xmlNodeGrandChild.InnerText.Trim
                                                                            End If
                                                                        End If

                                                                    End If
                                                                End If
                                                            Next
                                                    End Select
                                                Next
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                            ' The consignee has no identification branch, so
                                            ' PartyCRNumber is not set. Its names are read from
                                            ' cac:PartyName as a direct child, not from
                                            ' cac:PartyDetail.
                                            Case "cac:ConsigneeParty"
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "CN")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CN"
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        Case "cac:PartyName"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' The first consignee name is cut to 35 characters.
                                                                            ' A 40-character name keeps characters 1 to 35 and
                                                                            ' loses the last 5.
                                                                            If Len(xmlNodeGrandChild.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName1 = Mid(xmlNodeGrandChild.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objParty.PartyName1 = xmlNodeGrandChild.InnerText.Trim
                                                                            End If
                                                                        Else
                                                                            ' A second consignee name is stored only when it is
                                                                            ' longer than 35 characters, and then as characters
                                                                            ' 36 to 70. A 30-character second name is dropped
                                                                            ' and leaves PartyName2 empty, so a third name can
                                                                            ' fill it. A 50-character second name keeps
                                                                            ' characters 36 to 50.
                                                                            If Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(xmlNodeGrandChild.InnerText.Trim) > 70 Then
                                                                                    objParty.PartyName2 = Mid(xmlNodeGrandChild.InnerText.Trim, 36, 35)
                                                                                Else
                                                                                    If Len(xmlNodeGrandChild.InnerText.Trim) > 35 Then
                                                                                        objParty.PartyName2 = Mid(xmlNodeGrandChild.InnerText.Trim, 36, 35)
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:Line"
                                                                        ' Only two address lines are kept for the consignee,
                                                                        ' and a third is dropped. Blank lines do not use up
                                                                        ' a slot.
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNodeGrandChild.InnerText.Trim()
                                                                        Else
                                                                            If Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = xmlNodeGrandChild.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                    ' These address parts overwrite each other. If a tag
                                                                    ' appears twice under cac:AddressLine, the last
                                                                    ' value is kept.
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNodeGrandChild.InnerText.Trim()
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                            ' The manufacturer reads its identification and names
                                            ' from cac:PartyDetail, like the exporter, but has no
                                            ' third name slot. A third name is ignored.
                                            Case "cac:ManufacturerParty"
                                                objParty = New Party(strJobNumber & strCRNumber & strUserID & "MF")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "MF"
                                                For Each xmlNodeChildCertificateOfOriginParty In xmlParty
                                                    xmlPartyIdentification = xmlNodeChildCertificateOfOriginParty.ChildNodes
                                                    strChildNode = xmlNodeChildCertificateOfOriginParty.Name
                                                    Select Case strChildNode
                                                        Case "cac:PartyDetail"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name

                                                                Select Case strChildNode
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNodeChild In xmlPartyName
                                                                            strChildNode = xmlNodeChild.Name
                                                                            Select Case strChildNode
                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = xmlNodeChild.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNodeChild In xmlPartyName
                                                                            strChildNode = xmlNodeChild.Name
                                                                            Select Case strChildNode
                                                                                Case "cbc:Name"
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(xmlNodeChild.InnerText.Trim) > 35 Then
                                                                                            objParty.PartyName1 = Mid(xmlNodeChild.InnerText.Trim, 1, 35)
                                                                                        Else
                                                                                            objParty.PartyName1 = xmlNodeChild.InnerText.Trim
                                                                                        End If
                                                                                    Else
                                                                                        ' A second manufacturer name of 35 or fewer
                                                                                        ' characters is kept whole. A longer one keeps
                                                                                        ' characters 36 to 70, so a 90-character name loses
                                                                                        ' everything after character 70.
                                                                                        If Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNodeChild.InnerText.Trim) > 70 Then
                                                                                                objParty.PartyName2 = Mid(xmlNodeChild.InnerText.Trim, 36, 35)
                                                                                            Else
                                                                                                If Len(xmlNodeChild.InnerText.Trim) > 35 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNodeChild.InnerText.Trim, 36, 35)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNodeChild.InnerText.Trim
                                                                                                End If
                                                                                            End If
                                                                                        End If
                                                                                    End If

                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:AddressLine"
                                                            For Each xmlNodeGrandChild In xmlPartyIdentification
                                                                xmlPartyName = xmlNodeGrandChild.ChildNodes
                                                                strChildNode = xmlNodeGrandChild.Name
                                                                Select Case strChildNode
                                                                    Case "cbc:Line"
                                                                        ' Like the consignee, the manufacturer keeps only
                                                                        ' two address lines, and blank lines do not use up a
                                                                        ' slot.
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = xmlNodeGrandChild.InnerText.Trim()
                                                                        Else
                                                                            If Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = xmlNodeGrandChild.InnerText.Trim()
                                                                            End If
                                                                        End If
                                                                    ' As for the consignee, the city, region, postal
                                                                    ' zone and country code are overwritten by a
                                                                    ' repeated tag, and the last value is kept.
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = xmlNodeGrandChild.InnerText.Trim()
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = xmlNodeGrandChild.InnerText.Trim()
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                ' The manufacturer is added once per
                                                ' cac:ManufacturerParty element, even if none of its
                                                ' children were recognised.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Parties.Add(objParty)
                                        End Select

                                    Next
                                    ' After a Party section, the supporting-document numbering
                                    ' starts again at 1.
                                    nCounterSupportingDocuments = 0
                                    '=========================================================================================================================================='
                                    'Supporting Document Reference
                                    '=========================================================================================================================================='
                                Case "cac:SupportingDocumentReference"
                                    ' At most 10 references are kept per run, numbered 1 to 10,
                                    ' and later ones are dropped. Each
                                    ' cac:SupportingDocumentReference becomes one row even if it
                                    ' has neither cbc:DocumentID nor cbc:Filename.
                                    If nCounterSupportingDocuments < 10 Then
                                        ' A new reference row is built for each kept element and
                                        ' carries the keys and the next sequence number before its
                                        ' children are read.
                                        Dim objSupportingDocRef As New SupportingDocRef
                                        objSupportingDocRef.JobNumber = strJobNumber
                                        objSupportingDocRef.CRNumber = strCRNumber
                                        objSupportingDocRef.UserID = strUserID
                                        objSupportingDocRef.SequenceNumber = (nCounterSupportingDocuments + 1)

                                        ' Here xmlOriginalApplication_Header holds the children of
                                        ' the reference element itself, not of a header.
                                        For Each xmlNodeChildCertificateOfOriginSupportingDocReference In xmlOriginalApplication_Header
                                            xmlSupportingDocRef = xmlNodeChildCertificateOfOriginSupportingDocReference.ChildNodes
                                            strChildNode = xmlNodeChildCertificateOfOriginSupportingDocReference.Name
                                            Select Case strChildNode
                                                Case "cbc:DocumentID"
                                                    ' The document ID and file name are the trimmed
                                                    ' texts of their elements. A repeated element keeps
                                                    ' the last value.
                                                    objSupportingDocRef.DocumentID = xmlNodeChildCertificateOfOriginSupportingDocReference.InnerText.Trim()
                                                Case "cbc:Filename"
                                                    objSupportingDocRef.FileName = xmlNodeChildCertificateOfOriginSupportingDocReference.InnerText.Trim
                                            End Select
                                        Next

                                        ' The row is added after its children are read. The
                                        ' counter moves on only for rows that were actually added.
                                        objCertificateOfOriginApproval.CertificateOfOrigin.SupportingDocRefs.Add(objSupportingDocRef)
                                        nCounterSupportingDocuments += 1
                                    End If
                                    '=========================================================================================================================================='
                                    'Item Information
                                    '=========================================================================================================================================='
                                Case "coo:Item"
                                    ' At most 50 items are kept. An item beyond that is skipped
                                    ' whole, children included, and nCounter stops advancing.
                                    If nCounter < 50 Then

                                        ' Item rows are addressed by nCounter, so Items must be
                                        ' empty when the first coo:Item is read. Otherwise the
                                        ' fields would land on an older row.
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items.Add(New Item)
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).JobNumber = strJobNumber
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).CRNumber = strCRNumber
                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).UserID = strUserID
                                        ' Each child of coo:Item is matched by name. Scalar fields
                                        ' keep the last value when an element repeats.
                                        For Each xmlNodeChildCertificateOfOriginItems In xmlOriginalApplication_Header
                                            xmlItem = xmlNodeChildCertificateOfOriginItems.ChildNodes
                                            strChildNode = xmlNodeChildCertificateOfOriginItems.Name
                                            Select Case strChildNode
                                                Case "cbc:ItemSequenceNumeric"
                                                    ' The item's SequenceNumber comes from the reply.
                                                    ' ItemNumber on its marks and descriptions is its
                                                    ' position instead (nCounter + 1), so the two can
                                                    ' differ when the reply numbers items in a different
                                                    ' way.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).SequenceNumber = Convert.ToInt32(xmlNodeChildCertificateOfOriginItems.InnerText.Trim())
                                                Case "cbc:ItemHarmonizedSystemCode"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).HSCode = xmlNodeChildCertificateOfOriginItems.InnerText.Trim()
                                                Case "cbc:HarmonizedSystemQuantity"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemQuantity = Convert.ToDouble(xmlNodeChildCertificateOfOriginItems.InnerText.Trim())
                                                    ' Only the first attribute is checked. A unitCode
                                                    ' written after another attribute is not read, and
                                                    ' the unit stays as it was.
                                                    If xmlNodeChildCertificateOfOriginItems.Attributes.Count > 0 AndAlso xmlNodeChildCertificateOfOriginItems.Attributes(0).Name = "unitCode" Then
                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemUOM = xmlNodeChildCertificateOfOriginItems.Attributes(0).Value
                                                    End If
                                                Case "cbc:OriginCountry"
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).CountryOrigin = xmlNodeChildCertificateOfOriginItems.InnerText.Trim()
                                                Case "cbc:ItemCIFFOBValue"
                                                    ' The CIF/FOB amount is parsed the same way as the
                                                    ' quantity, using the current culture's number
                                                    ' format.
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).CIFFOBAmount = Convert.ToDouble(xmlNodeChildCertificateOfOriginItems.InnerText.Trim())
                                                ' Shipping marks are capped at 10 per item across
                                                ' all cac:ShippingMarksInformation blocks of that
                                                ' item. Two blocks of 6 marks each give rows 1 to
                                                ' 10, and the last two marks of the second block are
                                                ' dropped.
                                                Case "cac:ShippingMarksInformation"
                                                    ' A block that arrives after the item already holds
                                                    ' 10 marks is skipped without looking at its
                                                    ' children.
                                                    If nCounterItemMarksAndNumbers < 10 Then
                                                        For Each xmlNodeChild In xmlItem
                                                            strChildNode = xmlNodeChild.Name
                                                            Select Case strChildNode
                                                                Case "cbc:ShippingMarks"
                                                                    ' This check stops a single block part-way once the
                                                                    ' tenth mark has been stored. The outer check only
                                                                    ' catches blocks that start at the cap.
                                                                    If nCounterItemMarksAndNumbers >= 10 Then Exit For
                                                                    ' Rows are addressed by the counter, so this item's
                                                                    ' ItemMarksAndNumbers must be empty when its first
                                                                    ' mark is read. Otherwise the fields land on an
                                                                    ' older row.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers(nCounterItemMarksAndNumbers).JobNumber = strJobNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers(nCounterItemMarksAndNumbers).CRNumber = strCRNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers(nCounterItemMarksAndNumbers).UserID = strUserID
                                                                    ' ItemNumber is the position of the kept item, 1 to
                                                                    ' 50, not the number from cbc:ItemSequenceNumeric.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers(nCounterItemMarksAndNumbers).ItemNumber = (nCounter + 1)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers(nCounterItemMarksAndNumbers).SequenceNumber = (nCounterItemMarksAndNumbers + 1)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemMarksAndNumbers(nCounterItemMarksAndNumbers).MarksAndNumbers = xmlNodeChild.InnerText.Trim
                                                                    nCounterItemMarksAndNumbers += 1
                                                            End Select
                                                        Next
                                                    End If
                                                ' The children of cac:ItemCertificate fill the
                                                ' item's single ItemCertificate directly. Repeated
                                                ' scalar elements overwrite, and only descriptions
                                                ' and origin criteria accumulate.
                                                Case "cac:ItemCertificate"
                                                    For Each xmlNodeChild In xmlItem
                                                        xmlItemCertificate = xmlNodeChild.ChildNodes
                                                        strChildNode = xmlNodeChild.Name
                                                        Select Case strChildNode
                                                            Case "cbc:ItemCertificateQuantity"
                                                                ' The certificate quantity is parsed as a
                                                                ' culture-dependent Double. Its unit is taken only
                                                                ' when unitCode is the first attribute of the
                                                                ' element.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemCertificateQuantity = Convert.ToDouble(xmlNodeChild.InnerText.Trim)
                                                                If xmlNodeChild.Attributes.Count > 0 AndAlso xmlNodeChild.Attributes(0).Name = "unitCode" Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemCertificateUOM = xmlNodeChild.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemValue"
                                                                ' The item value is parsed the same way, and an
                                                                ' empty or non-numeric value throws FormatException.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemValue = Convert.ToDouble(xmlNodeChild.InnerText.Trim)
                                                            Case "cac:ItemCertificateDescription"
                                                                ' At most 10 descriptions are kept per item, each
                                                                ' tagged "CDS" and numbered from 1. The counter is
                                                                ' cleared for each item.
                                                                If nCounterItemCertificateDescription < 10 Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions.Add(New ItemCertificateDescription)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).JobNumber = strJobNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).CRNumber = strCRNumber
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).UserID = strUserID
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).ItemNumber = (nCounter + 1)
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).SequenceNumber = (nCounterItemCertificateDescription + 1)
                                                                    ' A description is addressed by the counter, so the
                                                                    ' item's ItemDescriptions must be empty when its
                                                                    ' first description is read.
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).DescriptionType = "CDS"

                                                                    ' Only cbc:Line children of the description are
                                                                    ' read. Other children are ignored.
                                                                    For Each xmlNodeGrandChild In xmlItemCertificate
                                                                        If xmlNodeGrandChild.Name.Equals("cbc:Line") Then
                                                                            ' Up to five cbc:Line elements fill Description1 to
                                                                            ' Description5 in order, and a sixth is dropped. A
                                                                            ' blank line does not use up a slot, so the next
                                                                            ' line fills the same slot.
                                                                            If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description1) = 0 Then
                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description1 = xmlNodeGrandChild.InnerText.Trim
                                                                            Else
                                                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description2) = 0 Then
                                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description2 = xmlNodeGrandChild.InnerText.Trim
                                                                                Else
                                                                                    If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description3) = 0 Then
                                                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description3 = xmlNodeGrandChild.InnerText.Trim
                                                                                    Else
                                                                                        If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description4) = 0 Then
                                                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description4 = xmlNodeGrandChild.InnerText.Trim
                                                                                        Else
                                                                                            If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description5) = 0 Then
                                                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemDescriptions(nCounterItemCertificateDescription).Description5 = xmlNodeGrandChild.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Next
                                                                    nCounterItemCertificateDescription += 1
                                                                End If
                                                            ' The element name cbc:ManufacturerCostDate maps to
                                                            ' ManufacturingCostDate.
                                                            Case "cbc:ManufacturerCostDate"
                                                                With objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate
                                                                    ' The date is read as yyyyMMdd from the first 8
                                                                    ' characters, the same as the departure date. A
                                                                    ' shorter value throws.
                                                                    datValue = New Date(Convert.ToInt32(xmlNodeChild.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeChild.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeChild.InnerText.Trim.Substring(6, 2)))
                                                                    .ManufacturingCostDate = datValue
                                                                End With
                                                            Case "cbc:TextileCategoryCode"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.TextileCategoryCode = xmlNodeChild.InnerText.Trim()
                                                            Case "cbc:TextileQuotaQuantity"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.TextileQuotaQuantity = Convert.ToDouble(xmlNodeChild.InnerText.Trim())
                                                                If xmlNodeChild.Attributes.Count > 0 AndAlso xmlNodeChild.Attributes(0).Name = "unitCode" Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.TextileQuotaUOM = xmlNodeChild.Attributes(0).Value
                                                                End If
                                                            Case "cbc:ItemInvoiceNumber"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ItemInvoiceNumber = xmlNodeChild.InnerText.Trim()
                                                            ' The invoice date follows the same yyyyMMdd rule as
                                                            ' the manufacturing cost date. A value shorter than
                                                            ' 8 characters or an impossible day throws.
                                                            Case "cbc:ItemInvoiceDate"
                                                                With objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate
                                                                    datValue = New Date(Convert.ToInt32(xmlNodeChild.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeChild.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeChild.InnerText.Trim.Substring(6, 2)))
                                                                    .ItemInvoiceDate = datValue
                                                                End With
                                                            Case "cbc:OriginCriterion"
                                                                ' Up to three origin criteria are kept in the order
                                                                ' received, and a fourth is dropped. An empty
                                                                ' criterion does not use up a slot.
                                                                If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.OriginCriterion1) = 0 Then
                                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.OriginCriterion1 = xmlNodeChild.InnerText.Trim
                                                                Else
                                                                    If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.OriginCriterion2) = 0 Then
                                                                        objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.OriginCriterion2 = xmlNodeChild.InnerText.Trim
                                                                    Else
                                                                        If Len(objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.OriginCriterion3) = 0 Then
                                                                            objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.OriginCriterion3 = xmlNodeChild.InnerText.Trim
                                                                        End If
                                                                    End If
                                                                End If
                                                            ' This HS code belongs to the item certificate and
                                                            ' is kept apart from the item's own HSCode, which
                                                            ' comes from cbc:ItemHarmonizedSystemCode.
                                                            Case "cbc:HarmonizedSystemCode"
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.CertificateHSCode = xmlNodeChild.InnerText.Trim()
                                                            Case "cbc:ContentPercent"
                                                                ' The content percentage must be a whole number. A
                                                                ' decimal throws FormatException.
                                                                objCertificateOfOriginApproval.CertificateOfOrigin.Items(nCounter).ItemCertificate.ContentPercent = Convert.ToInt32(xmlNodeChild.InnerText.Trim)
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' These counters are cleared per item, so each item's
                                        ' marks and descriptions are numbered from 1. nCounter
                                        ' moves on only after a kept item.
                                        nCounterSupportingDocuments = 0
                                        nCounterCertificateDetailsOthers = 0
                                        nCounterItemMarksAndNumbers = 0
                                        nCounterItemCertificateDescription = 0
                                        ' A new item row is added only for an item under the cap,
                                        ' so nCounter always equals the number of kept items.
                                        nCounter += 1
                                    End If
                                    '=========================================================================================================================================='
                                    'Summary Information
                                    '=========================================================================================================================================='
                                Case "coo:Summary"
                                    ' Each summary child overwrites its field, so a repeated
                                    ' summary element keeps the last value.
                                    For Each xmlNodeCertificateOfOriginSummary In xmlOriginalApplication_Header
                                        xmlSummary = xmlNodeCertificateOfOriginSummary.ChildNodes
                                        strChildNode = xmlNodeCertificateOfOriginSummary.Name
                                        Select Case strChildNode
                                            Case "cbc:NumberOfItems"
                                                ' NumberOfItems is stored as received and is not
                                                ' compared with Items. A reply with 60 items keeps
                                                ' 60 here while Items holds 50.
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.NumberOfItems = Convert.ToInt32(xmlNodeCertificateOfOriginSummary.InnerText.Trim)
                                            ' The total CIF/FOB value is parsed as a
                                            ' culture-dependent Double and is not compared with
                                            ' the sum of the item amounts.
                                            Case "cbc:TotalCIFFOBValue"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNodeCertificateOfOriginSummary.InnerText.Trim)
                                            Case "cbc:TotalOuterPack"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNodeCertificateOfOriginSummary.InnerText.Trim)
                                                ' As with item quantities, the unit is read only
                                                ' when unitCode is the first attribute.
                                                If xmlNodeCertificateOfOriginSummary.Attributes.Count > 0 AndAlso xmlNodeCertificateOfOriginSummary.Attributes(0).Name = "unitCode" Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalOuterPackUOM = xmlNodeCertificateOfOriginSummary.Attributes(0).Value
                                                End If
                                            ' The gross weight and its unit follow the same
                                            ' parsing and first-attribute rule as the outer pack
                                            ' total.
                                            Case "cbc:TotalGrossWeight"
                                                objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNodeCertificateOfOriginSummary.InnerText.Trim)
                                                If xmlNodeCertificateOfOriginSummary.Attributes.Count > 0 AndAlso xmlNodeCertificateOfOriginSummary.Attributes(0).Name = "unitCode" Then
                                                    objCertificateOfOriginApproval.CertificateOfOrigin.Summary.TotalGrossWeightUOM = xmlNodeCertificateOfOriginSummary.Attributes(0).Value
                                                End If
                                        End Select

                                    Next
                            End Select
                        Next
                        'Certificate of Origin / Approval
                        nCounter = 0
                        ' These resets let a second coo:OriginalApplication number its remarks,
                        ' documents and items from 1 again.
                        nCounterSupportingDocuments = 0
                        nCounterHeaderRemarks = 0
                        nCounter = 0
                    ' An Approval can appear before or after the OriginalApplication. Each is read
                    ' independently, and only the approval condition counter is shared between
                    ' Approval elements.
                    Case "coo:Approval"
                        ' Approval data is stored on objCertificateOfOriginApproval.Header, not on
                        ' CertificateOfOrigin.Header, so the two headers hold separate values.
                        Dim objPermit As New Permit(strJobNumber, strCRNumber, strUserID)

                        ' Each child of coo:Approval is matched by name. The certificate number
                        ' and approval date keep the last value if repeated.
                        For Each xmlNodeCertificateOfOriginApproval In xmlOriginalApplication
                            xmlApproval = xmlNodeCertificateOfOriginApproval.ChildNodes
                            strChildNode = xmlNodeCertificateOfOriginApproval.Name
                            Select Case strChildNode
                                Case "cbc:CertificateNumber"
                                    ' The certificate number goes to the approval header, next to
                                    ' PermitApprovalDate.
                                    objCertificateOfOriginApproval.Header.CertificateNumber = xmlNodeCertificateOfOriginApproval.InnerText.Trim()
                                Case "cbc:CertificateApprovalDate"
                                    With objCertificateOfOriginApproval.Header
                                        ' The approval date is read as yyyyMMdd, and any time part
                                        ' is ignored. A shorter value throws.
                                        datValue = New Date(Convert.ToInt32(xmlNodeCertificateOfOriginApproval.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNodeCertificateOfOriginApproval.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNodeCertificateOfOriginApproval.InnerText.Trim.Substring(6, 2)))
                                        ' The approval date goes to PermitApprovalDate on the
                                        ' approval header, at midnight with
                                        ' DateTimeKind.Unspecified.
                                        .PermitApprovalDate = datValue
                                    End With
                                Case "cac:SCApprovalCondition"
                                    ' At most 20 conditions are kept, numbered 1 to 20, and later
                                    ' ones are dropped. Each row is addressed by the counter, so
                                    ' SCApprovalConditions must be empty when the first condition
                                    ' is read.
                                    If nCounterApprovalConditions < 20 Then
                                        ' The constructor already receives the three keys, and
                                        ' they are set again below. The stored row keeps the
                                        ' values assigned last.
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions.Add(New PermitApprovalCondition(strJobNumber, strCRNumber, strUserID))
                                        ' These assignments use the counter as the list index, so
                                        ' they reach the row just added only when the list held no
                                        ' rows before this Approval.
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).JobNumber = strJobNumber
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).CRNumber = strCRNumber
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).UserID = strUserID
                                        ' The condition number is the position of the kept
                                        ' condition within this Approval, 1 to 20, not a value
                                        ' taken from the reply.
                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).SequenceNumber = (nCounterApprovalConditions + 1)

                                        ' The children of a condition are matched by name. A
                                        ' repeated agency code, condition code or description
                                        ' keeps the last value.
                                        For Each xmlNodeChildCertificateOfOriginApproval In xmlApproval

                                            strChildNode = xmlNodeChildCertificateOfOriginApproval.Name
                                            Select Case strChildNode
                                                Case "cbc:AgencyCode"
                                                    ' The agency and condition codes are stored as
                                                    ' trimmed text, unlike the description below.
                                                    objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).AgencyCode = xmlNodeChildCertificateOfOriginApproval.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).ConditionCode = xmlNodeChildCertificateOfOriginApproval.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' Unlike the other fields, the description is not
                                                    ' trimmed, and the 512 limit counts leading and
                                                    ' trailing whitespace. Only text longer than 512
                                                    ' characters is passed through RemoveExtraSpaces.
                                                    ' Shorter text is stored exactly as received.
                                                    If Len(xmlNodeChildCertificateOfOriginApproval.InnerText) > 512 Then
                                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNodeChildCertificateOfOriginApproval.InnerText)
                                                    Else
                                                        objCertificateOfOriginApproval.Header.SCApprovalConditions(nCounterApprovalConditions).ConditionCodeDescription1 = xmlNodeChildCertificateOfOriginApproval.InnerText
                                                    End If
                                            End Select
                                        Next
                                        ' The counter advances once per kept condition, even if
                                        ' the condition had no recognised children.
                                        nCounterApprovalConditions += 1
                                    End If
                            End Select
                        Next
                        ' The reset lets a second coo:Approval number its conditions from 1 again.
                        nCounterApprovalConditions = 0
                End Select
            End If
        Next

        'Clear the status message of the job in the in-tray
        CheckAndClearStatusMessage(strJobNumber, strCRNumber, strUserID)

        ' This runs only after the loop, so it sees every value read above, including the message
        ' type taken from cbc:CommonAccessReference.
        objCertificateOfOriginApproval.Update_MessageType()

        '========================================================================================'
        'Insert the received date field for the job
        '========================================================================================'
        Dim objMessage As New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' The record is always loaded as "COODCI", whatever message type the reply carried.
        objMessage.MessageType = "COODCI"
        ' The stored record is loaded before any change. Fields not set below are written back
        ' with their stored values by Update.
        objMessage.LoadRecord()
        ' The submission date is read from the loaded record and assigned back unchanged, so
        ' Update writes the same date that was stored.
        datValue = objMessage.DateSubmitted
        objMessage.DateSubmitted = datValue
        ' Marking the message printable, received now (local time) and status "R" happens only
        ' after the whole reply has been read without an exception.
        objMessage.PermitPrintIndicator = True
        objMessage.DateReceived = Date.Now
        objMessage.MessageStatus = "R"
        ' Update is not guarded. If it throws, the exception reaches the caller and the audit
        ' entry below is not written.
        objMessage.Update()

        ' The audit text joins the job number and message type. Job "J1" gives "Receive Document
        ' References : J1/COODCI".
        trademessage.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/COODCI")

        '========================================================================================'
        'End : insert the received date field for the job
        '========================================================================================'

        trademessage = Nothing

        ' The caller gets the message object as it was saved, with DateReceived and MessageStatus
        ' already set.
        Return objMessage
    End Function

#End Region

End Class
