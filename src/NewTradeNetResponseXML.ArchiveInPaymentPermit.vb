Imports System.Xml
Imports CalnoRix.Reports
Imports CalnoRix.Utilities
Imports TradEPermit.UC

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Fills objInPaymentPermit in place from the nodes of one archived inbound-payment permit
    ''' response, saves it, then marks the IPTPMT message for this job as received and writes an
    ''' audit-trail entry. strJobNumber, strCRNumber and strUserID are stamped on every child record
    ''' built here, and strRecipientID becomes the header's DeclarantID. Child collections are only
    ''' appended to, and many are addressed by a running counter rather than by Count - 1. They must
    ''' be empty on entry for those counters to point at the entries just added. There is no
    ''' exception handling, so a malformed number or date anywhere throws out of the method before
    ''' anything is saved. The caller's object is then left partly filled.
    ''' </summary>
    Private Shared Function saveArchiveInPaymentPermit(ByRef objInPaymentPermit As InPaymentPermit, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradeNetMessage
        ' The numbered child-list and node variables follow the nesting depth. xmlNodeInnerN is
        ' the node being read at depth N, and xmlChildNodesN usually holds the children of the
        ' node one level up. Because each depth has its own pair, an inner loop leaves the node an
        ' outer loop is on untouched. xmlNodeName is the exception: one string shared by every
        ' depth. That works because each Select Case evaluates its expression once on entry.
        ' Overwriting xmlNodeName in an inner loop therefore never changes which outer case is
        ' running.
        Dim xmlChildNodes As XmlNodeList
        Dim xmlChildNodes1 As XmlNodeList
        Dim xmlChildNodes2 As XmlNodeList
        Dim xmlChildNodes3 As XmlNodeList
        Dim xmlChildNodes4 As XmlNodeList
        Dim xmlChildNodes5 As XmlNodeList
        Dim xmlNodeName As String
        Dim xmlNodeInner As XmlNode
        Dim xmlNodeInner1 As XmlNode
        Dim xmlNodeInner2 As XmlNode
        Dim xmlNodeInner3 As XmlNode
        Dim xmlNodeInner4 As XmlNode
        Dim xmlNodeInner5 As XmlNode
        ' supportdoc is built completely before it is added to the list. A new instance is made
        ' for each kept reference, so references already in SupportingDocRefs are not changed when
        ' the next one is filled.
        Dim supportdoc As SupportingDocRef
        ' xmlAttributeInner walks the attributes of invoice amount elements, looking for
        ' currencyID by name rather than by position.
        Dim xmlAttributeInner As XmlAttribute
        ' rptReports exists only for the single audit-trail write at the end of the method.
        Dim rptReports As Reports
        ' objHeader is a separate Header object created and loaded after the permit is saved. It
        ' is a new instance, apart from the objInPaymentPermit.InPayment.Header that is filled
        ' from the message.
        Dim objHeader As Header
        ' objParty is given a new Party for every party element. Each object already added to
        ' Parties is therefore left as it was when it was added.
        Dim objParty As Party
        ' objTradeNetMessage is the message record that is loaded, stamped with dates and status,
        ' updated and then returned.
        Dim objTradeNetMessage As TradeNetMessage
        ' Each counter below does two jobs: it indexes the row just added to its list, and value +
        ' 1 gives that row its 1-based SequenceNumber. Some counters are shared between sections.
        ' numOfCPC and numOfCPCSub serve header remarks, procedure codes and processing codes, and
        ' numOfCPC later counts CA approval conditions in cac:Permit. The reset points after each
        ' section are what keep these uses apart.
        Dim numOfCPCSub As Integer
        ' numOfLicence caps and numbers licence rows. It is the one counter set to 1 rather than 0
        ' before the loop.
        Dim numOfLicence As Integer
        ' numOfSupportingDoc caps supporting document references at ten and gives each kept
        ' reference its SequenceNumber.
        Dim numOfSupportingDoc As Integer
        ' numOfInvoice caps invoices at 20 and is also the index of the invoice row being filled.
        Dim numOfInvoice As Integer
        ' numOfItem is the position of the current item among the items kept. Child rows of an
        ' item use numOfItem + 1 as their ItemNumber.
        Dim numOfItem As Integer
        Dim numOfCPC As Integer
        ' numOfCASCAdd counts additional identifications within one CASC product. It restarts at 0
        ' for each product and again for each item.
        Dim numOfCASCAdd As Integer
        ' numOfMarkNo indexes and numbers shipping-mark rows within the current item.
        Dim numOfMarkNo As Integer
        ' numOfItemDesp indexes and numbers goods-description rows within the current item.
        Dim numOfItemDesp As Integer
        ' numOfCASCProduct indexes CASC product rows within the current item and caps them at
        ' five.
        Dim numOfCASCProduct As Integer
        ' numOfSCCondition counts SC approval conditions in cac:Permit. It is zeroed after every
        ' child of ipt:Declaration and again after cac:Permit.
        Dim numOfSCCondition As Integer
        ' numOfCargoTransportEquipment indexes equipment rows within ipt:Cargo and is zeroed when
        ' that section ends.
        Dim numOfCargoTransportEquipment As Integer
        ' numOftransport indexes transport rows within ipt:Transport and is zeroed when that
        ' section ends.
        Dim numOftransport As Integer
        ' dtReceived and dtSubmitted are filled from cac:OriginalDateDetails. They are copied to
        ' the message record only after the whole node list has been read. As Date locals they
        ' start at DateTime.MinValue, which the code after the loop tests for.
        Dim dtReceived As DateTime
        Dim dtSubmitted As DateTime

        ' numOfCargoTransportEquipment and numOftransport get no assignment here; as Integer
        ' locals they start at 0.
        numOfItem = 0
        ' Every per-section counter starts at 0. The first row added to each list is therefore
        ' written through index 0 and numbered 1.
        numOfInvoice = 0
        numOfSupportingDoc = 0
        numOfSCCondition = 0
        numOfCPC = 0
        numOfCPCSub = 0
        numOfCASCAdd = 0
        numOfItemDesp = 0
        numOfMarkNo = 0
        numOfCASCProduct = 0
        ' numOfLicence alone starts at 1. Wherever it is tested or used below, it is one more than
        ' the number of cac:Licence elements already seen.
        numOfLicence = 1

        'AM01
        For Each xmlNodeInner In xmlBase2
            ' ChildNodes is captured before the name test, so the branches below can walk the
            ' children of whichever element matched.
            xmlChildNodes = xmlNodeInner.ChildNodes

            ' Every XmlNode kind reports a non-empty Name, such as #text or #comment. In practice
            ' this test lets every node through, and the name switches below do the filtering.
            If xmlNodeInner.Name.Length > 0 Then
                ' xmlNodeName is reused at every depth. Here it holds the qualified name of the
                ' top-level node.
                xmlNodeName = xmlNodeInner.Name

                ' Matching throughout is on the qualified Name, prefix included. An element is
                ' recognised only when the sender uses the same ipt:, cac: and cbc: prefixes
                ' written in these cases.
                Select Case xmlNodeName
                    ' Text nodes report the name #text. The empty case skips them here and in
                    ' every nested Select below, so only element children are read.
                    Case "#text"

                    ' Any name other than #text reaches the nested Select, which compares it
                    ' again. A comment node reaches it too and simply matches none of the cases.
                    Case Else
                        '1-10 
                        Select Case xmlNodeName
                            ' Only three top-level elements are read: ipt:Declaration,
                            ' cac:OriginalDateDetails and cac:Permit. Any other name is passed
                            ' over without notice.
                            Case "ipt:Declaration"
                                ' Each child of ipt:Declaration is one section (header, cargo,
                                ' transport, parties, licences, supporting documents, invoices,
                                ' items or summary). Sections are handled in document order.
                                ' Several counters persist from one section to the next, so the
                                ' reset points after each section matter.
                                For Each xmlNodeInner1 In xmlChildNodes
                                    ' ChildNodes of each section is captured before its name is
                                    ' tested, so whichever section handler runs can loop over it.
                                    xmlChildNodes1 = xmlNodeInner1.ChildNodes
                                    xmlNodeName = xmlNodeInner1.Name

                                    ' Text nodes between sections fall into the empty case and do
                                    ' nothing.
                                    Select Case xmlNodeName
                                        Case "#text"

                                        ' Only named sections reach the section switch. An
                                        ' unrecognised section name matches none of its cases and
                                        ' is skipped. The counter resets that follow this switch
                                        ' still run for it.
                                        Case Else
                                            '1-10 
                                            Select Case xmlNodeName
                                                ' In the header section numOfCPC counts procedure
                                                ' codes and numOfCPCSub counts remarks and
                                                ' processing codes. Both are zeroed again once the
                                                ' header ends.
                                                Case "ipt:Header"
                                                    ' The header's direct children are handled one at a
                                                    ' time. Scalar header fields are overwritten if an
                                                    ' element repeats, while remarks and procedure codes
                                                    ' append rows to their lists.
                                                    For Each xmlNodeInner2 In xmlChildNodes1
                                                        xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                        xmlNodeName = xmlNodeInner2.Name

                                                        Select Case xmlNodeName
                                                            Case "#text"

                                                            ' Every element child of ipt:Header passes through
                                                            ' here. Text nodes skip both the DeclarantID stamp
                                                            ' and the field switch.
                                                            Case Else
                                                                ' This runs for every non-text child of ipt:Header,
                                                                ' before the field switch below. DeclarantID
                                                                ' therefore already holds strRecipientID by the time
                                                                ' any header field is matched, and tests on
                                                                ' DeclarantID further down see that value.
                                                                objInPaymentPermit.InPayment.Header.DeclarantID = strRecipientID

                                                                '1-48 
                                                                Select Case xmlNodeName
                                                                    ' A repeated cbc:MessageReference overwrites the
                                                                    ' earlier value, as with every scalar header field
                                                                    ' in this switch.
                                                                    Case "cbc:MessageReference"
                                                                        objInPaymentPermit.InPayment.Header.MessageReference = xmlNodeInner2.InnerText.Trim()
                                                                    ' The UCR group has three values, each copied as
                                                                    ' trimmed text. Its cbc:Date is not split into year,
                                                                    ' month and day the way the date elements elsewhere
                                                                    ' in this method are.
                                                                    Case "cac:UniqueReferenceNumber"
                                                                        '1-3 UCR 
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            ' Inside the UCR group only the element names are
                                                                            ' read. Attributes are not looked at.
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    '1-3 UCR 
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:ID"
                                                                                            objInPaymentPermit.InPayment.Header.UCRID = xmlNodeInner3.InnerText.Trim()
                                                                                        Case "cbc:Date"
                                                                                            objInPaymentPermit.InPayment.Header.UCRDate = xmlNodeInner3.InnerText.Trim()
                                                                                        Case "cbc:SequenceNumeric"
                                                                                            objInPaymentPermit.InPayment.Header.UCRSequence = xmlNodeInner3.InnerText.Trim()

                                                                                    End Select
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:IssuingAuthorityID"
                                                                        ' DeclarantID was set from strRecipientID just
                                                                        ' above, so IssuingAuthorityID is kept only when
                                                                        ' strRecipientID is empty or Nothing. Len treats
                                                                        ' Nothing as length 0. If a non-empty recipient ID
                                                                        ' is passed, any cbc:IssuingAuthorityID in the
                                                                        ' message is ignored.
                                                                        If Len(objInPaymentPermit.InPayment.Header.DeclarantID) <= 0 Then
                                                                            objInPaymentPermit.InPayment.Header.IssuingAuthorityID = xmlNodeInner2.InnerText.Trim()
                                                                        End If
                                                                    Case "cbc:CommonAccessReference"
                                                                        ' The common access reference is stored as the
                                                                        ' message type on both the message record and the
                                                                        ' header.
                                                                        objInPaymentPermit.InPayment.TradeNetMessage.MessageType = xmlNodeInner2.InnerText.Trim
                                                                        objInPaymentPermit.InPayment.Header.MessageType = xmlNodeInner2.InnerText.Trim()
                                                                    ' DeclarationType is recorded with no check. Its
                                                                    ' presence is what later decides whether
                                                                    ' cbc:ApplicationType is kept.
                                                                    Case "cbc:DeclarationType"
                                                                        objInPaymentPermit.InPayment.Header.DeclarationType = xmlNodeInner2.InnerText.Trim()
                                                                    Case "cbc:ApplicationType"
                                                                        ' ApplicationType is kept only while DeclarationType
                                                                        ' is still empty, so the result depends on element
                                                                        ' order. A cbc:DeclarationType that comes earlier in
                                                                        ' the header suppresses it; one that comes later
                                                                        ' does not.
                                                                        If Len(objInPaymentPermit.InPayment.Header.DeclarationType) <= 0 Then
                                                                            objInPaymentPermit.InPayment.Header.ApplicationType = xmlNodeInner2.InnerText.Trim()
                                                                        End If
                                                                    Case "cbc:DeclarationIndicator"
                                                                        ' Convert.ToBoolean accepts only true or false, in
                                                                        ' any letter case and with surrounding whitespace.
                                                                        ' Values such as 1, 0, Y or an empty string throw
                                                                        ' FormatException.
                                                                        objInPaymentPermit.InPayment.Header.DeclarationIndicator = Convert.ToBoolean(xmlNodeInner2.InnerText.Trim())
                                                                    ' PreviousPermitNumber is copied as trimmed text, so
                                                                    ' an empty element stores an empty string.
                                                                    Case "cbc:PreviousPermitNumber"
                                                                        objInPaymentPermit.InPayment.Header.PreviousPermitNumber = xmlNodeInner2.InnerText.Trim()
                                                                    Case "cac:Remarks"
                                                                        ' Text children have no case of their own here, but
                                                                        ' the only matched name is cbc:FreeText, so they
                                                                        ' fall through unmatched.
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "cbc:FreeText"
                                                                                    ' One HeaderRemarks row is added per cbc:FreeText
                                                                                    ' and addressed as the last entry in the list.
                                                                                    ' numOfCPCSub is borrowed as a 1-based running
                                                                                    ' number, so three FreeText lines get SequenceNumber
                                                                                    ' 1, 2 and 3.
                                                                                    objInPaymentPermit.InPayment.HeaderRemarks.Add(New HeaderRemarks)
                                                                                    ' Count - 1 always addresses the row just added,
                                                                                    ' whatever HeaderRemarks held before. Only the
                                                                                    ' SequenceNumber of a remark row depends on the
                                                                                    ' counter.
                                                                                    objInPaymentPermit.InPayment.HeaderRemarks(objInPaymentPermit.InPayment.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                                                    objInPaymentPermit.InPayment.HeaderRemarks(objInPaymentPermit.InPayment.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                                                    objInPaymentPermit.InPayment.HeaderRemarks(objInPaymentPermit.InPayment.HeaderRemarks.Count - 1).UserID = strUserID
                                                                                    objInPaymentPermit.InPayment.HeaderRemarks(objInPaymentPermit.InPayment.HeaderRemarks.Count - 1).Remarks = xmlNodeInner3.InnerText.Trim()
                                                                                    ' Two cac:Remarks elements in one header each number
                                                                                    ' their lines from 1, because numOfCPCSub is zeroed
                                                                                    ' when each remarks element ends.
                                                                                    objInPaymentPermit.InPayment.HeaderRemarks(objInPaymentPermit.InPayment.HeaderRemarks.Count - 1).SequenceNumber = numOfCPCSub + 1

                                                                                    numOfCPCSub = numOfCPCSub + 1
                                                                            End Select

                                                                        Next
                                                                        ' Zeroed so the processing-code counter of a
                                                                        ' following cac:CustomsProcedureCodeInformation
                                                                        ' starts from 0 and does not continue the remark
                                                                        ' numbering.
                                                                        numOfCPCSub = 0
                                                                    ' The case label has no prefix. Only an element
                                                                    ' named exactly AdditionalRecipientID, without cbc:
                                                                    ' or any other prefix, reaches it.
                                                                    Case "AdditionalRecipientID"
                                                                        ' Three slots are filled in order: the first
                                                                        ' recipient goes to AdditionalRecipientID1, the next
                                                                        ' to 2, the next to 3. A fourth or later one is
                                                                        ' dropped. A slot counts as free while its length is
                                                                        ' 0.
                                                                        If Len(objInPaymentPermit.InPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                                            objInPaymentPermit.InPayment.Header.AdditionalRecipientID1 = xmlNodeInner2.InnerText.Trim()
                                                                        ElseIf Len(objInPaymentPermit.InPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                                            objInPaymentPermit.InPayment.Header.AdditionalRecipientID2 = xmlNodeInner2.InnerText.Trim()
                                                                        ElseIf Len(objInPaymentPermit.InPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                                            objInPaymentPermit.InPayment.Header.AdditionalRecipientID3 = xmlNodeInner2.InnerText.Trim()
                                                                        End If
                                                                    ' BankerGuaranteeCode is copied as trimmed text. A
                                                                    ' repeated element replaces it.
                                                                    Case "cbc:BankerGuaranteeCode"
                                                                        objInPaymentPermit.InPayment.Header.BankerGuaranteeCode = xmlNodeInner2.InnerText.Trim()
                                                                    ' A HeaderCustomsProcedureCode row is added before
                                                                    ' its children are read and is then filled through
                                                                    ' numOfCPC. numOfCPC equals the new row's index only
                                                                    ' while HeaderCustomsProcedureCodes started empty.
                                                                    ' It advances once after every such element.
                                                                    Case "cac:CustomsProcedureCodeInformation"
                                                                        '1-6 CSP Information
                                                                        objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode)
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"


                                                                                ' These stamps are written again for every element
                                                                                ' child, always with the same values. A
                                                                                ' procedure-code element whose children are all text
                                                                                ' leaves its row without job, CR number, user or
                                                                                ' sequence values.
                                                                                Case Else
                                                                                    '1-6 CSP Information
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).JobNumber = strJobNumber
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).CRNumber = strCRNumber
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).UserID = strUserID
                                                                                    ' The first procedure code gets SequenceNumber 1 and
                                                                                    ' the second gets 2. numOfCPC is 0 for the first and
                                                                                    ' is raised after each element.
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).SequenceNumber = numOFCPC + 1


                                                                                    'AM08
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:CustomsProcedureCode"
                                                                                            ' A repeated cbc:CustomsProcedureCode inside one
                                                                                            ' element overwrites the earlier code on the same
                                                                                            ' row.
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).CustomsProcedureCode = xmlNodeInner3.InnerText.Trim()
                                                                                        Case "cac:CPCProcessingCode"
                                                                                            ' Each cac:CPCProcessingCode becomes a child row
                                                                                            ' that carries its parent's SequenceNumber plus its
                                                                                            ' own 1-based AdditionalSequenceNumber. For the
                                                                                            ' second procedure code with two processing codes,
                                                                                            ' the pairs are (2,1) and (2,2).
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode)
                                                                                            ' numOfCPCSub is 0 when each procedure code begins.
                                                                                            ' It therefore matches the index of the processing
                                                                                            ' code just added, as long as that procedure code's
                                                                                            ' list started empty.
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).JobNumber = strJobNumber
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).CRNumber = strCRNumber
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).UserID = strUserID
                                                                                            ' The parent's SequenceNumber was written by the
                                                                                            ' stamps above before this inner switch ran. A
                                                                                            ' cac:CPCProcessingCode that is the first child of
                                                                                            ' its procedure code still copies the right number.
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).SequenceNumber = objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).SequenceNumber
                                                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).AdditionalSequenceNumber = numOfCPCSub + 1

                                                                                            ' Enumerating an XmlNode directly walks its child
                                                                                            ' nodes, the same as its ChildNodes list.
                                                                                            For Each xmlNodeInner4 In xmlNodeInner3
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            ' Each of the three processing codes is copied as
                                                                                                            ' trimmed text. A missing one leaves that field as
                                                                                                            ' the new row had it.
                                                                                                            Case "cbc:ProcessingCodeOne"
                                                                                                                objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).ProcessingCodeOne = xmlNodeInner4.InnerText.Trim()
                                                                                                            Case "cbc:ProcessingCodeTwo"
                                                                                                                objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).ProcessingCodeTwo = xmlNodeInner4.InnerText.Trim()
                                                                                                            Case "cbc:ProcessingCodeThree"
                                                                                                                objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(numOFCPC).HeaderCustomsProcessingCodes(numOfCPCSub).ProcessingCodeThree = xmlNodeInner4.InnerText.Trim()

                                                                                                        End Select
                                                                                                End Select
                                                                                            Next

                                                                                            ' numOfCPCSub advances only after a processing
                                                                                            ' code's children are all read, so it indexes the
                                                                                            ' entry just added throughout those children.
                                                                                            numOfCPCSub = numOfCPCSub + 1
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        ' The counter advances once per procedure-code
                                                                        ' element, whether or not a child supplied a code.
                                                                        ' The next element therefore gets the next row and
                                                                        ' the next sequence number.
                                                                        numOfCPC = numOfCPC + 1
                                                                        ' Processing-code numbering restarts at 1 for each
                                                                        ' procedure code.
                                                                        numOfCPCSub = 0

                                                                    Case "cbc:SubmissionDatetime"
                                                                        Dim tmpHeader As Header = objInPaymentPermit.InPayment.Header
                                                                        ' The text is read by fixed positions: characters
                                                                        ' 1-4 year, 5-6 month, 7-8 day, 9-10 hour, 11-12
                                                                        ' minute and 13-14 second. Anything after the 14th
                                                                        ' character is ignored. Fewer than 14 characters
                                                                        ' throw ArgumentOutOfRangeException from Substring,
                                                                        ' and non-digits throw FormatException. An
                                                                        ' impossible month, day or time throws
                                                                        ' ArgumentOutOfRangeException from the DateTime
                                                                        ' constructor. The result is marked Local without
                                                                        ' any time-zone conversion.
                                                                        Dim tmpDate As New DateTime(Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                                        tmpHeader.SubmissionDatetime = tmpDate
                                                                End Select
                                                        End Select
                                                    Next

                                                    numOfCPCSub = 0
                                                    ' Both counters are zeroed after the header, so
                                                    ' later sections that reuse them start from 0.
                                                    numOfCPC = 0

                                                ' Cargo fields are single values on one Cargo
                                                ' object. Transport equipment is the exception: it
                                                ' appends a row for each cac:TransportEquipment.
                                                Case "ipt:Cargo"
                                                    For Each xmlNodeInner2 In xmlChildNodes1
                                                        xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                        xmlNodeName = xmlNodeInner2.Name

                                                        Select Case xmlNodeName
                                                            Case "#text"

                                                            Case Else
                                                                '1-19 Cargo 
                                                                Select Case xmlNodeName
                                                                    ' The packing type is copied as trimmed text. A
                                                                    ' repeated element replaces it.
                                                                    Case "cbc:CargoPackingType"
                                                                        objInPaymentPermit.InPayment.Cargo.CargoPackingType = xmlNodeInner2.InnerText.Trim()
                                                                    ' Release and receipt locations each read a code and
                                                                    ' a name. A repeated location element overwrites the
                                                                    ' earlier values.
                                                                    Case "cac:ReleaseLocation"
                                                                        '7-8 Release Location
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    '7-8 Release Location
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:LocationCode"
                                                                                            objInPaymentPermit.InPayment.Cargo.ReleaseLocationCode = xmlNodeInner3.InnerText.Trim()
                                                                                        Case "cbc:LocationName"
                                                                                            objInPaymentPermit.InPayment.Cargo.ReleaseLocationNameAddress = xmlNodeInner3.InnerText.Trim()
                                                                                    End Select
                                                                            End Select
                                                                        Next
                                                                    Case "cac:ReceiptLocation"
                                                                        '15-16 Receipt Location
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    '15-16 Receipt Location
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:LocationCode"
                                                                                            objInPaymentPermit.InPayment.Cargo.ReceiptLocationCode = xmlNodeInner3.InnerText.Trim()
                                                                                        Case "cbc:LocationName"
                                                                                            objInPaymentPermit.InPayment.Cargo.ReceiptLocationNameAddress = xmlNodeInner3.InnerText.Trim()
                                                                                    End Select
                                                                            End Select
                                                                        Next
                                                                    ' The storage location is a group like the release
                                                                    ' and receipt locations, but only its code is
                                                                    ' stored.
                                                                    Case "cac:StorageLocation"
                                                                        '9-10 Storage Location
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    '9-10 Storage Location
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:LocationCode"
                                                                                            ' Only the code is read for the storage location; a
                                                                                            ' cbc:LocationName under it is ignored.
                                                                                            objInPaymentPermit.InPayment.Cargo.StorageLocationCode = xmlNodeInner3.InnerText.Trim()

                                                                                    End Select
                                                                            End Select
                                                                        Next
                                                                    Case "cac:TransportEquipment"
                                                                        '18-20 Cargo TransportEquipment
                                                                        objInPaymentPermit.InPayment.CargoTransportEquipments.Add(New CargoTransportEquipment)
                                                                        ' Every element child of the equipment stamps job,
                                                                        ' CR number and user again before its own field is
                                                                        ' matched, the same pattern as the procedure codes.
                                                                        ' The row is addressed by
                                                                        ' numOfCargoTransportEquipment, which matches the
                                                                        ' row just added only while CargoTransportEquipments
                                                                        ' started empty.
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    ' Only the first 99 equipment elements, indexes 0 to
                                                                                    ' 98, have their fields written.
                                                                                    If numOfCargoTransportEquipment < 99 Then
                                                                                        '18-20 Cargo TransportEquipment
                                                                                        objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).JobNumber = strJobNumber
                                                                                        objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).CRNumber = strCRNumber
                                                                                        objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).UserID = strUserID

                                                                                        'AM08
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:SequenceNumeric"
                                                                                                ' The sequence number comes from the message, not
                                                                                                ' from the running counter. Text that is not a whole
                                                                                                ' number throws FormatException.
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).SequenceNumber = Convert.ToInt32(xmlNodeInner3.InnerText.Trim())
                                                                                            ' EquipmentID is copied as trimmed text.
                                                                                            Case "cbc:EquipmentID"
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).EquipmentID = xmlNodeInner3.InnerText.Trim()
                                                                                            Case "cbc:SizeTypeCode"
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).SizeTypeCode = String.Empty
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).SizeCode = String.Empty
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).TypeCode = String.Empty
                                                                                                ' The combined code is split by position with Mid,
                                                                                                ' which is 1-based and does not throw on short text.
                                                                                                ' For ABCDEFGH, TypeCode is ABC, SizeCode is DEFGH
                                                                                                ' and SizeTypeCode keeps all eight characters. For
                                                                                                ' AB, TypeCode is AB and SizeCode is empty.
                                                                                                ' Characters past the eighth appear only in
                                                                                                ' SizeTypeCode.
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).TypeCode = Mid(xmlNodeInner3.InnerText.Trim(), 1, 3)
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).SizeCode = Mid(xmlNodeInner3.InnerText.Trim(), 4, 5)
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).SizeTypeCode = xmlNodeInner3.InnerText.Trim()

                                                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                                                ' Parsed as a whole number; a weight such as 1250.5
                                                                                                ' throws FormatException.
                                                                                                objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cac:TransportEquipmentSeal"
                                                                                                For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                    xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                    xmlNodeName = xmlNodeInner4.Name

                                                                                                    Select Case xmlNodeName
                                                                                                        Case "#text"

                                                                                                        Case Else
                                                                                                            Select Case xmlNodeName
                                                                                                                Case "cbc:SealID"
                                                                                                                    objInPaymentPermit.InPayment.CargoTransportEquipments(numOfCargoTransportEquipment).TransportEquipmentSealID = xmlNodeInner3.InnerText.Trim()

                                                                                                            End Select
                                                                                                    End Select
                                                                                                Next

                                                                                        End Select
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                        ' This counts every equipment element, including any
                                                                        ' past the cap, and is zeroed when the cargo section
                                                                        ' ends.
                                                                        numOfCargoTransportEquipment = numOfCargoTransportEquipment + 1
                                                                    ' SupplyIndicator goes through Convert.ToBoolean, as
                                                                    ' the header's DeclarationIndicator does. Only true
                                                                    ' or false in any letter case is accepted, and
                                                                    ' anything else throws FormatException.
                                                                    Case "cbc:SupplyIndicator"
                                                                        objInPaymentPermit.InPayment.Cargo.SupplyIndicator = Convert.ToBoolean(xmlNodeInner2.InnerText.Trim())
                                                                    Case "cbc:BlanketStartDate"
                                                                        ' Date only, from the first eight characters as
                                                                        ' year, month and day. A shorter value throws
                                                                        ' ArgumentOutOfRangeException.
                                                                        objInPaymentPermit.InPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New DateTime(Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(6, 2)))
                                                                End Select
                                                        End Select
                                                    Next
                                                    ' Zeroed after the cargo section, so a second
                                                    ' ipt:Cargo would index its equipment rows from 0
                                                    ' again.
                                                    numOfCargoTransportEquipment = 0
                                                ' Transport rows are appended, one per inward
                                                ' transport. Each row's fields come from its nested
                                                ' transport-means group and from its own arrival
                                                ' date and loading port.
                                                Case "ipt:Transport"
                                                    For Each xmlNodeInner2 In xmlChildNodes1
                                                        xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                        xmlNodeName = xmlNodeInner2.Name

                                                        Select Case xmlNodeName
                                                            Case "#text"

                                                            ' Only cac:InwardTransport is read under
                                                            ' ipt:Transport, and every entry gets the direction
                                                            ' IN.
                                                            Case "cac:InwardTransport"
                                                                '1-18 Transport
                                                                objInPaymentPermit.InPayment.Transports.Add(New Transport)
                                                                ' The new row is addressed through numOftransport
                                                                ' rather than Count - 1. The row written matches the
                                                                ' row just added only while Transports started
                                                                ' empty.
                                                                objInPaymentPermit.InPayment.Transports(numOftransport).Direction = "IN"
                                                                objInPaymentPermit.InPayment.Transports(numOftransport).JobNumber = strJobNumber
                                                                objInPaymentPermit.InPayment.Transports(numOftransport).CRNumber = strCRNumber
                                                                objInPaymentPermit.InPayment.Transports(numOftransport).UserID = strUserID

                                                                'AM08
                                                                For Each xmlNodeInner3 In xmlChildNodes2
                                                                    xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                    xmlNodeName = xmlNodeInner3.Name

                                                                    Select Case xmlNodeName
                                                                        Case "#text"

                                                                        Case Else
                                                                            Select Case xmlNodeName
                                                                                ' cac:TransportMeans holds the transport-mode group
                                                                                ' and cbc:MAWBOUCROBLNumber. The arrival date and
                                                                                ' loading port are read directly under the inward
                                                                                ' transport instead.
                                                                                Case "cac:TransportMeans"
                                                                                    For Each xmlNodeInner4 In xmlChildNodes3
                                                                                        xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                        xmlNodeName = xmlNodeInner4.Name

                                                                                        Select Case xmlNodeName
                                                                                            ' TransportMeans children are matched by name
                                                                                            ' without a text-node case. Anything other than
                                                                                            ' cac:TransportMode and cbc:MAWBOUCROBLNumber is
                                                                                            ' ignored.
                                                                                            Case "cac:TransportMode"
                                                                                                ' Mode code, conveyance reference and transport
                                                                                                ' identifier are read from the children of
                                                                                                ' cac:TransportMode. A repeated child overwrites the
                                                                                                ' earlier value on the same transport row.
                                                                                                For Each xmlNodeInner5 In xmlChildNodes4
                                                                                                    xmlChildNodes5 = xmlNodeInner5.ChildNodes
                                                                                                    xmlNodeName = xmlNodeInner5.Name

                                                                                                    Select Case xmlNodeName
                                                                                                        Case "#text"

                                                                                                        Case Else
                                                                                                            'AM29
                                                                                                            Select Case xmlNodeName
                                                                                                                Case "cbc:ModeCode"
                                                                                                                    objInPaymentPermit.InPayment.Transports(numOftransport).TransportModeCode = xmlNodeInner5.InnerText.Trim()
                                                                                                                ' Within cac:TransportMode the conveyance reference
                                                                                                                ' is stored as TransportID and the transport
                                                                                                                ' identifier as VesselName.
                                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                                    objInPaymentPermit.InPayment.Transports(numOftransport).TransportID = xmlNodeInner5.InnerText.Trim()
                                                                                                                Case "cbc:TransportIdentifier"
                                                                                                                    objInPaymentPermit.InPayment.Transports(numOftransport).VesselName = xmlNodeInner5.InnerText.Trim()
                                                                                                                    xmlNodeName = xmlNodeInner4.Name
                                                                                                            End Select
                                                                                                    End Select
                                                                                                Next
                                                                                            ' cbc:MAWBOUCROBLNumber is a direct child of
                                                                                            ' cac:TransportMeans, a sibling of cac:TransportMode
                                                                                            ' rather than inside it.
                                                                                            Case "cbc:MAWBOUCROBLNumber"
                                                                                                objInPaymentPermit.InPayment.Transports(numOftransport).MAWBOUCROBLNumber = xmlNodeInner4.InnerText.Trim()
                                                                                        End Select
                                                                                    Next
                                                                                Case "cbc:ArrivalDate"
                                                                                    ' Date only, from the first eight characters as
                                                                                    ' year, month and day.
                                                                                    objInPaymentPermit.InPayment.Transports(numOftransport).ArrivalDate = New DateTime(Convert.ToInt32(xmlNodeInner3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner3.InnerText.Trim().Substring(6, 2)))
                                                                                ' numOfTransport is the same variable as
                                                                                ' numOftransport, because letter case does not
                                                                                ' matter in Visual Basic names.
                                                                                Case "cbc:LoadingPort"
                                                                                    objInPaymentPermit.InPayment.Transports(numOfTransport).LoadingPort = xmlNodeInner3.InnerText.Trim()
                                                                            End Select

                                                                    End Select
                                                                Next
                                                        End Select
                                                        ' This runs once per child of ipt:Transport,
                                                        ' whatever its name, not only after a matched
                                                        ' cac:InwardTransport. Adding another element kind
                                                        ' under ipt:Transport would shift the index used for
                                                        ' the next inward transport.
                                                        numOftransport = numOftransport + 1
                                                    Next

                                                    ' Zeroed after the transport section, so a later
                                                    ' ipt:Transport indexes its rows from 0 again.
                                                    numOftransport = 0
                                                ' Each recognised party element becomes one Party
                                                ' row. The six kinds share the key scheme and differ
                                                ' in their type code and in which children carry the
                                                ' identification and names. Unrecognised party
                                                ' elements are ignored.
                                                Case "ipt:Party"
                                                    For Each xmlNodeInner2 In xmlChildNodes1
                                                        xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                        xmlNodeName = xmlNodeInner2.Name

                                                        Select Case xmlNodeName
                                                            Case "#text"

                                                            Case Else
                                                                '1-6 Party 
                                                                Select Case xmlNodeName
                                                                    ' Each party element builds a fresh Party keyed by
                                                                    ' job, CR number, user and a two-letter type. It is
                                                                    ' filled from its children and added to Parties only
                                                                    ' after all children are read. A repeated element of
                                                                    ' the same kind adds a second Party with the same
                                                                    ' key and type.
                                                                    Case "cac:DeclarantParty"
                                                                        ' The key passed to the constructor joins the three
                                                                        ' identifiers and the type code with no separator.
                                                                        ' Job J1, CR number C1 and user U1 give J1C1U1DT.
                                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "DT")
                                                                        objParty.JobNumber = strJobNumber
                                                                        objParty.CRNumber = strCRNumber
                                                                        objParty.UserID = strUserID
                                                                        ' Type repeats the two-letter suffix used in the
                                                                        ' key.
                                                                        objParty.Type = "DT"

                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        ' The declarant has no party-identification group.
                                                                                        ' Its identity comes from cac:PersonInformation,
                                                                                        ' whose cbc:CodeValue becomes ICNumber.
                                                                                        Case "cac:PersonInformation"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            ' A repeated cbc:CodeValue overwrites ICNumber, so
                                                                                                            ' the last one wins.
                                                                                                            Case "cbc:CodeValue"
                                                                                                                objParty.ICNumber = xmlNodeInner4.InnerText.Trim()
                                                                                                            Case "cbc:Name"
                                                                                                                ' Only the first non-empty cbc:Name under
                                                                                                                ' PersonInformation is kept as Name1. Blank names do
                                                                                                                ' not take the slot, and later names are ignored.
                                                                                                                If Len(objParty.Name1) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 0 Then
                                                                                                                        objParty.Name1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If

                                                                                                                End If
                                                                                                        End Select
                                                                                                End Select

                                                                                            Next
                                                                                        Case "cbc:Telephone"
                                                                                            ' The declarant's telephone is a direct child of
                                                                                            ' cac:DeclarantParty, not of cac:PersonInformation.
                                                                                            objParty.TelephoneNumber = xmlNodeInner3.InnerText.Trim()
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        ' The Party is added only after all its children are
                                                                        ' read. An exception while reading a child therefore
                                                                        ' leaves it out of Parties.
                                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)
                                                                    ' The declaring agent reads its identification from
                                                                    ' cac:PartyIdentification and its names from
                                                                    ' cac:PartyName. The forwarder and the inward
                                                                    ' carrier agent repeat this pattern.
                                                                    Case "cac:DeclaringAgentParty"
                                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "AE")
                                                                        objParty.JobNumber = strJobNumber
                                                                        objParty.CRNumber = strCRNumber
                                                                        objParty.UserID = strUserID
                                                                        objParty.Type = "AE"

                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        ' PartyCRNumber takes the last cbc:ID found under
                                                                                        ' PartyIdentification.
                                                                                        Case "cac:PartyIdentification"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:ID"
                                                                                                                'AM10
                                                                                                                objParty.PartyCRNumber = xmlNodeInner4.InnerText.Trim()
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                        ' Names come from the cbc:Name children of
                                                                                        ' cac:PartyName in document order and fill
                                                                                        ' PartyName1 first.
                                                                                        Case "cac:PartyName"
                                                                                            'AM10
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:Name"
                                                                                                                ' The first cbc:Name fills PartyName1, cut to 50
                                                                                                                ' characters: a 70-character name keeps characters 1
                                                                                                                ' to 50 and the other 20 are lost. A later cbc:Name
                                                                                                                ' can only fill PartyName2 while that is still
                                                                                                                ' empty; any further names are ignored.
                                                                                                                If Len(objParty.PartyName1) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 50 Then
                                                                                                                        objParty.PartyName1 = Mid(xmlNodeInner4.InnerText.Trim(), 1, 50)
                                                                                                                    Else
                                                                                                                        objParty.PartyName1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 50 Then
                                                                                                                        objParty.PartyName2 = Mid(xmlNodeInner4.InnerText.Trim(), 51, 50)
                                                                                                                    Else
                                                                                                                        objParty.PartyName2 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                End If
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        ' The agent's Party is added after its children are
                                                                        ' read, the same as the declarant's.
                                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)
                                                                    ' The freight forwarder uses type code FW. Its
                                                                    ' identification and name handling is the same as
                                                                    ' the declaring agent's.
                                                                    Case "cac:FreightForwarderParty"
                                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "FW")
                                                                        objParty.JobNumber = strJobNumber
                                                                        objParty.CRNumber = strCRNumber
                                                                        objParty.UserID = strUserID
                                                                        objParty.Type = "FW"

                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        Case "cac:PartyIdentification"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:ID"
                                                                                                                'AM10
                                                                                                                objParty.PartyCRNumber = xmlNodeInner4.InnerText.Trim()
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                        Case "cac:PartyName"
                                                                                            'AM10
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:Name"
                                                                                                                ' This uses the same two-slot, 50-character name
                                                                                                                ' rule as the declaring agent.
                                                                                                                If Len(objParty.PartyName1) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 50 Then
                                                                                                                        objParty.PartyName1 = Mid(xmlNodeInner4.InnerText.Trim(), 1, 50)
                                                                                                                    Else
                                                                                                                        objParty.PartyName1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 50 Then
                                                                                                                        objParty.PartyName2 = Mid(xmlNodeInner4.InnerText.Trim(), 51, 50)
                                                                                                                    Else
                                                                                                                        objParty.PartyName2 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                End If
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)
                                                                    ' The inward carrier agent uses type code CG, with
                                                                    ' the same identification and name handling as the
                                                                    ' declaring agent.
                                                                    Case "cac:InwardCarrierAgentParty"
                                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CG")
                                                                        objParty.JobNumber = strJobNumber
                                                                        objParty.CRNumber = strCRNumber
                                                                        objParty.UserID = strUserID
                                                                        objParty.Type = "CG"

                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        Case "cac:PartyIdentification"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:ID"
                                                                                                                'AM10
                                                                                                                objParty.PartyCRNumber = xmlNodeInner4.InnerText.Trim()
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                        Case "cac:PartyName"
                                                                                            'AM10
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:Name"
                                                                                                                ' This uses the same two-slot, 50-character name
                                                                                                                ' rule as the declaring agent.
                                                                                                                If Len(objParty.PartyName1) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 50 Then
                                                                                                                        objParty.PartyName1 = Mid(xmlNodeInner4.InnerText.Trim(), 1, 50)
                                                                                                                    Else
                                                                                                                        objParty.PartyName1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 50 Then
                                                                                                                        objParty.PartyName2 = Mid(xmlNodeInner4.InnerText.Trim(), 51, 50)
                                                                                                                    Else
                                                                                                                        objParty.PartyName2 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                End If
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)

                                                                    ' The importer uses type code IM. It differs from
                                                                    ' the agents only in its 35-character name limit and
                                                                    ' in an identification loop that has no #text case.
                                                                    Case "cac:ImporterParty"
                                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "IM")
                                                                        objParty.JobNumber = strJobNumber
                                                                        objParty.CRNumber = strCRNumber
                                                                        objParty.UserID = strUserID
                                                                        objParty.Type = "IM"

                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        Case "cac:PartyIdentification"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                ' This identification loop has no #text case, but
                                                                                                ' only cbc:ID is matched, so text nodes fall through
                                                                                                ' unmatched.
                                                                                                Select Case xmlNodeName
                                                                                                    Case "cbc:ID"
                                                                                                        objParty.PartyCRNumber = xmlNodeInner4.InnerText.Trim()
                                                                                                End Select
                                                                                            Next
                                                                                        Case "cac:PartyName"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:Name"
                                                                                                                ' Importer names are cut at 35 characters instead of
                                                                                                                ' 50. A 40-character name keeps characters 1 to 35
                                                                                                                ' in PartyName1.
                                                                                                                If Len(objParty.PartyName1) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 35 Then
                                                                                                                        objParty.PartyName1 = Mid(xmlNodeInner4.InnerText.Trim(), 1, 35)
                                                                                                                    Else
                                                                                                                        objParty.PartyName1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 35 Then
                                                                                                                        objParty.PartyName2 = Mid(xmlNodeInner4.InnerText.Trim(), 36, 35)
                                                                                                                    Else
                                                                                                                        objParty.PartyName2 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If
                                                                                                                End If
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)

                                                                    ' The claimant uses type code CC and can take
                                                                    ' details from two places, cac:PartyDetail and
                                                                    ' cac:ClaimantInformation. Both can fill PartyName1.
                                                                    Case "cac:ClaimantParty"
                                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CC")
                                                                        objParty.JobNumber = strJobNumber
                                                                        objParty.CRNumber = strCRNumber
                                                                        objParty.UserID = strUserID
                                                                        objParty.Type = "CC"

                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        ' The claimant's identification and name sit one
                                                                                        ' level deeper, under cac:PartyDetail.
                                                                                        Case "cac:PartyDetail"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            ' This PartyIdentification sits inside
                                                                                                            ' cac:PartyDetail, and only its cbc:ID children are
                                                                                                            ' read. A repeated ID overwrites PartyCRNumber.
                                                                                                            Case "cac:PartyIdentification"
                                                                                                                For Each xmlNodeInner5 In xmlChildNodes4
                                                                                                                    xmlChildNodes5 = xmlNodeInner5.ChildNodes
                                                                                                                    xmlNodeName = xmlNodeInner5.Name
                                                                                                                    Select Case xmlNodeName
                                                                                                                        Case "cbc:ID"
                                                                                                                            'AM10
                                                                                                                            objParty.PartyCRNumber = xmlNodeInner5.InnerText.Trim()
                                                                                                                    End Select
                                                                                                                Next
                                                                                                            ' Claimant names under cac:PartyDetail follow the
                                                                                                            ' two-slot, 50-character rule used for the agents.
                                                                                                            Case "cac:PartyName"
                                                                                                                'AM10
                                                                                                                For Each xmlNodeInner5 In xmlChildNodes4
                                                                                                                    xmlChildNodes5 = xmlNodeInner5.ChildNodes
                                                                                                                    xmlNodeName = xmlNodeInner5.Name

                                                                                                                    Select Case xmlNodeName
                                                                                                                        Case "#text"

                                                                                                                        Case Else
                                                                                                                            Select Case xmlNodeName
                                                                                                                                Case "cbc:Name"
                                                                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                                                                        If Len(xmlNodeInner5.InnerText.Trim()) > 50 Then
                                                                                                                                            objParty.PartyName1 = Mid(xmlNodeInner5.InnerText.Trim(), 1, 50)
                                                                                                                                        Else
                                                                                                                                            objParty.PartyName1 = xmlNodeInner5.InnerText.Trim()
                                                                                                                                        End If
                                                                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                                        If Len(xmlNodeInner5.InnerText.Trim()) > 50 Then
                                                                                                                                            objParty.PartyName2 = Mid(xmlNodeInner5.InnerText.Trim(), 51, 50)
                                                                                                                                        Else
                                                                                                                                            objParty.PartyName2 = xmlNodeInner5.InnerText.Trim()
                                                                                                                                        End If
                                                                                                                                    End If
                                                                                                                            End Select
                                                                                                                    End Select
                                                                                                                Next
                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                        ' cac:ClaimantInformation can also fill PartyName1,
                                                                                        ' but only while it is empty. Whichever of
                                                                                        ' cac:PartyDetail and cac:ClaimantInformation
                                                                                        ' supplies a name first wins.
                                                                                        Case "cac:ClaimantInformation"
                                                                                            For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                xmlNodeName = xmlNodeInner4.Name

                                                                                                Select Case xmlNodeName
                                                                                                    Case "#text"

                                                                                                    Case Else
                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:CodeValue"
                                                                                                                ' cbc:CodeValue is stored as ICNumber, as for the
                                                                                                                ' declarant's person information.
                                                                                                                objParty.ICNumber = xmlNodeInner4.InnerText.Trim()
                                                                                                            ' A name here is not cut to 50 characters, unlike
                                                                                                            ' the cac:PartyDetail names. It can fill only
                                                                                                            ' PartyName1, never PartyName2, and a blank name is
                                                                                                            ' not stored.
                                                                                                            Case "cbc:Name"
                                                                                                                If Len(objParty.PartyName1) <= 0 Then
                                                                                                                    If Len(xmlNodeInner4.InnerText.Trim()) > 0 Then
                                                                                                                        objParty.PartyName1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End If

                                                                                                                End If

                                                                                                        End Select
                                                                                                End Select
                                                                                            Next
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                        ' Parties can end up with several rows of one type
                                                                        ' when a party element repeats. A kind absent from
                                                                        ' the message gets no row.
                                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)
                                                                End Select
                                                        End Select
                                                    Next
                                                ' cac:Licence is read as a whole: IDNumber takes the
                                                ' element's InnerText, which joins the text of all
                                                ' its descendants.
                                                Case "cac:Licence"
                                                    ' A licence that fails this test is skipped but
                                                    ' still advances numOfLicence. Supporting documents
                                                    ' and invoices differ: their counters advance only
                                                    ' for entries that are kept.
                                                    If numOfLicence < 5 Then
                                                        objInPaymentPermit.InPayment.Licences.Add(New Licence)
                                                        ' Fields are written through Count - 1, the entry
                                                        ' just added, so the licence counter is not used as
                                                        ' an index.
                                                        objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).JobNumber = strJobNumber
                                                        objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).CRNumber = strCRNumber
                                                        objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).UserID = strUserID
                                                        ' IDNumber takes the joined text of every
                                                        ' descendant. A licence with several child elements
                                                        ' stores their texts run together, trimmed only at
                                                        ' the two ends.
                                                        objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).IDNumber = xmlNodeInner1.InnerText.Trim()

                                                        objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).SequenceNumber = numOfLicence + 1
                                                    End If
                                                    numOfLicence = numOfLicence + 1
                                                Case "cac:SupportingDocumentReference"
                                                    ' At most ten supporting documents are kept.
                                                    ' Elements after the tenth are skipped and do not
                                                    ' advance the counter, so SequenceNumber runs 1 to
                                                    ' 10 without gaps.
                                                    If numOfSupportingDoc < 10 Then
                                                        ' The reference is built fully from its children
                                                        ' before it is added to the list.
                                                        supportdoc = New SupportingDocRef
                                                        ' Job, CR number and user are stamped before the
                                                        ' children are read. A reference with no recognised
                                                        ' children is still stored, carrying only these
                                                        ' stamps and its sequence number.
                                                        supportdoc.JobNumber = strJobNumber
                                                        supportdoc.CRNumber = strCRNumber
                                                        supportdoc.UserID = strUserID
                                                        ' The first kept reference gets SequenceNumber 1 and
                                                        ' the tenth gets 10.
                                                        supportdoc.SequenceNumber = numOfSupportingDoc + 1
                                                        ' Only the reference's own children are scanned.
                                                        ' cbc:DocumentID and cbc:Filename are matched, and
                                                        ' anything else is ignored.
                                                        For Each xmlNodeInner2 In xmlChildNodes1
                                                            xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                            xmlNodeName = xmlNodeInner2.Name

                                                            Select Case xmlNodeName
                                                                Case "#text"

                                                                Case Else
                                                                    Select Case xmlNodeName
                                                                        Case "cbc:DocumentID"
                                                                            supportdoc.DocumentID = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:Filename"
                                                                            supportdoc.FileName = xmlNodeInner2.InnerText.Trim()
                                                                    End Select
                                                            End Select
                                                        Next
                                                        ' Adding after the loop keeps each reference out of
                                                        ' the list until all of its children have been read.
                                                        objInPaymentPermit.InPayment.SupportingDocRefs.Add(supportdoc)
                                                        numOfSupportingDoc = numOfSupportingDoc + 1
                                                    End If
                                                Case "cac:Invoice"
                                                    ' At most 20 invoices are kept. Fields go through
                                                    ' numOfInvoice, which equals the new entry's
                                                    ' position only while Invoices started empty. The
                                                    ' counter advances only for kept invoices, so a 21st
                                                    ' invoice is skipped whole.
                                                    If numOfInvoice < 20 Then
                                                        objInPaymentPermit.InPayment.Invoices.Add(New Invoice)
                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).JobNumber = strJobNumber
                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).CRNumber = strCRNumber
                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).UserID = strUserID

                                                        ' Invoice children are read into the row at
                                                        ' numOfInvoice. Scalar fields are overwritten if
                                                        ' repeated. Each charge group fills an amount, a
                                                        ' currency, an exchange rate and, for freight,
                                                        ' insurance and other taxable charges, a percent.
                                                        For Each xmlNodeInner2 In xmlChildNodes1
                                                            xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                            xmlNodeName = xmlNodeInner2.Name

                                                            Select Case xmlNodeName
                                                                Case "#text"

                                                                Case Else
                                                                    Select Case xmlNodeName
                                                                        Case "cbc:InvoiceNumber"
                                                                            objInPaymentPermit.InPayment.Invoices(numOfInvoice).InvoiceNumber = xmlNodeInner2.InnerText.Trim()

                                                                        Case "cbc:InvoiceDate"
                                                                            ' Date only, from the first eight characters as
                                                                            ' year, month and day. A shorter value throws
                                                                            ' ArgumentOutOfRangeException.
                                                                            objInPaymentPermit.InPayment.Invoices(numOfInvoice).InvoiceDate = New DateTime(Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(6, 2)))

                                                                        ' The supplier or manufacturer group supplies one
                                                                        ' code and up to two names for this invoice.
                                                                        Case "cac:SupplierManufacturerParty"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            ' A repeated cbc:CodeValue overwrites the supplier
                                                                                            ' or manufacturer code.
                                                                                            Case "cbc:CodeValue"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).SupplierManufacturerCode = xmlNodeInner3.InnerText.Trim()
                                                                                            Case "cbc:Name"
                                                                                                ' Supplier or manufacturer names fill two slots in
                                                                                                ' order, without truncation. A third cbc:Name is
                                                                                                ' dropped.
                                                                                                If Len(objInPaymentPermit.InPayment.Invoices(numOfInvoice).SupplierManufacturerName1) <= 0 Then
                                                                                                    objInPaymentPermit.InPayment.Invoices(numOfInvoice).SupplierManufacturerName1 = xmlNodeInner3.InnerText.Trim()
                                                                                                ElseIf Len(objInPaymentPermit.InPayment.Invoices(numOfInvoice).SupplierManufacturerName2) <= 0 Then
                                                                                                    objInPaymentPermit.InPayment.Invoices(numOfInvoice).SupplierManufacturerName2 = xmlNodeInner3.InnerText.Trim()
                                                                                                End If
                                                                                        End Select
                                                                                End Select

                                                                            Next

                                                                        Case "cbc:UnitPriceTermValue"
                                                                            ' The unit price term value is stored in
                                                                            ' UnitPriceTermType.
                                                                            objInPaymentPermit.InPayment.Invoices(numOfInvoice).UnitPriceTermType = xmlNodeInner2.InnerText.Trim()

                                                                        ' The total invoice value group carries the amount,
                                                                        ' its currency as an attribute of the amount, and an
                                                                        ' exchange rate.
                                                                        Case "cac:TotalInvoiceValue"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:Amount"
                                                                                                If Len(xmlNodeInner3.InnerText.Trim()) <> 0 Then
                                                                                                    objInPaymentPermit.InPayment.Invoices(numOfInvoice).TotalInvoiceAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                End If
                                                                                                ' Here the currency is found by attribute name, so
                                                                                                ' its position among the attributes does not matter.
                                                                                                ' Without a currencyID attribute the currency code
                                                                                                ' is left as it was.
                                                                                                For Each xmlAttributeInner In xmlNodeInner3.Attributes
                                                                                                    If xmlAttributeInner.Name = "currencyID" Then
                                                                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).TotalInvoiceCurrencyCode = xmlAttributeInner.Value
                                                                                                    End If
                                                                                                Next
                                                                                            ' The exchange rate has no empty check, so an empty
                                                                                            ' cbc:ExchangeRate throws FormatException.
                                                                                            Case "cbc:ExchangeRate"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).TotalInvoiceExchangeRate = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        End Select
                                                                                End Select
                                                                            Next
                                                                        ' The freight charge reads the same fields as the
                                                                        ' total value plus a percent. An empty amount is
                                                                        ' written as 0 instead of being left as it was.
                                                                        Case "cac:FreightCharge"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:Amount"
                                                                                                If Len(xmlNodeInner3.InnerText.Trim()) > 0 Then
                                                                                                    objInPaymentPermit.InPayment.Invoices(numOfInvoice).FreightChargeAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                Else
                                                                                                    ' An empty freight amount is stored as 0 rather than
                                                                                                    ' left unset.
                                                                                                    objInPaymentPermit.InPayment.Invoices(numOfInvoice).FreightChargeAmount = 0.0
                                                                                                End If
                                                                                                For Each xmlAttributeInner In xmlNodeInner3.Attributes
                                                                                                    If xmlAttributeInner.Name = "currencyID" Then
                                                                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).FreightChargeCurrencyCode = xmlAttributeInner.Value
                                                                                                    End If
                                                                                                Next
                                                                                            Case "cbc:ExchangeRate"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).FreightChargeExchangeRate = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cbc:ChargePercent"
                                                                                                ' Percent values are parsed as Double under the same
                                                                                                ' current-culture rules as the amounts.
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).FreightChargePercent = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())

                                                                                        End Select
                                                                                End Select
                                                                            Next

                                                                        ' Insurance and other taxable charges follow the
                                                                        ' freight layout of amount, currency, exchange rate
                                                                        ' and percent, but they parse the amount without an
                                                                        ' empty check.
                                                                        Case "cac:InsuranceCharge"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:Amount"
                                                                                                ' There is no empty check here: an empty insurance
                                                                                                ' amount throws FormatException.
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).InsuranceChargeAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                For Each xmlAttributeInner In xmlNodeInner3.Attributes
                                                                                                    If xmlAttributeInner.Name = "currencyID" Then
                                                                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).InsuranceChargeCurrencyCode = xmlAttributeInner.Value
                                                                                                    End If
                                                                                                Next
                                                                                            Case "cbc:ExchangeRate"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).InsuranceChargeExchangeRate = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cbc:ChargePercent"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).InsuranceChargePercent = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        End Select
                                                                                End Select
                                                                            Next
                                                                        Case "cac:OtherTaxableCharge"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:Amount"
                                                                                                ' As with the insurance amount, an empty value here
                                                                                                ' throws FormatException.
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).OtherTaxableChargeAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                For Each xmlAttributeInner In xmlNodeInner3.Attributes
                                                                                                    If xmlAttributeInner.Name = "currencyID" Then
                                                                                                        objInPaymentPermit.InPayment.Invoices(numOfInvoice).OtherTaxableChargeCurrencyCode = xmlAttributeInner.Value
                                                                                                    End If
                                                                                                Next
                                                                                            Case "cbc:ExchangeRate"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).OtherTaxableChargeExchangeRate = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cbc:ChargePercent"
                                                                                                objInPaymentPermit.InPayment.Invoices(numOfInvoice).OtherTaxableChargePercent = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())

                                                                                        End Select
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                            End Select
                                                        Next
                                                        ' The counter advances once per kept invoice, after
                                                        ' its children are read, so the next invoice writes
                                                        ' into the next row.
                                                        numOfInvoice = numOfInvoice + 1
                                                    End If
                                                Case "ipt:Item"
                                                    ' At most 50 items are kept. Later ipt:Item elements
                                                    ' are skipped whole and do not advance numOfItem.
                                                    If numOfItem < 50 Then
                                                        objInPaymentPermit.InPayment.Items.Add(New Item)
                                                        ' Fields go through numOfItem, which equals the new
                                                        ' entry's position only while Items started empty.
                                                        objInPaymentPermit.InPayment.Items(numOfItem).JobNumber = strJobNumber
                                                        objInPaymentPermit.InPayment.Items(numOfItem).CRNumber = strCRNumber
                                                        objInPaymentPermit.InPayment.Items(numOfItem).UserID = strUserID

                                                        ' Each child of the item fills a scalar field on the
                                                        ' item row or appends a child row. Child rows take
                                                        ' ItemNumber numOfItem + 1 and number themselves
                                                        ' with the per-item counters, which are zeroed when
                                                        ' the item ends.
                                                        For Each xmlNodeInner2 In xmlChildNodes1
                                                            xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                            xmlNodeName = xmlNodeInner2.Name

                                                            Select Case xmlNodeName
                                                                Case "#text"

                                                                Case Else
                                                                    Select Case xmlNodeName
                                                                        Case "cbc:ItemSequenceNumeric"
                                                                            ' The item's SequenceNumber comes from the message.
                                                                            ' Child rows below use numOfItem + 1 as ItemNumber
                                                                            ' instead, which is the item's position among the
                                                                            ' items kept here.
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).SequenceNumber = Convert.ToInt32(xmlNodeInner2.InnerText.Trim())

                                                                        ' The HS code is copied as trimmed text. A repeated
                                                                        ' element replaces it.
                                                                        Case "cbc:ItemHarmonizedSystemCode"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).HSCode = xmlNodeInner2.InnerText.Trim()

                                                                        Case "cbc:GoodsDescription"
                                                                            ' Each cbc:GoodsDescription adds a new
                                                                            ' ItemDescription of type GDS and spreads its text
                                                                            ' over Description1 to Description11 in 50-character
                                                                            ' slices. For a 120-character text, Description1
                                                                            ' gets characters 1-50, Description2 gets 51-100 and
                                                                            ' Description3 gets 101-120. Text past character 550
                                                                            ' is not stored.
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions.Add(New ItemDescription)
                                                                            ' The description row is addressed through
                                                                            ' numOfItemDesp, which is 0 for the first
                                                                            ' description of each item. It matches the row just
                                                                            ' added only while the item's ItemDescriptions list
                                                                            ' started empty.
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).DescriptionType = "GDS"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).JobNumber = strJobNumber
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).CRNumber = strCRNumber
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).UserID = strUserID
                                                                            ' ItemNumber is the item's position among kept
                                                                            ' items, whatever cbc:ItemSequenceNumeric says: the
                                                                            ' first ipt:Item gets 1 and the fifth gets 5.
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).ItemNumber = numOfItem + 1

                                                                            ' Description1 is tested on the row just created, so
                                                                            ' the first slice is written whenever the new row
                                                                            ' starts with an empty Description1.
                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description1) <= 0 Then
                                                                                ' SequenceNumber is the 1-based position of this
                                                                                ' description among the item's goods descriptions.
                                                                                ' Every slot check below writes the same value, e.g.
                                                                                ' the second cbc:GoodsDescription of an item gets 2
                                                                                ' in all eleven places.
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                ' A text of 50 characters or fewer goes into
                                                                                ' Description1 whole. A longer one keeps characters
                                                                                ' 1 to 50 here.
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 50 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description1 = Mid(xmlNodeInner2.InnerText.Trim(), 1, 50)
                                                                                Else
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description1 = xmlNodeInner2.InnerText.Trim()
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description2) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 51 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description2 = Mid(xmlNodeInner2.InnerText.Trim(), 51, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description3) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 101 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description3 = Mid(xmlNodeInner2.InnerText.Trim(), 101, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description4) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 151 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description4 = Mid(xmlNodeInner2.InnerText.Trim(), 151, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description5) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 201 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description5 = Mid(xmlNodeInner2.InnerText.Trim(), 201, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description6) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 251 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description6 = Mid(xmlNodeInner2.InnerText.Trim(), 251, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description7) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 301 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description7 = Mid(xmlNodeInner2.InnerText.Trim(), 301, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description8) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 351 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description8 = Mid(xmlNodeInner2.InnerText.Trim(), 351, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description9) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 401 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description9 = Mid(xmlNodeInner2.InnerText.Trim(), 401, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description10) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 451 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description10 = Mid(xmlNodeInner2.InnerText.Trim(), 451, 50)
                                                                                End If
                                                                            End If

                                                                            If Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description11) <= 0 Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).SequenceNumber = numOfItemDesp + 1
                                                                                If Len(xmlNodeInner2.InnerText.Trim()) > 501 Then
                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemDescriptions(numOfItemDesp).Description11 = Mid(xmlNodeInner2.InnerText.Trim(), 501, 50)
                                                                                End If
                                                                            End If
                                                                            ' Raised once per cbc:GoodsDescription, so the next
                                                                            ' description of the same item writes into the next
                                                                            ' row with the next SequenceNumber.
                                                                            numOfItemDesp = numOfItemDesp + 1
                                                                        ' Quantities are read from the children of
                                                                        ' cac:ItemQuantity. Each kind fills its own item
                                                                        ' field, and a repeated kind overwrites the earlier
                                                                        ' value.
                                                                        Case "cac:ItemQuantity"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                ' Only quantity elements with at least one attribute
                                                                                ' are read. A cbc:AlcoholPercent, or any quantity
                                                                                ' sent without attributes, is skipped entirely and
                                                                                ' its field stays as it was. This guard is also what
                                                                                ' keeps the Attributes(0) reads below from throwing.
                                                                                If xmlNodeInner3.Attributes.Count <> 0 Then
                                                                                    Select Case xmlNodeName
                                                                                        Case "#text"

                                                                                        Case Else
                                                                                            Select Case xmlNodeName
                                                                                                Case "cbc:HarmonizedSystemQuantity"
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemQuantity = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                    ' The unit is read only from the first attribute. If
                                                                                                    ' unitCode is not first, the quantity is stored and
                                                                                                    ' the unit left unset.
                                                                                                    If xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                    End If

                                                                                                ' The total dutiable quantity follows the same rule:
                                                                                                ' the unit is taken only from a first attribute
                                                                                                ' named unitCode.
                                                                                                Case "cbc:TotalDutiableQuantity"
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).TotalDutiableQuantity = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                    If xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).TotalDutiableUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                    End If
                                                                                                Case "cbc:DutiableQuantity"
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).DutiableQuantity = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                    If xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).DutiableUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                    End If
                                                                                                ' The alcohol percentage carries no unit and is
                                                                                                ' stored only as a Double.
                                                                                                Case "cbc:AlcoholPercent"
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).AlcoholPercentQuantity = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            End Select
                                                                                    End Select
                                                                                End If
                                                                            Next

                                                                        Case "cbc:OriginCountry"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).CountryOrigin = xmlNodeInner2.InnerText.Trim()

                                                                        Case "cac:TransactionValue"
                                                                            ' There is no #text case, but only named elements
                                                                            ' match, so text nodes fall through unmatched.
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name
                                                                                Select Case xmlNodeName
                                                                                    ' cbc:ItemCIFFOBValue is parsed as Double, and an
                                                                                    ' empty value throws FormatException. The same holds
                                                                                    ' for the last selling price.
                                                                                    Case "cbc:ItemCIFFOBValue"
                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).CIFFOBAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                    Case "cbc:LastSellingPriceValue"
                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).LastSellingPriceAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                    ' The unit price group is enumerated from its node
                                                                                    ' directly, which walks the same children as its
                                                                                    ' ChildNodes list.
                                                                                    Case "cac:UnitPriceValue"
                                                                                        For Each xmlNodeInner4 In xmlNodeInner3
                                                                                            xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                            xmlNodeName = xmlNodeInner4.Name

                                                                                            Select Case xmlNodeName
                                                                                                Case "#text"

                                                                                                Case Else
                                                                                                    Select Case xmlNodeName
                                                                                                        Case "cbc:Amount"
                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).UnitPriceAmount = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                            ' Attributes(0) throws IndexOutOfRangeException when
                                                                                                            ' the amount carries no attributes. The currency is
                                                                                                            ' taken only when currencyID is the first attribute;
                                                                                                            ' otherwise the amount is stored without a currency
                                                                                                            ' code.
                                                                                                            If xmlNodeInner4.Attributes(0).Name = "currencyID" Then
                                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).UnitPriceCurrencyCode = xmlNodeInner4.Attributes(0).Value
                                                                                                            End If
                                                                                                        Case "cbc:ExchangeRate"
                                                                                                            ' The unit price exchange rate is parsed as Double
                                                                                                            ' with no empty check.
                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).UnitPriceExchangeRate = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                    End Select

                                                                                            End Select
                                                                                        Next
                                                                                    ' The optional item charge holds an amount with a
                                                                                    ' currency and an exchange rate, read the same way
                                                                                    ' as the unit price.
                                                                                    Case "cac:OptionalItemCharge"
                                                                                        For Each xmlNodeInner4 In xmlChildNodes3
                                                                                            xmlNodeName = xmlNodeInner4.Name

                                                                                            Select Case xmlNodeName
                                                                                                Case "#text"

                                                                                                Case Else
                                                                                                    Select Case xmlNodeName
                                                                                                        Case "cbc:Amount"
                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).OptionalItemChargeAmount = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                            ' The optional charge currency follows the same
                                                                                                            ' first-attribute rule, and an amount without
                                                                                                            ' attributes throws IndexOutOfRangeException.
                                                                                                            If xmlNodeInner4.Attributes(0).Name = "currencyID" Then
                                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).OptionalItemChargeCurrencyCode = xmlNodeInner4.Attributes(0).Value
                                                                                                            End If
                                                                                                        Case "cbc:ExchangeRate"
                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                    End Select

                                                                                            End Select
                                                                                        Next
                                                                                End Select
                                                                            Next
                                                                        Case "cac:CASCProduct"
                                                                            ' At most five CASC products are kept per item,
                                                                            ' numbered 1 to 5. The counter is zeroed for each
                                                                            ' item, so the limit applies per item, not per
                                                                            ' message.
                                                                            If numOfCASCProduct < 5 Then
                                                                                ' A CASC product row is added and stamped before its
                                                                                ' children are read. It is addressed through
                                                                                ' numOfCASCProduct, which matches the new row only
                                                                                ' while the item's ItemCASCProducts list started
                                                                                ' empty.
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts.Add(New ItemCASCProduct)
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).JobNumber = strJobNumber
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).CRNumber = strCRNumber
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).UserID = strUserID
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemNumber = numOfItem + 1
                                                                                ' The first CASC product of an item gets
                                                                                ' SequenceNumber 1, and the fifth, the last one
                                                                                ' kept, gets 5.
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).SequenceNumber = numOfCASCProduct + 1
                                                                                ' Children of one cac:CASCProduct are read in
                                                                                ' document order. The order matters because each
                                                                                ' additional identification copies the product code
                                                                                ' read so far.
                                                                                For Each xmlNodeInner3 In xmlChildNodes2
                                                                                    xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                    xmlNodeName = xmlNodeInner3.Name

                                                                                    Select Case xmlNodeName
                                                                                        Case "#text"

                                                                                        Case Else
                                                                                            Select Case xmlNodeName
                                                                                                Case "cbc:CASCProductCode"
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).CASCProductCode = xmlNodeInner3.InnerText.Trim()
                                                                                                Case "cbc:CASCProductQuantity"
                                                                                                    ' The CASC product quantity is parsed as Double, so
                                                                                                    ' an empty value throws FormatException.
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).CASCProductQuantity = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                                    ' Unlike the item quantities, a
                                                                                                    ' cbc:CASCProductQuantity without attributes is
                                                                                                    ' stored, without a unit. So is one whose unitCode
                                                                                                    ' is present but not first.
                                                                                                    If xmlNodeInner3.Attributes.Count > 0 AndAlso xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).CASCProductUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                    End If
                                                                                                Case "cac:AdditionalCASCIdentification"
                                                                                                    ' Up to 50 additional identifications are kept per
                                                                                                    ' CASC product. The counter is zeroed after each
                                                                                                    ' product.
                                                                                                    If numOfCASCAdd < 50 Then
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional)
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).JobNumber = strJobNumber
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).CRNumber = strCRNumber
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).UserID = strUserID
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).ItemNumber = numOfItem + 1
                                                                                                        ' SequenceNumber repeats the parent product's
                                                                                                        ' number, and AdditionalSequenceNumber numbers the
                                                                                                        ' identification within that product. The third
                                                                                                        ' identification of the second product gets 2 and 3.
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).SequenceNumber = numOfCASCProduct + 1
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).AdditionalSequenceNumber = numOfCASCAdd + 1
                                                                                                        ' The parent's CASCProductCode is copied into each
                                                                                                        ' additional entry. cbc:CASCProductCode has to come
                                                                                                        ' before cac:AdditionalCASCIdentification inside
                                                                                                        ' cac:CASCProduct for the code to be carried over.
                                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd).CASCProductCode = objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).CASCProductCode.Trim()

                                                                                                        ' The three CASC codes of this identification are
                                                                                                        ' copied as trimmed text into the row just added.
                                                                                                        For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                            xmlChildNodes4 = xmlNodeInner4.ChildNodes
                                                                                                            xmlNodeName = xmlNodeInner4.Name

                                                                                                            Select Case xmlNodeName
                                                                                                                Case "#text"

                                                                                                                Case Else
                                                                                                                    Select Case xmlNodeName
                                                                                                                        Case "cbc:CASCCodeOne"
                                                                                                                            ' numOFCASCADD is the same variable as numOfCASCAdd,
                                                                                                                            ' because Visual Basic names ignore letter case.
                                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOFCASCADD).CASCCodeOne = xmlNodeInner4.InnerText.Trim()
                                                                                                                        Case "cbc:CASCCodeTwo"
                                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOFCASCADD).CASCCodeTwo = xmlNodeInner4.InnerText.Trim()
                                                                                                                        Case "cbc:CASCCodeThree"
                                                                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOFCASCADD).CASCCodeThree = xmlNodeInner4.InnerText.Trim()
                                                                                                                    End Select
                                                                                                            End Select

                                                                                                        Next
                                                                                                        ' Raised after the identification's codes are read,
                                                                                                        ' so it holds the index of the next row.
                                                                                                        numOfCASCAdd = numOfCASCAdd + 1
                                                                                                    End If
                                                                                                Case "cac:EndUseDescription"
                                                                                                    For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                        xmlNodeName = xmlNodeInner4.Name

                                                                                                        Select Case xmlNodeName
                                                                                                            Case "cbc:EndUseLine"
                                                                                                                'AM17
                                                                                                                If (Len(objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd - 1).EndUseDescription1) <= 0) Then
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemCASCProducts(numOfCASCProduct).ItemCASCProductAdditionals(numOfCASCAdd - 1).EndUseDescription1 = xmlNodeInner4.InnerText.Trim()
                                                                                                                End If

                                                                                                        End Select
                                                                                                    Next
                                                                                            End Select

                                                                                    End Select
                                                                                Next

                                                                                ' Additional-identification numbering restarts for
                                                                                ' every CASC product.
                                                                                numOfCASCAdd = 0
                                                                                ' Raised only for kept products. A sixth
                                                                                ' cac:CASCProduct and any after it are skipped
                                                                                ' whole.
                                                                                numOfCASCProduct = numOfCASCProduct + 1
                                                                            End If

                                                                        Case "cbc:BrandName"
                                                                            ' Brand name and model description are copied as
                                                                            ' trimmed text, and a repeated element replaces the
                                                                            ' earlier one.
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).BrandName = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:ModelDescription"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ModelDescription = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:DangerousGoodsIndicator"
                                                                            ' Only the exact lowercase text true sets the
                                                                            ' indicator, and it sets it to Y. True, TRUE, 1 or
                                                                            ' false leave the field unchanged, and nothing here
                                                                            ' ever sets it to N. This is stricter than the
                                                                            ' Convert.ToBoolean fields, which ignore letter
                                                                            ' case.
                                                                            If xmlNodeInner2.InnerText.Trim() = "true" Then
                                                                                objInPaymentPermit.InPayment.Items(numOfItem).DangerousGoodsIndicator = "Y"
                                                                            End If

                                                                        ' Four pack levels are read. Each is a whole-number
                                                                        ' quantity with an optional unit taken from its
                                                                        ' first attribute.
                                                                        Case "cac:PackingDescription"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:OuterPackQuantity"
                                                                                                ' Pack quantities are whole numbers, so 2.5 throws
                                                                                                ' FormatException. Each unit comes from the first
                                                                                                ' attribute; without attributes it stays unset.
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).OuterPackQuantity = Convert.ToInt32(xmlNodeInner3.InnerText.Trim())
                                                                                                If xmlNodeInner3.Attributes.Count > 0 AndAlso xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).OuterPackUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                End If
                                                                                            Case "cbc:InPackQuantity"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).InPackQuantity = Convert.ToInt32(xmlNodeInner3.InnerText.Trim())
                                                                                                If xmlNodeInner3.Attributes.Count > 0 AndAlso xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).InPackUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                End If
                                                                                            Case "cbc:InnerPackQuantity"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).InnerPackQuantity = Convert.ToInt32(xmlNodeInner3.InnerText.Trim())
                                                                                                If xmlNodeInner3.Attributes.Count > 0 AndAlso xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).InnerPackUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                End If
                                                                                            Case "cbc:InmostPackQuantity"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).InmostPackQuantity = Convert.ToInt32(xmlNodeInner3.InnerText.Trim())
                                                                                                If xmlNodeInner3.Attributes.Count > 0 AndAlso xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).InmostPackUOM = xmlNodeInner3.Attributes(0).Value
                                                                                                End If

                                                                                        End Select
                                                                                End Select

                                                                            Next

                                                                        Case "cac:ShippingMarksInformation"
                                                                            ' cac:ShippingMarksInformation elements are read
                                                                            ' while the item has fewer than 31 marks. The counter
                                                                            ' advances once per mark and is zeroed for each item.
                                                                            If numOfMarkNo < 31 Then
                                                                                For Each xmlNodeInner3 In xmlChildNodes2
                                                                                    xmlNodeName = xmlNodeInner3.Name

                                                                                    Select Case xmlNodeName
                                                                                        Case "#text"

                                                                                        Case Else
                                                                                            Select Case xmlNodeName
                                                                                                Case "cbc:ShippingMarks"
                                                                                                    ' A row is added for each cbc:ShippingMarks and
                                                                                                    ' addressed through numOfMarkNo, which matches the
                                                                                                    ' new row only while the item's ItemMarksAndNumbers
                                                                                                    ' list started empty.
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers(numOfMarkNo).JobNumber = strJobNumber
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers(numOfMarkNo).CRNumber = strCRNumber
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers(numOfMarkNo).UserID = strUserID
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers(numOfMarkNo).ItemNumber = numOfItem + 1
                                                                                                    ' Marks are numbered 1, 2, 3 within the item.
                                                                                                    ' Numbering continues across several
                                                                                                    ' cac:ShippingMarksInformation elements of the same
                                                                                                    ' item.
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers(numOfMarkNo).SequenceNumber = numOfMarkNo + 1
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ItemMarksAndNumbers(numOfMarkNo).MarksAndNumbers = xmlNodeInner3.InnerText.Trim()
                                                                                                    numOfMarkNo = numOfMarkNo + 1
                                                                                            End Select
                                                                                    End Select

                                                                                Next

                                                                            End If

                                                                        Case "cac:LotIdentification"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "cbc:CurrentLotNumber"
                                                                                        ' Lot elements are matched by name only. A repeated
                                                                                        ' lot element overwrites the earlier value.
                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).CurrentLotNumber = xmlNodeInner3.InnerText.Trim()
                                                                                    Case "cbc:PreviousLotNumber"
                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).PreviousLotNumber = xmlNodeInner3.InnerText.Trim()
                                                                                    Case "cbc:Marking"
                                                                                        objInPaymentPermit.InPayment.Items(numOfItem).Marking = xmlNodeInner3.InnerText.Trim()

                                                                                End Select

                                                                            Next

                                                                        ' The house bill numbers and the item invoice number
                                                                        ' are copied as trimmed text. A repeated element
                                                                        ' overwrites the earlier one.
                                                                        Case "cbc:InHAWBHUCRHBLNumber"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).InHAWBHUCRHBLNumber = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:OutHAWBHUCRHBLNumber"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).OutHAWBHUCRHBLNumber = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:ItemInvoiceNumber"
                                                                            objInPaymentPermit.InPayment.Items(numOfItem).ItemInvoiceNumber = xmlNodeInner2.InnerText.Trim()
                                                                        ' Motor vehicle details give an engine capacity with
                                                                        ' its unit and a registration date.
                                                                        Case "cac:MotorVehicle"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:EngineCapacity"
                                                                                                ' Engine capacity is parsed as Double, so decimals
                                                                                                ' are accepted and an empty value throws
                                                                                                ' FormatException.
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).EngineCapacityValue = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())

                                                                                                ' EngineCapacityCode takes the unitCode only when it
                                                                                                ' is the first attribute.
                                                                                                If xmlNodeInner3.Attributes.Count > 0 AndAlso xmlNodeInner3.Attributes(0).Name = "unitCode" Then
                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).EngineCapacityCode = xmlNodeInner3.Attributes(0).Value
                                                                                                End If

                                                                                            ' The registration date is a date only, taken from
                                                                                            ' the first eight characters. A shorter value throws
                                                                                            ' ArgumentOutOfRangeException.
                                                                                            Case "cbc:OriginalRegistrationDate"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).OriginalRegistrationDate = New DateTime(Convert.ToInt32(xmlNodeInner3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner3.InnerText.Trim().Substring(6, 2)))
                                                                                        End Select
                                                                                End Select

                                                                            Next
                                                                        ' The tariff group holds a preferential code and
                                                                        ' three tax or duty groups. Each duty group has a
                                                                        ' rate, a rate unit kept as text and an amount.
                                                                        Case "cac:Tariff"
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlChildNodes3 = xmlNodeInner3.ChildNodes
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:PreferentialCode"
                                                                                                ' The preferential code is copied as trimmed text.
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).PreferentialCode = xmlNodeInner3.InnerText.Trim()
                                                                                            Case "cac:GoodsAndServicesTax"
                                                                                                For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                    xmlNodeName = xmlNodeInner4.Name

                                                                                                    Select Case xmlNodeName
                                                                                                        Case "#text"

                                                                                                        Case Else
                                                                                                            Select Case xmlNodeName
                                                                                                                Case "cbc:GoodsAndServicesTaxPercent"
                                                                                                                    ' The tax percent is parsed as a whole number, so
                                                                                                                    ' 7.5 throws FormatException, while the tax amount
                                                                                                                    ' beside it accepts decimals.
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).GoodsServicesTaxPercent = Convert.ToInt32(xmlNodeInner4.InnerText.Trim())
                                                                                                                Case "cbc:GoodsAndServicesTaxAmount"
                                                                                                                    ' The tax amount is parsed as Double, so an empty
                                                                                                                    ' value throws FormatException.
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).GoodsServicesTaxAmount = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                            End Select
                                                                                                    End Select

                                                                                                Next
                                                                                            ' Excise duty rate and amount are parsed as Double,
                                                                                            ' so decimals are allowed. The rate unit is kept as
                                                                                            ' text.
                                                                                            Case "cac:ExciseDuty"
                                                                                                For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                    xmlNodeName = xmlNodeInner4.Name

                                                                                                    Select Case xmlNodeName
                                                                                                        Case "#text"

                                                                                                        Case Else
                                                                                                            Select Case xmlNodeName
                                                                                                                Case "cbc:DutyRate"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ExciseDutyRateValue = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                                Case "cbc:DutyRateUnit"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ExciseDutyRateUOM = xmlNodeInner4.InnerText.Trim()
                                                                                                                Case "cbc:DutyAmount"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).ExciseDutyRateAmount = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                            End Select
                                                                                                    End Select

                                                                                                Next
                                                                                            ' Customs duty uses the same three children as
                                                                                            ' excise duty and writes them to its own item
                                                                                            ' fields.
                                                                                            Case "cac:CustomsDuty"
                                                                                                For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                    xmlNodeName = xmlNodeInner4.Name

                                                                                                    Select Case xmlNodeName
                                                                                                        Case "#text"

                                                                                                        Case Else
                                                                                                            Select Case xmlNodeName
                                                                                                                Case "cbc:DutyRate"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).CustomsDutyRateValue = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                                Case "cbc:DutyRateUnit"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).CustomsDutyRateUOM = xmlNodeInner4.InnerText.Trim()
                                                                                                                Case "cbc:DutyAmount"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).CustomsDutyRateAmount = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                            End Select
                                                                                                    End Select

                                                                                                Next
                                                                                            ' Other tax reads the same three children again,
                                                                                            ' into the OtherTax fields of the item.
                                                                                            Case "cac:OtherTax"
                                                                                                For Each xmlNodeInner4 In xmlChildNodes3
                                                                                                    xmlNodeName = xmlNodeInner4.Name

                                                                                                    Select Case xmlNodeName
                                                                                                        Case "#text"

                                                                                                        Case Else
                                                                                                            Select Case xmlNodeName
                                                                                                                Case "cbc:DutyRate"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).OtherTaxRateValue = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                                Case "cbc:DutyRateUnit"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).OtherTaxRateUOM = xmlNodeInner4.InnerText.Trim()
                                                                                                                Case "cbc:DutyAmount"
                                                                                                                    objInPaymentPermit.InPayment.Items(numOfItem).OtherTaxAmount = Convert.ToDouble(xmlNodeInner4.InnerText.Trim())
                                                                                                            End Select
                                                                                                    End Select

                                                                                                Next
                                                                                        End Select

                                                                                End Select

                                                                            Next
                                                                        ' Each refund amount is parsed as Double and written
                                                                        ' to its own item field. An empty value throws
                                                                        ' FormatException.
                                                                        Case "cac:TariffRefund"
                                                                            'AM21
                                                                            For Each xmlNodeInner3 In xmlChildNodes2
                                                                                xmlNodeName = xmlNodeInner3.Name

                                                                                Select Case xmlNodeName
                                                                                    Case "#text"

                                                                                    Case Else
                                                                                        Select Case xmlNodeName
                                                                                            Case "cbc:GoodsAndServicesTaxRefundAmount"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).GoodsServicesTaxRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cbc:ExciseDutyRefundAmount"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).ExciseDutyRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cbc:CustomsDutyRefundAmount"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).CustomsDutyRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                            Case "cbc:OtherTaxRefundAmount"
                                                                                                objInPaymentPermit.InPayment.Items(numOfItem).OtherTaxRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())

                                                                                        End Select
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                            End Select
                                                        Next
                                                        ' The per-item counters are zeroed before the next
                                                        ' item, so descriptions, CASC products and shipping
                                                        ' marks number from 1 within each item.
                                                        numOfCASCProduct = 0
                                                        numOfCASCAdd = 0
                                                        numOfMarkNo = 0
                                                        numOfItemDesp = 0
                                                        ' This advances only for kept items, so numOfItem
                                                        ' stays equal to the count of items read so far.
                                                        numOfItem = numOfItem + 1
                                                    End If
                                                ' Summary totals are single values on the Summary
                                                ' object, and a repeated element overwrites the
                                                ' earlier one. Nothing here checks them against the
                                                ' items or invoices read above.
                                                Case "ipt:Summary"
                                                    'AM20
                                                    For Each xmlNodeInner2 In xmlChildNodes1
                                                        xmlChildNodes2 = xmlNodeInner2.ChildNodes
                                                        xmlNodeName = xmlNodeInner2.Name

                                                        Select Case xmlNodeName
                                                            Case "#text"

                                                            Case Else
                                                                Select Case xmlNodeName
                                                                    Case "cbc:NumberOfItems"
                                                                        ' NumberOfItems is stored as sent. It is not
                                                                        ' compared with the items read above, which stop at
                                                                        ' 50.
                                                                        objInPaymentPermit.InPayment.Summary.NumberOfItems = Convert.ToInt32(xmlNodeInner2.InnerText.Trim())
                                                                    Case "cbc:TotalCIFFOBValue"
                                                                        objInPaymentPermit.InPayment.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNodeInner2.InnerText.Trim())
                                                                    Case "cbc:TotalOuterPack"
                                                                        objInPaymentPermit.InPayment.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNodeInner2.InnerText.Trim())

                                                                        ' TotalOuterPackUOM and TotalGrossWeightUOM need
                                                                        ' unitCode as the first attribute. A total sent with
                                                                        ' no attributes is stored without a unit.
                                                                        If xmlNodeInner2.Attributes.Count > 0 AndAlso xmlNodeInner2.Attributes(0).Name = "unitCode" Then
                                                                            objInPaymentPermit.InPayment.Summary.TotalOuterPackUOM = xmlNodeInner2.Attributes(0).Value
                                                                        End If

                                                                    Case "cbc:TotalGrossWeight"
                                                                        objInPaymentPermit.InPayment.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNodeInner2.InnerText.Trim())

                                                                        If xmlNodeInner2.Attributes.Count > 0 AndAlso xmlNodeInner2.Attributes(0).Name = "unitCode" Then
                                                                            objInPaymentPermit.InPayment.Summary.TotalGrossWeightUOM = xmlNodeInner2.Attributes(0).Value
                                                                        End If

                                                                    ' Tax and duty totals are each parsed as Double into
                                                                    ' their own summary field.
                                                                    Case "cac:TotalTariff"
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:TotalGoodsAndServicesTaxAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalGoodsServicesTaxAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalExciseDutyAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalExciseDutyAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalCustomsDutyAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalCustomsDutyAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalAmountPayable"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalAmountPayable = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalOtherTaxAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalOtherTaxAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                    End Select
                                                                            End Select
                                                                        Next

                                                                    ' The refund totals are parsed the same way, each
                                                                    ' into its own summary field.
                                                                    Case "cac:TotalTariffRefund"
                                                                        'AM14
                                                                        For Each xmlNodeInner3 In xmlChildNodes2
                                                                            xmlNodeName = xmlNodeInner3.Name

                                                                            Select Case xmlNodeName
                                                                                Case "#text"

                                                                                Case Else
                                                                                    Select Case xmlNodeName
                                                                                        Case "cbc:TotalGoodsAndServicesTaxRefundAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalExciseDutyRefundAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalExciseDutyRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalCustomsDutyRefundAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalCustomsDutyRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())
                                                                                        Case "cbc:TotalOtherTaxRefundAmount"
                                                                                            objInPaymentPermit.InPayment.Summary.TotalOtherTaxRefundAmount = Convert.ToDouble(xmlNodeInner3.InnerText.Trim())

                                                                                    End Select
                                                                            End Select

                                                                        Next
                                                                End Select
                                                        End Select
                                                    Next

                                            End Select
                                            ' These run after every child of ipt:Declaration.
                                            ' numOfCPC and numOfSCCondition are therefore back at
                                            ' 0 before cac:Permit reuses them as
                                            ' approval-condition counters.
                                            numOfCPC = 0
                                            numOfSCCondition = 0
                                    End Select
                                Next
                            Case "cac:OriginalDateDetails"
                                ' Both stamps are held in locals and only written to the message
                                ' record after the whole document is read. If this section is
                                ' missing they stay DateTime.MinValue.
                                For Each xmlNodeInner1 In xmlChildNodes
                                    xmlChildNodes2 = xmlNodeInner1.ChildNodes
                                    xmlNodeName = xmlNodeInner1.Name

                                    Select Case xmlNodeName
                                        Case "#text"

                                        Case Else
                                            Select Case xmlNodeName
                                                Case "cbc:DateReceived"
                                                    ' Same fixed 14-character layout as the submission
                                                    ' time in the header: year, month, day, hour,
                                                    ' minute, second, marked Local.
                                                    dtReceived = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                ' Parsed with the same layout as cbc:DateReceived.
                                                ' Without this element, dtSubmitted stays
                                                ' DateTime.MinValue, which the code after the loop
                                                ' tests for.
                                                Case "cbc:DateSubmitted"
                                                    dtSubmitted = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                            End Select
                                    End Select
                                Next
                            ' Permit fields are read from the direct children of cac:Permit.
                            ' Approval conditions append rows, and the rest are single values.
                            Case "cac:Permit"
                                For Each xmlNodeInner1 In xmlChildNodes
                                    xmlChildNodes1 = xmlNodeInner1.ChildNodes
                                    xmlNodeName = xmlNodeInner1.Name

                                    Select Case xmlNodeName
                                        Case "#text"

                                        Case Else
                                            Select Case xmlNodeName
                                                ' The permit number and certificate number are
                                                ' copied as trimmed text.
                                                Case "cbc:PermitNumber"
                                                    objInPaymentPermit.Permit.PermitNumber = xmlNodeInner1.InnerText.Trim()
                                                Case "cbc:CertificateNumber"
                                                    objInPaymentPermit.Permit.CertificateNumber = xmlNodeInner1.InnerText.Trim()
                                                Case "cbc:PermitApprovalDate"
                                                    ' PermitApprovalDate is also written from
                                                    ' cbc:PermitApprovalDatetime below. Whichever of the
                                                    ' two elements comes later in cac:Permit decides the
                                                    ' stored date.
                                                    objInPaymentPermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)))
                                                ' The original approval time is parsed in the
                                                ' 14-character layout, marked Local, and sets only
                                                ' OriginalApprovalDate.
                                                Case "cbc:OriginalApprovalDatetime"
                                                    objInPaymentPermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                ' The two dates of the validity period are read from
                                                ' the period's own children.
                                                Case "cac:PermitValidityPeriod"
                                                    For Each xmlNodeInner2 In xmlChildNodes1
                                                        xmlNodeName = xmlNodeInner2.Name

                                                        Select Case xmlNodeName
                                                            Case "#text"

                                                            Case Else
                                                                Select Case xmlNodeName
                                                                    Case "cbc:StartDate"
                                                                        ' Start and end of the validity period are dates
                                                                        ' only, from the first eight characters of each
                                                                        ' value.
                                                                        objInPaymentPermit.Permit.PermitValidityStartDate = New DateTime(Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(6, 2)))
                                                                    Case "cbc:EndDate"
                                                                        objInPaymentPermit.Permit.PermitValidityEndDate = New DateTime(Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner2.InnerText.Trim().Substring(6, 2)))
                                                                End Select
                                                        End Select
                                                    Next
                                                Case "cbc:CAApprovalDatetime"
                                                    ' Same fixed 14-character layout as the other
                                                    ' date-time stamps, marked Local.
                                                    objInPaymentPermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                ' PermitApprovalDateTime keeps the full time from
                                                ' the same text whose date part also goes into
                                                ' PermitApprovalDate just below.
                                                Case "cbc:PermitApprovalDatetime"
                                                    objInPaymentPermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                    ' This keeps only the date part of the same text:
                                                    ' the first eight characters as year, month and day,
                                                    ' at midnight. It replaces any value taken earlier
                                                    ' from cbc:PermitApprovalDate.
                                                    objInPaymentPermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNodeInner1.InnerText.Trim().Substring(6, 2)))
                                                Case "cac:CAApprovalCondition"
                                                    ' At most 20 CA approval conditions are kept.
                                                    ' numOfCPC is borrowed as their counter, so
                                                    ' SequenceNumber runs 1 to 20. Fields go through
                                                    ' numOfCPC, which matches the new entry's position
                                                    ' only while CAApprovalConditions started empty.
                                                    If numOfCPC < 20 Then
                                                        objInPaymentPermit.Permit.CAApprovalConditions.Add(New PermitApprovalCondition)
                                                        objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).JobNumber = strJobNumber
                                                        objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).CRNumber = strCRNumber
                                                        objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).UserID = strUserID
                                                        objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).SequenceNumber = numOfCPC + 1

                                                        ' Condition children fill the agency code, condition
                                                        ' code and description on the row just added. Other
                                                        ' children are ignored.
                                                        For Each xmlNodeInner2 In xmlChildNodes1
                                                            xmlNodeName = xmlNodeInner2.Name

                                                            Select Case xmlNodeName
                                                                Case "#text"

                                                                Case Else
                                                                    Select Case xmlNodeName
                                                                        Case "cbc:AgencyCode"
                                                                            objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).AgencyCode = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:ConditionCode"
                                                                            objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).ConditionCode = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:ConditionDescription"
                                                                            ' The description is stored without Trim, so
                                                                            ' surrounding whitespace and line breaks from the
                                                                            ' message are kept. The code fields beside it are
                                                                            ' trimmed.
                                                                            objInPaymentPermit.Permit.CAApprovalConditions(numOfCPC).ConditionCodeDescription1 = xmlNodeInner2.InnerText
                                                                    End Select
                                                            End Select
                                                        Next
                                                        ' Raised only for kept conditions, so a 21st
                                                        ' condition is skipped whole.
                                                        numOfCPC = numOfCPC + 1
                                                    End If
                                                Case "cac:SCApprovalCondition"
                                                    ' SC approval conditions follow the same 20-entry
                                                    ' limit and 1-based numbering, with their own
                                                    ' counter and list.
                                                    If numOfSCCondition < 20 Then
                                                        objInPaymentPermit.Permit.SCApprovalConditions.Add(New PermitApprovalCondition)
                                                        objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).JobNumber = strJobNumber
                                                        objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).CRNumber = strCRNumber
                                                        objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).UserID = strUserID
                                                        objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).SequenceNumber = numOfSCCondition + 1

                                                        For Each xmlNodeInner2 In xmlChildNodes1
                                                            xmlNodeName = xmlNodeInner2.Name

                                                            Select Case xmlNodeName
                                                                Case "#text"

                                                                Case Else
                                                                    Select Case xmlNodeName
                                                                        Case "cbc:AgencyCode"
                                                                            objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).AgencyCode = xmlNodeInner2.InnerText.Trim()
                                                                        Case "cbc:ConditionCode"
                                                                            objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).ConditionCode = xmlNodeInner2.InnerText.Trim()
                                                                        ' This description is stored without Trim, the same
                                                                        ' as the CA description.
                                                                        Case "cbc:ConditionDescription"
                                                                            objInPaymentPermit.Permit.SCApprovalConditions(numOfSCCondition).ConditionCodeDescription1 = xmlNodeInner2.InnerText
                                                                    End Select
                                                            End Select
                                                        Next
                                                        numOfSCCondition = numOfSCCondition + 1
                                                    End If
                                            End Select
                                    End Select
                                Next
                                ' Both condition counters are zeroed after cac:Permit, so a second
                                ' cac:Permit would number its conditions from 1 again.
                                numOfCPC = 0
                                numOfSCCondition = 0
                        End Select
                End Select
            End If
        Next

        ' The permit record is saved before the message record is touched. If this Update throws,
        ' the message keeps its previous status and no audit entry is written.
        objInPaymentPermit.Update()

        ' The message record is identified by job, CR number and user with type IPTPMT. The same
        ' type is used for the header below and in the audit text.
        objTradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' The type is set on the new object before LoadRecord is called. The dates and the status
        ' are assigned only after the load.
        objTradeNetMessage.MessageType = "IPTPMT"
        objTradeNetMessage.LoadRecord()
        ' Without a cbc:DateSubmitted the local stays at DateTime.MinValue, the default for a Date
        ' local, and is replaced by CalnoRixConstant.MinDate. DateReceived gets no such
        ' replacement and is written as read, MinValue included.
        If dtSubmitted = DateTime.MinValue Then
            objTradeNetMessage.DateSubmitted = CalnoRixConstant.MinDate
        Else
            objTradeNetMessage.DateSubmitted = dtSubmitted
        End If

        objTradeNetMessage.PermitPrintIndicator = objTradeNetMessage.PermitPrintIndicator
        objTradeNetMessage.DateReceived = dtReceived
        ' R marks the message as received.
        objTradeNetMessage.MessageStatus = "R"
        ' The message record is written only after its dates and status are set, and only after
        ' the permit's own Update has returned.
        objTradeNetMessage.Update()
        ' The header record is opened with the same job, CR number and user as the message record,
        ' and with type IPTPMT.
        objHeader = New Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "IPTPMT"
        objHeader.LoadRecord()
        objHeader.Update()

        ' A Reports object is created just for this one audit entry.
        rptReports = New CalnoRix.Reports.Reports

        ' For job J1 the entry reads Save Document References : J1/IPTPMT.
        rptReports.Write_Audit_Trail(strCRNumber, _
                                        strUserID, _
                                        "Archive - Permit", _
                                        "Save Document References : " & strJobNumber & "/IPTPMT")

        rptReports = Nothing

        ' The returned object is the message record after its Update, carrying status R and the
        ' dates set above.
        Return objTradeNetMessage

    End Function

End Class
