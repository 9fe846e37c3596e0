Imports System.Xml
Imports CalnoRix.Utilities
Imports CalnoRix.Reports

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Copies an archived permit reply into objTranshipmentMovementPermit, then saves it, marks the
    ''' TNPPMT message as received, re-saves the header and writes an audit entry. xmlBase2 holds
    ''' the reply's top-level nodes. Only tnp:Declaration, cac:OriginalDateDetails and cac:Permit
    ''' are read; every other node is passed over. strJobNumber, strCRNumber and strUserID are
    ''' stamped on every row created, so they tie each row to this job. The collections filled below
    ''' are indexed by local counters starting at 0 and must be empty on entry. The returned object
    ''' is the message record after its Update.
    ''' </summary>
    Private Shared Function saveArchiveTranshipmentMovementPermit(ByRef objTranshipmentMovementPermit As TradEPermit.UC.TranshipmentMovementPermit, _
                                                ByVal strUserID As String, _
                                                ByVal strJobNumber As String, _
                                                ByVal strCRNumber As String, _
                                                ByVal strRecipientID As String, _
                                                ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' The numbered counters are shared between sections rather than kept one per collection.
        ' intResultsCounter1 indexes, in turn, procedure codes, cargo equipment, transports, CASC
        ' products within an item, and CA approval conditions. intResultsCounter5 numbers header
        ' remarks and then indexes processing codes. intResultsCounter2 indexes CASC additional
        ' rows, intResultsCounter3 shipping marks, intResultsCounter4 goods descriptions,
        ' intResultsCounter6 licences, intResultsCounter7 SC approval conditions,
        ' intResultsCounter8 supporting documents and intResultsCounter10 items. Each section
        ' zeroes what it borrowed when it ends, so moving a section means moving its resets with
        ' it.
        Dim intResultsCounter1, intResultsCounter2, intResultsCounter3 As Integer
        Dim intResultsCounter4, intResultsCounter5 As Integer
        Dim intResultsCounter6, intResultsCounter7, intResultsCounter8 As Integer
        Dim intResultsCounter9, intResultsCounter10 As Integer
        ' dtDateTime1 collects DateReceived and dtDateTime2 DateSubmitted. Both stay at
        ' Date.MinValue unless cac:OriginalDateDetails supplies them, and that default decides how
        ' each is written to the message record at the end.
        Dim dtDateTime1 As Date
        Dim dtDateTime2 As Date
        ' objReports exists only for the single audit write near the end of the method and is set
        ' to Nothing straight after that write.
        Dim objReports As CalnoRix.Reports.Reports
        ' objHeader is a separate Header built from the job, CR and user keys once parsing is
        ' done. It is not the header object inside objTranshipmentMovementPermit that the
        ' tnp:Header section fills.
        Dim objHeader As TradEPermit.UC.Header
        ' Every party case rebuilds objParty with New before setting its fields. So each Party
        ' added to Parties is a distinct object, even though one variable serves them all.
        Dim objParty As TradEPermit.UC.Party
        ' objTradeNetMessage is created only after the permit's Update has returned, and it is the
        ' value the method hands back.
        Dim objTradeNetMessage As TradEPermit.UC.TradeNetMessage
        ' Every nested loop overwrites strHdr, so it holds the name of the node last visited at
        ' the deepest level reached. Each Select Case reads it right after it is assigned, before
        ' any deeper loop changes it.
        Dim strHdr As String
        ' xmlNodeList0 to xmlNodeList5 hold the child list of the node being visited at depth 0 to
        ' 5. The loop one level down walks the list stored for its parent.
        Dim xmlNodeList0 As XmlNodeList
        Dim xmlNodeList1 As XmlNodeList
        Dim xmlNodeList2 As XmlNodeList
        Dim xmlNodeList3 As XmlNodeList
        Dim xmlNodeList4 As XmlNodeList
        Dim xmlNodeList5 As XmlNodeList
        ' Supporting document rows are built fully in this local and appended afterwards. Most
        ' other rows are appended empty first and then filled through a list index.
        Dim objSupportingDocRef As TradEPermit.UC.SupportingDocRef

        ' VB Integer locals already start at 0. These assignments state the starting position
        ' explicitly before the walk over xmlBase2 begins.
        intResultsCounter10 = 0
        intResultsCounter9 = 0
        intResultsCounter8 = 0
        intResultsCounter7 = 0
        intResultsCounter1 = 0
        intResultsCounter2 = 0
        intResultsCounter3 = 0
        intResultsCounter4 = 0
        intResultsCounter5 = 0
        ' The licence counter alone starts at 1, not 0. The licence cap and the sequence numbers
        ' given to licences are computed from this starting value, so changing it changes both.
        intResultsCounter6 = 1

        ' Elements are matched on XmlNode.Name, which is the qualified name including its prefix.
        ' A reply that binds the same namespaces to other prefixes, such as 'ns1:Declaration',
        ' matches no case and contributes nothing to the permit.
        For Each xmlNode0 As XmlNode In xmlBase2
            ' The child list is taken before the node's name is examined, so it is fetched for
            ' text nodes too. Only the Declaration, OriginalDateDetails and Permit cases read it.
            xmlNodeList0 = xmlNode0.ChildNodes
            If xmlNode0.Name.Length > 0 Then
                ' strHdr now holds the top-level element name. Deeper loops overwrite it later,
                ' but by then the Select below has already chosen its case.
                strHdr = xmlNode0.Name
                ' Text nodes are skipped here by name. Whitespace and comment nodes carry other
                ' names, such as '#whitespace' or '#comment', and simply match no case below.
                If strHdr <> "#text" Then
                    ' There is no Case Else, so any other top-level element is read past without
                    ' effect and without raising an error.
                    Select Case strHdr
                        ' The Declaration element holds the header, cargo, transport, parties,
                        ' licences, documents, items and summary as sibling children. Each is
                        ' handled by its own case, and those cases can come in any order except
                        ' where noted for counters.
                        Case "tnp:Declaration"
                            ' Each child of tnp:Declaration is one section. Its own child list is
                            ' taken before the name check, the same way as at the top level.
                            For Each xmlNode1 As XmlNode In xmlNodeList0
                                xmlNodeList1 = xmlNode1.ChildNodes
                                strHdr = xmlNode1.Name
                                If strHdr <> "#text" Then
                                    ' Section names that match no case are passed over silently,
                                    ' together with everything beneath them.
                                    Select Case strHdr
                                        Case "tnp:Header"
                                            ' The header's children are walked once, in document
                                            ' order. Most values are simply assigned, so when an
                                            ' element repeats, the last occurrence is the one
                                            ' kept.
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                xmlNodeList2 = xmlNode2.ChildNodes
                                                strHdr = xmlNode2.Name
                                                ' DeclarantID is set from strRecipientID on every
                                                ' child of tnp:Header, text nodes included, before
                                                ' the child's name is checked. So it already holds
                                                ' strRecipientID when cbc:IssuingAuthorityID is
                                                ' reached, whatever order the header's children come
                                                ' in.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarantID = strRecipientID
                                                ' Text nodes have already received the DeclarantID
                                                ' assignment above. This test only keeps them out of
                                                ' the field Select below.
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        ' A repeated cbc:MessageReference overwrites the
                                                        ' earlier value. Nothing here checks that the field
                                                        ' is empty first.
                                                        Case "cbc:MessageReference"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.MessageReference = xmlNode2.InnerText.Trim()
                                                        Case "cac:UniqueReferenceNumber"
                                                            ' The unique reference number is spread over three
                                                            ' child elements, and each is read independently.
                                                            ' Any of them may be missing, and the matching
                                                            ' header field then keeps whatever it held before.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                ' Children of cac:UniqueReferenceNumber other than
                                                                ' the three named below match no case and are passed
                                                                ' over.
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cbc:ID"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.UCRID = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:Date"
                                                                            ' UCRDate receives the trimmed text directly. None
                                                                            ' of the fixed-position date parsing used for the
                                                                            ' timestamps elsewhere in this method is applied to
                                                                            ' it here.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.UCRDate = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:SequenceNumeric"
                                                                            ' The UCR sequence is assigned as text, with no
                                                                            ' Convert.ToInt32 call, unlike the equipment and
                                                                            ' item sequence numbers read later.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.UCRSequence = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cbc:IssuingAuthorityID"
                                                            ' The issuing authority is stored only while
                                                            ' DeclarantID is empty. DeclarantID was just set
                                                            ' from strRecipientID, so this branch stores
                                                            ' anything only when strRecipientID itself is empty.
                                                            If Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarantID) <= 0 Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.IssuingAuthorityID = xmlNode2.InnerText.Trim()
                                                            End If
                                                        Case "cbc:CommonAccessReference"
                                                            ' The same code is written both to the movement's
                                                            ' message record and to its header, so the two agree
                                                            ' for this reply.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.MessageType = xmlNode2.InnerText.Trim()
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.MessageType = xmlNode2.InnerText.Trim()
                                                        Case "cbc:DeclarationType"
                                                            ' DeclarationType is set on each occurrence. This
                                                            ' assignment is therefore also what stops a later
                                                            ' cbc:ApplicationType from being stored.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarationType = xmlNode2.InnerText.Trim()
                                                        Case "cbc:ApplicationType"
                                                            ' ApplicationType is taken only if DeclarationType
                                                            ' is still empty at that moment. The outcome
                                                            ' therefore depends on element order: when
                                                            ' cbc:DeclarationType comes earlier in tnp:Header,
                                                            ' ApplicationType is never stored.
                                                            If Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarationType) <= 0 Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.ApplicationType = xmlNode2.InnerText.Trim()
                                                            End If
                                                        Case "cbc:DeclarationIndicator"
                                                            ' Convert.ToBoolean accepts 'true' or 'false' in any
                                                            ' letter case, with surrounding whitespace. Any
                                                            ' other text, such as '1', '0' or 'Y', throws
                                                            ' FormatException and ends the method before
                                                            ' anything is saved.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarationIndicator = Convert.ToBoolean(xmlNode2.InnerText.Trim())
                                                        Case "cbc:PreviousPermitNumber"
                                                            ' Stored as received. A repeated
                                                            ' cbc:PreviousPermitNumber overwrites the earlier
                                                            ' one.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.PreviousPermitNumber = xmlNode2.InnerText.Trim()
                                                        ' Each cac:Remarks element is walked on its own, and
                                                        ' the remark counter is zeroed after it, so
                                                        ' numbering restarts with every cac:Remarks. Two
                                                        ' cac:Remarks elements with two cbc:FreeText each
                                                        ' give rows numbered 1, 2, 1, 2.
                                                        Case "cac:Remarks"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                ' Each cbc:FreeText becomes one HeaderRemarks row,
                                                                ' numbered 1, 2, 3 in document order. Other children
                                                                ' of cac:Remarks are ignored.
                                                                If strHdr = "cbc:FreeText" Then
                                                                    ' Every matching cbc:FreeText appends a row,
                                                                    ' including one whose text is empty after Trim. The
                                                                    ' row then carries an empty Remarks value but still
                                                                    ' takes a sequence number.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks())
                                                                    ' The new row is addressed as Count - 1, the entry
                                                                    ' just appended, so remarks land on the right row
                                                                    ' even when HeaderRemarks already held entries.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).UserID = strUserID
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).Remarks = xmlNode3.InnerText.Trim()
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).SequenceNumber = intResultsCounter5 + 1
                                                                    ' After two FreeText children the counter stands at
                                                                    ' 2, and the two rows carry SequenceNumber 1 and 2.
                                                                    intResultsCounter5 += 1
                                                                End If
                                                            Next
                                                            ' This reset must stay.
                                                            ' cac:CustomsProcedureCodeInformation reuses
                                                            ' intResultsCounter5 as the index into each
                                                            ' procedure code's processing-code list. Without the
                                                            ' reset, the first processing code would be
                                                            ' addressed at the position left over from the
                                                            ' remark count, past the end of its new list.
                                                            intResultsCounter5 = 0
                                                        Case "AdditionalRecipientID"
                                                            ' This case has no namespace prefix, so only an
                                                            ' unprefixed AdditionalRecipientID element matches
                                                            ' it. Up to three recipients are kept, filling slots
                                                            ' 1, 2 and 3 in document order; a fourth and later
                                                            ' ones are dropped.
                                                            If Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID1) <= 0 Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID1 = xmlNode2.InnerText.Trim()
                                                            ElseIf Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID2) <= 0 Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID2 = xmlNode2.InnerText.Trim()
                                                            ElseIf Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID3) <= 0 Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID3 = xmlNode2.InnerText.Trim()
                                                            End If
                                                        Case "cbc:BankerGuaranteeCode"
                                                            ' Stored as received. When cbc:BankerGuaranteeCode
                                                            ' repeats, the last occurrence wins.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.BankerGuaranteeCode = xmlNode2.InnerText.Trim()
                                                        Case "cac:CustomsProcedureCodeInformation"
                                                            ' One procedure-code row is appended per
                                                            ' cac:CustomsProcedureCodeInformation and then
                                                            ' addressed by intResultsCounter1. That index equals
                                                            ' the new row's position only if
                                                            ' HeaderCustomsProcedureCodes was empty when the
                                                            ' header section began; otherwise the values would
                                                            ' be written onto an earlier row.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode())
                                                            ' Only the element children of this procedure code
                                                            ' are acted on. Text children are screened out
                                                            ' before any field on the new row is touched.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    ' Job, CR, user and sequence number are restamped
                                                                    ' for every non-text child before its name is
                                                                    ' examined. This guarantees the parent's
                                                                    ' SequenceNumber is set before any
                                                                    ' cac:CPCProcessingCode below copies it.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).JobNumber = strJobNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).CRNumber = strCRNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).UserID = strUserID
                                                                    ' SequenceNumber is the procedure code's position
                                                                    ' among the procedure codes in this header, starting
                                                                    ' at 1. The third
                                                                    ' cac:CustomsProcedureCodeInformation therefore gets
                                                                    ' 3.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).SequenceNumber = intResultsCounter1 + 1
                                                                    Select Case strHdr
                                                                        Case "cbc:CustomsProcedureCode"
                                                                            ' A repeated cbc:CustomsProcedureCode inside one
                                                                            ' procedure-code element overwrites the earlier
                                                                            ' value on the same row.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).CustomsProcedureCode = xmlNode3.InnerText.Trim()
                                                                        Case "cac:CPCProcessingCode"
                                                                            ' Processing codes nest under the current procedure
                                                                            ' code and are indexed by intResultsCounter5, which
                                                                            ' restarts at 0 for each procedure code. Each
                                                                            ' processing code takes its parent's SequenceNumber
                                                                            ' plus its own AdditionalSequenceNumber 1, 2, 3. The
                                                                            ' first processing code under the second procedure
                                                                            ' code therefore gets SequenceNumber 2 and
                                                                            ' AdditionalSequenceNumber 1.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode())
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).JobNumber = strJobNumber
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).CRNumber = strCRNumber
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).UserID = strUserID
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).SequenceNumber = objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).SequenceNumber
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).AdditionalSequenceNumber = intResultsCounter5 + 1
                                                                            ' Enumerating an XmlNode directly walks its child
                                                                            ' nodes, the same list as xmlNode3.ChildNodes.
                                                                            For Each xmlNode4 As XmlNode In xmlNode3
                                                                                strHdr = xmlNode4.Name
                                                                                ' Text nodes inside a processing code are passed
                                                                                ' over. Only the three code elements below have any
                                                                                ' effect.
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:ProcessingCodeOne"
                                                                                            ' A repeat of any of the three processing-code parts
                                                                                            ' inside the same cac:CPCProcessingCode overwrites
                                                                                            ' it. Parts that are absent keep whatever the new
                                                                                            ' row held.
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).ProcessingCodeOne = xmlNode4.InnerText.Trim()
                                                                                        Case "cbc:ProcessingCodeTwo"
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).ProcessingCodeTwo = xmlNode4.InnerText.Trim()
                                                                                        Case "cbc:ProcessingCodeThree"
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).ProcessingCodeThree = xmlNode4.InnerText.Trim()
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                            ' Advances once per cac:CPCProcessingCode, so the
                                                                            ' next processing code under the same procedure code
                                                                            ' writes to the row appended for it.
                                                                            intResultsCounter5 += 1
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' Advances once per procedure-code element, even one
                                                            ' with only text children. Such an element still
                                                            ' appends a row, but that row gets no job, CR, user
                                                            ' or sequence number, because those are stamped only
                                                            ' inside the child loop.
                                                            intResultsCounter1 += 1
                                                            ' Zeroed here as well as after the header section,
                                                            ' so each procedure code's processing codes are
                                                            ' indexed from 0 within their own list.
                                                            intResultsCounter5 = 0
                                                        Case "cbc:SubmissionDatetime"
                                                            ' The timestamp is read by fixed position as
                                                            ' yyyyMMddHHmmss: characters 0-3 are the year, 4-5
                                                            ' the month, 6-7 the day, 8-9 the hour, 10-11 the
                                                            ' minute and 12-13 the second, and the result is
                                                            ' tagged as local time. Any separator such as '-',
                                                            ' ':' or 'T' shifts every later field. Text shorter
                                                            ' than 14 characters makes Substring throw
                                                            ' ArgumentOutOfRangeException, a non-digit makes
                                                            ' Convert.ToInt32 throw FormatException, and a month
                                                            ' of 13 makes the DateTime constructor throw. No
                                                            ' handler in this method catches any of these.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                    End Select
                                                End If
                                            Next
                                            ' Both shared counters go back to 0 so the Cargo and
                                            ' Transport sections index their own lists from the
                                            ' first entry, whichever of them comes next.
                                            intResultsCounter1 = 0
                                            intResultsCounter5 = 0
                                        Case "tnp:Cargo"
                                            ' Cargo fields are single values on one Cargo object.
                                            ' The one exception is transport equipment, which
                                            ' builds a list.
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                xmlNodeList2 = xmlNode2.ChildNodes
                                                strHdr = xmlNode2.Name
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        Case "cbc:CargoPackingType"
                                                            ' A later cbc:CargoPackingType in the same section
                                                            ' overwrites this value.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.CargoPackingType = xmlNode2.InnerText.Trim()
                                                        Case "cac:ReleaseLocation"
                                                            ' The release location contributes only a code and a
                                                            ' name. Other children of cac:ReleaseLocation match
                                                            ' no case.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cbc:LocationCode"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReleaseLocationCode = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:LocationName"
                                                                            ' The location name is stored in the field meant for
                                                                            ' name and address. No separate address element is
                                                                            ' read for this location.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReleaseLocationNameAddress = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:ReceiptLocation"
                                                            ' The receipt location is read exactly like the
                                                            ' release location, into its own pair of fields.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cbc:LocationCode"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReceiptLocationCode = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:LocationName"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReceiptLocationNameAddress = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:StorageLocation"
                                                            ' Only the location code is read for storage. A
                                                            ' cbc:LocationName under cac:StorageLocation is
                                                            ' passed over.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cbc:LocationCode"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.StorageLocationCode = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:TransportEquipment"
                                                            ' At most 99 transport equipments are kept, and
                                                            ' later cac:TransportEquipment elements are skipped
                                                            ' without notice. intResultsCounter1 is both the cap
                                                            ' count and the list index, so
                                                            ' CargoTransportEquipments must be empty when the
                                                            ' Cargo section starts.
                                                            If intResultsCounter1 < 99 Then
                                                                ' The row is appended before its children are read.
                                                                ' An equipment element with no usable children
                                                                ' therefore still yields a row carrying only job, CR
                                                                ' and user.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment())
                                                                ' These three stamping keys tie the equipment row to
                                                                ' this job. They are the same keys carried by every
                                                                ' other row built in this method.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).JobNumber = strJobNumber
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).CRNumber = strCRNumber
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).UserID = strUserID
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    ' The child list is kept for the seal loop below,
                                                                    ' the only case in this equipment that walks one
                                                                    ' level deeper.
                                                                    xmlNodeList3 = xmlNode3.ChildNodes
                                                                    strHdr = xmlNode3.Name
                                                                    If strHdr <> "#text" Then
                                                                        Select Case strHdr
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' The equipment's SequenceNumber comes from the
                                                                                ' reply itself, not from its position in the list.
                                                                                ' Gaps or repeats in the reply's numbering are
                                                                                ' carried through unchanged.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SequenceNumber = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                            Case "cbc:EquipmentID"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).EquipmentID = xmlNode3.InnerText.Trim()
                                                                            Case "cbc:SizeTypeCode"
                                                                                ' All three size fields are blanked here and then
                                                                                ' overwritten below from this same element. After
                                                                                ' the case, each holds a value derived from this
                                                                                ' cbc:SizeTypeCode alone.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeTypeCode = String.Empty
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeCode = String.Empty
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).TypeCode = String.Empty
                                                                                ' SizeTypeCode is split by position. The first three
                                                                                ' characters become TypeCode, characters 4 to 8
                                                                                ' become SizeCode, and the whole trimmed value is
                                                                                ' kept in SizeTypeCode. For 'ABCDE' this gives
                                                                                ' TypeCode 'ABC' and SizeCode 'DE'. Mid returns an
                                                                                ' empty string when the start lies past the end of
                                                                                ' the text, so a three-character value leaves
                                                                                ' SizeCode empty rather than throwing.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).TypeCode = Mid(xmlNode3.InnerText.Trim(), 1, 3)
                                                                                ' Mid's length of 5 caps SizeCode at characters 4 to
                                                                                ' 8. A ten-character value 'ABCDEFGHIJ' gives
                                                                                ' TypeCode 'ABC' and SizeCode 'DEFGH', and its last
                                                                                ' two characters survive only in SizeTypeCode.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeCode = Mid(xmlNode3.InnerText.Trim(), 4, 5)
                                                                                ' SizeTypeCode keeps the full trimmed text, so the
                                                                                ' two split fields can always be checked against
                                                                                ' their source.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeTypeCode = xmlNode3.InnerText.Trim()
                                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                                ' Convert.ToInt32 on text rejects a decimal such as
                                                                                ' '12.5' with FormatException, so the equipment
                                                                                ' weight must arrive as a whole number.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                            Case "cac:TransportEquipmentSeal"
                                                                                ' Only cbc:SealID children of the seal are acted on.
                                                                                ' Every other child, text included, is passed over.
                                                                                For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                    strHdr = xmlNode4.Name
                                                                                    If strHdr <> "#text" AndAlso strHdr = "cbc:SealID" Then
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).TransportEquipmentSealID = xmlNode3.InnerText.Trim()
                                                                                    End If
                                                                                Next
                                                                        End Select
                                                                    End If
                                                                Next
                                                                ' Advances only for an equipment that was kept. The
                                                                ' next kept equipment therefore writes to the row
                                                                ' appended for it, and the counter never goes past
                                                                ' 99.
                                                                intResultsCounter1 += 1
                                                            End If
                                                        Case "cbc:RemovalStartDate"
                                                            ' Only the date part yyyyMMdd, characters 0-7, is
                                                            ' read, and any time written after it is ignored.
                                                            ' Text shorter than eight characters throws
                                                            ' ArgumentOutOfRangeException from Substring.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.RemovalStartDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(6, 2)))
                                                    End Select
                                                End If
                                            Next
                                            ' Reset so the Transport section indexes Transports
                                            ' from 0.
                                            intResultsCounter1 = 0
                                        Case "tnp:Transport"
                                            ' Inward and outward transports are siblings under
                                            ' tnp:Transport. Both append to the one Transports
                                            ' list and are told apart only by Direction.
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                xmlNodeList2 = xmlNode2.ChildNodes
                                                strHdr = xmlNode2.Name
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        Case "cac:InwardTransport"
                                                            ' Each cac:InwardTransport appends one Transport
                                                            ' with Direction 'IN', addressed by
                                                            ' intResultsCounter1. That index matches the new
                                                            ' entry only while Transports started empty at this
                                                            ' section.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                            ' Job, CR and user are stamped as soon as the row is
                                                            ' appended, before any of its children are read.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).JobNumber = strJobNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).CRNumber = strCRNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).UserID = strUserID
                                                            ' 'IN' is the fixed two-letter marker for inward
                                                            ' rows, set to match the 'OU' used for outward rows.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).Direction = "IN"
                                                            ' The child loop fills this transport row in place
                                                            ' through intResultsCounter1. A repeated child
                                                            ' overwrites the value an earlier one set.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:TransportMeans"
                                                                            ' Unlike most loops in this method, this one does no
                                                                            ' '#text' check. Text nodes simply match neither
                                                                            ' case below.
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                Select Case strHdr
                                                                                    Case "cac:TransportMode"
                                                                                        For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                            xmlNodeList5 = xmlNode5.ChildNodes
                                                                                            strHdr = xmlNode5.Name
                                                                                            If strHdr <> "#text" Then
                                                                                                Select Case strHdr
                                                                                                    Case "cbc:ModeCode"
                                                                                                        ' cbc:ModeCode here is one of two places that can
                                                                                                        ' set TransportModeCode. The towing-vessel case
                                                                                                        ' under outward transport writes the same field.
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TransportModeCode = xmlNode5.InnerText.Trim()
                                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                                        ' Field names differ from element names in this
                                                                                                        ' block. The conveyance reference number goes to
                                                                                                        ' TransportID, and the transport identifier goes to
                                                                                                        ' VesselName.
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TransportID = xmlNode5.InnerText.Trim()
                                                                                                    Case "cbc:TransportIdentifier"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).VesselName = xmlNode5.InnerText.Trim()
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                                        ' The master bill number is a direct child of
                                                                                        ' cac:TransportMeans, beside cac:TransportMode
                                                                                        ' rather than inside it, which is why it is matched
                                                                                        ' at this level.
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).MAWBOUCROBLNumber = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            Next
                                                                        Case "cbc:ArrivalDate"
                                                                            ' Date only: yyyyMMdd from characters 0-7, with any
                                                                            ' time part ignored.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).ArrivalDate = New DateTime(Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(6, 2)))
                                                                        Case "cbc:LoadingPort"
                                                                            ' Stored as received. A repeated cbc:LoadingPort
                                                                            ' overwrites the earlier value.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).LoadingPort = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' Advances after each inward transport, so the next
                                                            ' appended Transport is addressed at its own
                                                            ' position.
                                                            intResultsCounter1 += 1
                                                        Case "cac:OutwardTransport"
                                                            ' Outward transport uses the same Transport type
                                                            ' with Direction 'OU'. It also reads vessel details,
                                                            ' departure date, discharge port and destination
                                                            ' country, which the inward case does not look for.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                            ' The outward row is stamped with the same three
                                                            ' keys as an inward row.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).JobNumber = strJobNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).CRNumber = strCRNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).UserID = strUserID
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).Direction = "OU"
                                                            ' The outward loop reads the same mode, reference,
                                                            ' vessel name and bill number as the inward loop,
                                                            ' and adds the outward-only elements.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:TransportMeans"
                                                                            ' Same two-level layout as the inward case: mode
                                                                            ' details sit inside cac:TransportMode, and the
                                                                            ' master bill number sits beside it.
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                Select Case strHdr
                                                                                    Case "cac:TransportMode"
                                                                                        For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                            xmlNodeList5 = xmlNode5.ChildNodes
                                                                                            strHdr = xmlNode5.Name
                                                                                            If strHdr <> "#text" Then
                                                                                                Select Case strHdr
                                                                                                    Case "cbc:ModeCode"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TransportModeCode = xmlNode5.InnerText.Trim()
                                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TransportID = xmlNode5.InnerText.Trim()
                                                                                                    Case "cbc:TransportIdentifier"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).VesselName = xmlNode5.InnerText.Trim()
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).MAWBOUCROBLNumber = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            Next
                                                                        Case "cac:AdditionalVesselInformation"
                                                                            ' There is no '#text' check here either. Text nodes
                                                                            ' fall through the Select without effect.
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                Select Case strHdr
                                                                                    Case "cbc:VesselType"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).VesselType = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:NetRegisterTonnage"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).NetRegisterTonnage = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                    Case "cbc:VesselNationality"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).VesselNationality = xmlNode4.InnerText.Trim()
                                                                                    Case "cac:TowingVessel"
                                                                                        ' Towing-vessel children are matched without a
                                                                                        ' '#text' check. Only the three names below have any
                                                                                        ' effect.
                                                                                        For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                            strHdr = xmlNode5.Name
                                                                                            Select Case strHdr
                                                                                                Case "cbc:ModeCode"
                                                                                                    ' This writes the same TransportModeCode as
                                                                                                    ' cbc:ModeCode under cac:TransportMode. Whichever of
                                                                                                    ' the two appears later in the reply is the value
                                                                                                    ' kept.
                                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TransportModeCode = xmlNode5.InnerText.Trim()
                                                                                                Case "cbc:VesselID"
                                                                                                    ' The towing vessel's ID and name go into their own
                                                                                                    ' fields and never replace the main VesselName.
                                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TowingVesselID = xmlNode5.InnerText.Trim()
                                                                                                Case "cbc:VesselName"
                                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).TowingVesselName = xmlNode5.InnerText.Trim()
                                                                                            End Select
                                                                                        Next
                                                                                    Case "cbc:LoadingNextPort"
                                                                                        ' The next and final loading ports come from inside
                                                                                        ' cac:AdditionalVesselInformation, not from the
                                                                                        ' outward transport element itself.
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).LoadingNextPort = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:LoadingFinalPort"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).LoadingFinalPort = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            Next
                                                                        Case "cbc:DepartureDate"
                                                                            ' Date only: yyyyMMdd from characters 0-7.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).DepartureDate = New DateTime(Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(6, 2)))
                                                                        Case "cbc:DischargePort"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).DischargePort = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:FinalDestinationCountry"
                                                                            ' Discharge port and destination country are set
                                                                            ' only on outward rows, because the inward case
                                                                            ' never looks for these elements.
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(intResultsCounter1).FinalDestinationCountry = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                    End Select
                                                End If
                                            Next
                                            ' Zeroed after the Transport section so that, when
                                            ' tnp:Item follows, the first item's CASC products
                                            ' start at index 0.
                                            intResultsCounter1 = 0
                                        Case "tnp:Party"
                                            ' Every party case below builds one Party, fills it
                                            ' from its children and adds it to Parties. The cases
                                            ' differ in their two-letter code and in which
                                            ' children they read.
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                xmlNodeList2 = xmlNode2.ChildNodes
                                                strHdr = xmlNode2.Name
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        Case "cac:DeclarantParty"
                                                            ' The party key joins job number, CR number, user ID
                                                            ' and the two-letter type code, and the same code is
                                                            ' stored in Type. Each party element, even one with
                                                            ' no usable children, yields exactly one Party added
                                                            ' after its children are read.
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "DT")
                                                            ' Job, CR and user repeat what already went into the
                                                            ' key, so they are held as separate fields as well
                                                            ' as inside the key.
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "DT"
                                                            ' The declarant is read only from
                                                            ' cac:PersonInformation and cbc:Telephone. It has no
                                                            ' cac:PartyName or address case.
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PersonInformation"
                                                                            ' Person details sit one level inside the declarant
                                                                            ' element, and both the ID number and the name come
                                                                            ' from there.
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:CodeValue"
                                                                                            ' Every cbc:CodeValue overwrites ICNumber, so the
                                                                                            ' last one wins. The name works the other way: the
                                                                                            ' first non-empty one wins.
                                                                                            objParty.ICNumber = xmlNode4.InnerText.Trim()
                                                                                        Case "cbc:Name"
                                                                                            ' Only the first non-empty cbc:Name is kept for the
                                                                                            ' declarant. Later names never replace it, and an
                                                                                            ' empty name does not occupy the slot.
                                                                                            If Len(objParty.Name1) <= 0 AndAlso Len(xmlNode4.InnerText.Trim()) > 0 Then
                                                                                                objParty.Name1 = xmlNode4.InnerText.Trim()
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cbc:Telephone"
                                                                            ' The telephone is a direct child of
                                                                            ' cac:DeclarantParty, not of cac:PersonInformation.
                                                                            ' When it repeats, the last occurrence wins.
                                                                            objParty.TelephoneNumber = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' A second cac:DeclarantParty in the same reply adds
                                                            ' a second Party built from the identical key
                                                            ' string. Nothing here looks for an existing one
                                                            ' first.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        Case "cac:DeclaringAgentParty"
                                                            ' The key is plain concatenation with no separator.
                                                            ' For job 'J1', CR 'C2' and user 'U3' it is
                                                            ' 'J1C2U3AE'.
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "AE")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "AE"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        ' Identification and name are read from separate
                                                                        ' child elements. Anything else under the declaring
                                                                        ' agent is ignored.
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:ID"
                                                                                            ' When cac:PartyIdentification holds several cbc:ID
                                                                                            ' elements, the last one wins.
                                                                                            objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            ' Names come from the cbc:Name children of
                                                                            ' cac:PartyName. Other children of cac:PartyName
                                                                            ' match no case.
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            ' The first cbc:Name fills PartyName1, cut to 50
                                                                                            ' characters; a 60-character name keeps its
                                                                                            ' characters 1-50. A second cbc:Name goes to
                                                                                            ' PartyName2. A third or later name finds both slots
                                                                                            ' filled and is dropped.
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                ' A first name of exactly 50 characters fails this
                                                                                                ' test and is stored whole. Only names of 51
                                                                                                ' characters or more are cut to 50.
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' One Party is added per cac:DeclaringAgentParty,
                                                            ' after both its identification and its name have
                                                            ' been read.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The freight forwarder is read exactly like the
                                                        ' declaring agent, with identification and up to two
                                                        ' names of 50 characters, under type code 'FW'.
                                                        Case "cac:FreightForwarderParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "FW")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "FW"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:ID"
                                                                                            objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' Added once its children have been read, whether or
                                                            ' not any of them matched.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The inward carrier agent follows the same
                                                        ' identification and 50-character name rules, under
                                                        ' type code 'CG'.
                                                        Case "cac:InwardCarrierAgentParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "CG")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CG"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:ID"
                                                                                            objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The importer reads identification and names like
                                                        ' the agents, but caps its names at 35 characters.
                                                        ' Its type code is 'IM'.
                                                        Case "cac:ImporterParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "IM")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "IM"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                ' Comparing the name with Equals makes a separate
                                                                                ' text-node check unnecessary, because a text node's
                                                                                ' name is '#text'.
                                                                                If strHdr.Equals("cbc:ID") Then
                                                                                    objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                ' The importer's name fields are limited to 35
                                                                                                ' characters, where the other parties use 50. A
                                                                                                ' 40-character first name is stored as its first 35
                                                                                                ' characters.
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 35 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 35)
                                                                                                Else
                                                                                                    ' A name of exactly 35 characters is stored whole,
                                                                                                    ' because the cut applies only above 35.
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 35 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 36, 35)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The outward carrier agent follows the declaring
                                                        ' agent's rules, with 50-character names, under type
                                                        ' code 'CA'.
                                                        Case "cac:OutwardCarrierAgentParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "CA")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CA"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr.Equals("cbc:ID") Then
                                                                                    objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The exporter is the only party with a
                                                        ' cac:PartyDetail wrapper. It also reads a
                                                        ' structured address, under type code 'EX'.
                                                        Case "cac:ExporterParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "EX")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "EX"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        ' For the exporter, identification and name sit one
                                                                        ' level deeper, under cac:PartyDetail, than they do
                                                                        ' for the other parties.
                                                                        Case "cac:PartyDetail"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cac:PartyIdentification"
                                                                                            ' This identification loop walks the children of the
                                                                                            ' cac:PartyIdentification found inside
                                                                                            ' cac:PartyDetail.
                                                                                            For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                                strHdr = xmlNode5.Name
                                                                                                If strHdr <> "#text" Then
                                                                                                    Select Case strHdr
                                                                                                        Case "cbc:ID"
                                                                                                            objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                                    End Select
                                                                                                End If
                                                                                            Next
                                                                                        Case "cac:PartyName"
                                                                                            ' Exporter names come from the cac:PartyName inside
                                                                                            ' cac:PartyDetail. They follow the same
                                                                                            ' first-then-second rule and 50-character cap as the
                                                                                            ' agents.
                                                                                            For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                                strHdr = xmlNode5.Name
                                                                                                If strHdr <> "#text" Then
                                                                                                    Select Case strHdr
                                                                                                        Case "cbc:Name"
                                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                                If Len(xmlNode5.InnerText.Trim()) > 50 Then
                                                                                                                    objParty.PartyName1 = Mid(xmlNode5.InnerText.Trim(), 1, 50)
                                                                                                                Else
                                                                                                                    objParty.PartyName1 = xmlNode5.InnerText.Trim()
                                                                                                                End If
                                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                                If Len(xmlNode5.InnerText.Trim()) > 50 Then
                                                                                                                    objParty.PartyName2 = Mid(xmlNode5.InnerText.Trim(), 51, 50)
                                                                                                                Else
                                                                                                                    objParty.PartyName2 = xmlNode5.InnerText.Trim()
                                                                                                                End If
                                                                                                            End If
                                                                                                    End Select
                                                                                                End If
                                                                                            Next
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        ' cac:AddressLine sits directly under the exporter
                                                                        ' party, beside cac:PartyDetail rather than inside
                                                                        ' it.
                                                                        Case "cac:AddressLine"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                strHdr = xmlNode4.Name
                                                                                ' There is no '#text' check here. Text nodes match
                                                                                ' none of the names below and are passed over.
                                                                                Select Case strHdr
                                                                                    Case "cbc:Line"
                                                                                        ' The first two cbc:Line elements fill PartyAddress1
                                                                                        ' and PartyAddress2, and any further lines are
                                                                                        ' dropped. City, subentity, postal zone and country
                                                                                        ' are simply overwritten, so the last occurrence of
                                                                                        ' each wins.
                                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                                            objParty.PartyAddress1 = xmlNode4.InnerText.Trim()
                                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                            objParty.PartyAddress2 = xmlNode4.InnerText.Trim()
                                                                                        End If
                                                                                    Case "cbc:CityName"
                                                                                        objParty.CityName = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountrySubentityCode"
                                                                                        objParty.CountrySubentityCode = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountrySubentity"
                                                                                        objParty.CountrySubentity = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:PostalZone"
                                                                                        ' The postal zone is kept as text, so leading zeros
                                                                                        ' survive. A repeat overwrites the earlier value.
                                                                                        objParty.PostalZone = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountryCode"
                                                                                        objParty.CountryCode = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The consignee reads only a name and an address,
                                                        ' under type code 'CN'. It has no identification
                                                        ' case, so PartyCRNumber is not filled from the
                                                        ' reply for this party.
                                                        Case "cac:ConsigneeParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "CN")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "CN"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:AddressLine"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                strHdr = xmlNode4.Name
                                                                                Select Case strHdr
                                                                                    Case "cbc:Line"
                                                                                        ' Same address rule as for the exporter: two lines
                                                                                        ' kept, later lines dropped, other parts last one
                                                                                        ' wins.
                                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                                            objParty.PartyAddress1 = xmlNode4.InnerText.Trim()
                                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                            objParty.PartyAddress2 = xmlNode4.InnerText.Trim()
                                                                                        End If
                                                                                    Case "cbc:CityName"
                                                                                        objParty.CityName = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountrySubentityCode"
                                                                                        objParty.CountrySubentityCode = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountrySubentity"
                                                                                        objParty.CountrySubentity = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:PostalZone"
                                                                                        objParty.PostalZone = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountryCode"
                                                                                        objParty.CountryCode = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The end user is read exactly like the consignee,
                                                        ' with a name and an address only, under type code
                                                        ' 'UC'.
                                                        Case "cac:EndUserParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "UC")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "UC"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:AddressLine"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                strHdr = xmlNode4.Name
                                                                                Select Case strHdr
                                                                                    Case "cbc:Line"
                                                                                        ' Same address rule as for the exporter: two lines
                                                                                        ' kept, later lines dropped, other parts last one
                                                                                        ' wins.
                                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                                            objParty.PartyAddress1 = xmlNode4.InnerText.Trim()
                                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                            objParty.PartyAddress2 = xmlNode4.InnerText.Trim()
                                                                                        End If
                                                                                    Case "cbc:CityName"
                                                                                        objParty.CityName = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountrySubentityCode"
                                                                                        objParty.CountrySubentityCode = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountrySubentity"
                                                                                        objParty.CountrySubentity = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:PostalZone"
                                                                                        objParty.PostalZone = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:CountryCode"
                                                                                        objParty.CountryCode = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                        ' The handling agent reads identification and name
                                                        ' but no address, under type code 'AH'.
                                                        Case "cac:HandlingAgentParty"
                                                            objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "AH")
                                                            objParty.JobNumber = strJobNumber
                                                            objParty.CRNumber = strCRNumber
                                                            objParty.UserID = strUserID
                                                            objParty.Type = "AH"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cac:PartyIdentification"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr.Equals("cbc:ID") Then
                                                                                    objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                End If
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Name"
                                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                                Else
                                                                                                    objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                    objParty.PartyName2 = Mid(xmlNode4.InnerText.Trim(), 51, 50)
                                                                                                Else
                                                                                                    objParty.PartyName2 = xmlNode4.InnerText.Trim()
                                                                                                End If
                                                                                            End If
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                                    End Select
                                                End If
                                            Next
                                        Case "cac:Licence"
                                            ' The counter starts at 1, so the first four
                                            ' cac:Licence elements pass this test while the
                                            ' counter runs 1 to 4. They get SequenceNumber 2, 3, 4
                                            ' and 5, and the fifth licence sees 5 and is skipped.
                                            If intResultsCounter6 < 5 Then
                                                objTranshipmentMovementPermit.TranshipmentMovement.Licences.Add(New TradEPermit.UC.Licence())
                                                ' Licences is addressed at Count - 1, the entry just
                                                ' appended. Unlike Items or Transports, this list
                                                ' therefore need not start empty.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).JobNumber = strJobNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).CRNumber = strCRNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).UserID = strUserID
                                                ' IDNumber takes the InnerText of the whole
                                                ' cac:Licence element, and InnerText joins the text
                                                ' of all its descendants. A licence with several
                                                ' child elements is therefore stored as their texts
                                                ' run together, trimmed only at the two ends.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).IDNumber = xmlNode1.InnerText.Trim()
                                                objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).SequenceNumber = intResultsCounter6 + 1
                                            End If
                                            ' The counter also advances for skipped licences. That
                                            ' changes nothing, because the cap only compares it
                                            ' with 5.
                                            intResultsCounter6 += 1
                                        Case "cac:SupportingDocumentReference"
                                            ' At most 10 supporting documents are kept, numbered 1
                                            ' to 10 in document order. intResultsCounter8 is never
                                            ' reset in this method, so once ten have been taken
                                            ' from any Declaration, every later
                                            ' cac:SupportingDocumentReference is skipped.
                                            If intResultsCounter8 < 10 Then
                                                objSupportingDocRef = New TradEPermit.UC.SupportingDocRef()
                                                objSupportingDocRef.JobNumber = strJobNumber
                                                objSupportingDocRef.CRNumber = strCRNumber
                                                objSupportingDocRef.UserID = strUserID
                                                ' The sequence number is the document's position
                                                ' among the documents kept: the third one gets 3.
                                                objSupportingDocRef.SequenceNumber = intResultsCounter8 + 1
                                                ' DocumentID and Filename are direct children of
                                                ' cac:SupportingDocumentReference, so this loop
                                                ' reads xmlNodeList1 itself rather than a deeper
                                                ' list.
                                                For Each xmlNode2 As XmlNode In xmlNodeList1
                                                    strHdr = xmlNode2.Name
                                                    If strHdr <> "#text" Then
                                                        Select Case strHdr
                                                            Case "cbc:DocumentID"
                                                                objSupportingDocRef.DocumentID = xmlNode2.InnerText.Trim()
                                                            Case "cbc:Filename"
                                                                objSupportingDocRef.FileName = xmlNode2.InnerText.Trim()
                                                        End Select
                                                    End If
                                                Next
                                                ' Added after both its children have been read. It
                                                ' is appended as a finished object rather than
                                                ' addressed by index, so SupportingDocRefs need not
                                                ' be empty on entry.
                                                objTranshipmentMovementPermit.TranshipmentMovement.SupportingDocRefs.Add(objSupportingDocRef)
                                                ' Counts only the documents kept, so the cap test at
                                                ' the top reads how many have been stored so far.
                                                intResultsCounter8 += 1
                                            End If
                                        Case "tnp:Item"
                                            ' At most 50 items are kept, and further tnp:Item
                                            ' elements are skipped. Items is indexed by
                                            ' intResultsCounter10, so the list must be empty on
                                            ' entry.
                                            If intResultsCounter10 < 50 Then
                                                ' The item row is appended before its children are
                                                ' read. An item with no matching children therefore
                                                ' still appears, with only job, CR and user set.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Items.Add(New TradEPermit.UC.Item())
                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).JobNumber = strJobNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).CRNumber = strCRNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).UserID = strUserID
                                                ' Item children are read in document order. Most
                                                ' scalar fields are simply assigned, so a repeated
                                                ' element overwrites the earlier value.
                                                For Each xmlNode2 As XmlNode In xmlNodeList1
                                                    xmlNodeList2 = xmlNode2.ChildNodes
                                                    strHdr = xmlNode2.Name
                                                    If strHdr <> "#text" Then
                                                        Select Case strHdr
                                                            Case "cbc:ItemSequenceNumeric"
                                                                ' SequenceNumber is the number sent in the reply.
                                                                ' The ItemNumber stamped on this item's
                                                                ' descriptions, CASC rows and marks is
                                                                ' intResultsCounter10 + 1, the item's position among
                                                                ' the items kept here. The two differ whenever the
                                                                ' reply's item numbering does not run 1, 2, 3 in
                                                                ' document order.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).SequenceNumber = Convert.ToInt32(xmlNode2.InnerText.Trim())
                                                            Case "cbc:ItemHarmonizedSystemCode"
                                                                ' The HS code is stored as received text, so leading
                                                                ' zeros survive.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).HSCode = xmlNode2.InnerText.Trim()
                                                            Case "cbc:GoodsDescription"
                                                                ' Each cbc:GoodsDescription adds one ItemDescription
                                                                ' of type 'GDS', indexed by intResultsCounter4,
                                                                ' which restarts at 0 for every item. Several
                                                                ' descriptions on one item are numbered 1, 2, 3.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription())
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).DescriptionType = "GDS"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).JobNumber = strJobNumber
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).CRNumber = strCRNumber
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).UserID = strUserID
                                                                ' ItemNumber is the item's position among the kept
                                                                ' items, plus 1. Descriptions under the third kept
                                                                ' item carry ItemNumber 3, whatever the reply's
                                                                ' cbc:ItemSequenceNumeric says.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).ItemNumber = intResultsCounter10 + 1
                                                                ' The goods description is cut into 50-character
                                                                ' slices. Description1 takes characters 1-50,
                                                                ' Description2 51-100, Description3 101-150, and so
                                                                ' on up to Description11 with 501-550. Text past 550
                                                                ' characters is dropped. For example, a
                                                                ' 120-character description fills Description1 with
                                                                ' characters 1-50, Description2 with 51-100 and
                                                                ' Description3 with 101-120, and leaves Description4
                                                                ' to Description11 as the new row had them. Each
                                                                ' slice is written only when the text reaches its
                                                                ' start. The same SequenceNumber, intResultsCounter4
                                                                ' + 1, is stamped before every slice.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description1) <= 0 Then
                                                                    ' SequenceNumber is rewritten with the same value
                                                                    ' before each slice, so it ends as
                                                                    ' intResultsCounter4 + 1. The second description on
                                                                    ' an item gets 2.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 50 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description1 = Mid(xmlNode2.InnerText.Trim(), 1, 50)
                                                                    Else
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description1 = xmlNode2.InnerText.Trim()
                                                                    End If
                                                                End If
                                                                ' Description2 is filled only when the text is
                                                                ' longer than 50. A description of exactly 50
                                                                ' characters fills Description1 alone, and one of 51
                                                                ' puts its last character in Description2.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description2) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 50 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description2 = Mid(xmlNode2.InnerText.Trim(), 51, 50)
                                                                    End If
                                                                End If
                                                                ' A 100-character text leaves Description3 as the
                                                                ' new row had it, because the test needs more than
                                                                ' 100. A 101-character text puts only its final
                                                                ' character here.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description3) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 100 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description3 = Mid(xmlNode2.InnerText.Trim(), 101, 50)
                                                                    End If
                                                                End If
                                                                ' Description4 takes characters 151 to 200 and needs
                                                                ' a text longer than 150. A 160-character text puts
                                                                ' characters 151 to 160 here.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description4) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 150 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description4 = Mid(xmlNode2.InnerText.Trim(), 151, 50)
                                                                    End If
                                                                End If
                                                                ' Description5 takes characters 201 to 250 and is
                                                                ' filled only when the text is longer than 200.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description5) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 200 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description5 = Mid(xmlNode2.InnerText.Trim(), 201, 50)
                                                                    End If
                                                                End If
                                                                ' Description6 takes characters 251 to 300 and is
                                                                ' filled only when the text is longer than 250.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description6) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 250 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description6 = Mid(xmlNode2.InnerText.Trim(), 251, 50)
                                                                    End If
                                                                End If
                                                                ' Description7 takes characters 301 to 350 and is
                                                                ' filled only when the text is longer than 300.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description7) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 300 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description7 = Mid(xmlNode2.InnerText.Trim(), 301, 50)
                                                                    End If
                                                                End If
                                                                ' Description8 takes characters 351 to 400 and is
                                                                ' filled only when the text is longer than 350.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description8) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 350 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description8 = Mid(xmlNode2.InnerText.Trim(), 351, 50)
                                                                    End If
                                                                End If
                                                                ' Description9 takes characters 401 to 450 and is
                                                                ' filled only when the text is longer than 400.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description9) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 400 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description9 = Mid(xmlNode2.InnerText.Trim(), 401, 50)
                                                                    End If
                                                                End If
                                                                ' Description10 takes characters 451 to 500 and is
                                                                ' filled only when the text is longer than 450.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description10) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 450 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description10 = Mid(xmlNode2.InnerText.Trim(), 451, 50)
                                                                    End If
                                                                End If
                                                                ' Description11 is the last slice. A 520-character
                                                                ' text puts its characters 501 to 520 here.
                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description11) <= 0 Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                    If Len(xmlNode2.InnerText.Trim()) > 500 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description11 = Mid(xmlNode2.InnerText.Trim(), 501, 50)
                                                                    End If
                                                                End If
                                                                ' Advances once per cbc:GoodsDescription, so the
                                                                ' next description on the same item writes to its
                                                                ' own appended row.
                                                                intResultsCounter4 += 1
                                                            Case "cac:ItemQuantity"
                                                                ' Each quantity and its unit sit on the same
                                                                ' element: the number is the element text and the
                                                                ' unit is an attribute.
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    xmlNodeList3 = xmlNode3.ChildNodes
                                                                    strHdr = xmlNode3.Name
                                                                    If strHdr <> "#text" Then
                                                                        Select Case strHdr
                                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                                ' Only the first attribute is checked. A unitCode
                                                                                ' that follows another attribute on the same element
                                                                                ' is not stored. The same holds for every unitCode
                                                                                ' and currencyID read below.
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:TotalDutiableQuantity"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).TotalDutiableQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).TotalDutiableUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:DutiableQuantity"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).DutiableQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).DutiableUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:AlcoholPercent"
                                                                                ' The alcohol percentage is stored as a number with
                                                                                ' no unit. Any unitCode on this element is not read.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).AlcoholPercentQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                        End Select
                                                                    End If
                                                                Next
                                                            Case "cbc:OriginCountry"
                                                                ' Stored as received. A repeated cbc:OriginCountry
                                                                ' overwrites the earlier value.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).CountryOrigin = xmlNode2.InnerText.Trim()
                                                            Case "cac:TransactionValue"
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    xmlNodeList3 = xmlNode3.ChildNodes
                                                                    strHdr = xmlNode3.Name
                                                                    ' There is no '#text' check here. Text nodes match
                                                                    ' none of the names below and are passed over.
                                                                    Select Case strHdr
                                                                        Case "cbc:ItemCIFFOBValue"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).CIFFOBAmount = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                        Case "cbc:LastSellingPriceValue"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).LastSellingPriceAmount = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                        Case "cac:UnitPriceValue"
                                                                            For Each xmlNode4 As XmlNode In xmlNode3
                                                                                xmlNodeList5 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Amount"
                                                                                            ' Amount and currency live on one element: the
                                                                                            ' figure is the element text and the currency is its
                                                                                            ' first attribute.
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).UnitPriceAmount = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                            ' Only the first attribute is checked. A currencyID
                                                                                            ' placed after another attribute is not stored.
                                                                                            If xmlNode4.Attributes(0).Name = "currencyID" Then
                                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).UnitPriceCurrencyCode = xmlNode4.Attributes(0).Value
                                                                                            End If
                                                                                        Case "cbc:ExchangeRate"
                                                                                            ' The exchange rate is a sibling of cbc:Amount
                                                                                            ' inside cac:UnitPriceValue and is stored as a
                                                                                            ' double.
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).UnitPriceExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:OptionalItemCharge"
                                                                            ' Optional item charges use the same amount,
                                                                            ' currency and rate layout as the unit price, each
                                                                            ' in its own field. A later charge on the same item
                                                                            ' overwrites the earlier one.
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                xmlNodeList4 = xmlNode4.ChildNodes
                                                                                strHdr = xmlNode4.Name
                                                                                If strHdr <> "#text" Then
                                                                                    Select Case strHdr
                                                                                        Case "cbc:Amount"
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OptionalItemChargeAmount = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                            If xmlNode4.Attributes(0).Name = "currencyID" Then
                                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OptionalItemChargeCurrencyCode = xmlNode4.Attributes(0).Value
                                                                                            End If
                                                                                        Case "cbc:ExchangeRate"
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                Next
                                                            Case "cac:CASCProduct"
                                                                ' Up to five CASC products are kept per item,
                                                                ' indexed by intResultsCounter1, which is zeroed
                                                                ' when each item ends. A sixth and later products
                                                                ' are skipped.
                                                                If intResultsCounter1 < 5 Then
                                                                    ' Appended before its children are read, so a
                                                                    ' product with no matching children still takes one
                                                                    ' of the five slots.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct())
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).JobNumber = strJobNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CRNumber = strCRNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).UserID = strUserID
                                                                    ' SequenceNumber is the product's position within
                                                                    ' its item: the second cac:CASCProduct on an item
                                                                    ' gets 2.
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).SequenceNumber = intResultsCounter1 + 1
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemNumber = intResultsCounter10 + 1
                                                                    For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                        xmlNodeList3 = xmlNode3.ChildNodes
                                                                        strHdr = xmlNode3.Name
                                                                        If strHdr <> "#text" Then
                                                                            Select Case strHdr
                                                                                Case "cbc:CASCProductCode"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductCode = xmlNode3.InnerText.Trim()
                                                                                Case "cbc:CASCProductQuantity"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                                    If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductUOM = xmlNode3.Attributes(0).Value
                                                                                    End If
                                                                                Case "cac:AdditionalCASCIdentification"
                                                                                    ' Up to 50 additional CASC rows are allowed per
                                                                                    ' product. intResultsCounter2 is zeroed after each
                                                                                    ' product, so the limit applies to each product
                                                                                    ' separately.
                                                                                    If intResultsCounter2 < 50 Then
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional())
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).JobNumber = strJobNumber
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CRNumber = strCRNumber
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).UserID = strUserID
                                                                                        ' The second additional row of the third product on
                                                                                        ' the second kept item carries ItemNumber 2,
                                                                                        ' SequenceNumber 3 and AdditionalSequenceNumber 2.
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).ItemNumber = intResultsCounter10 + 1
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).SequenceNumber = intResultsCounter1 + 1
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).AdditionalSequenceNumber = intResultsCounter2 + 1
                                                                                        ' The product code is copied from what has been read
                                                                                        ' into this CASC product so far. cbc:CASCProductCode
                                                                                        ' must therefore come before
                                                                                        ' cac:AdditionalCASCIdentification inside
                                                                                        ' cac:CASCProduct for the additional rows to carry
                                                                                        ' it.
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCProductCode = objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductCode.Trim()
                                                                                        ' The three CASC codes are read from the additional
                                                                                        ' identification element's own children. A repeat of
                                                                                        ' any code overwrites it.
                                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                            xmlNodeList4 = xmlNode4.ChildNodes
                                                                                            strHdr = xmlNode4.Name
                                                                                            If strHdr <> "#text" Then
                                                                                                Select Case strHdr
                                                                                                    Case "cbc:CASCCodeOne"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCCodeOne = xmlNode4.InnerText.Trim()
                                                                                                    Case "cbc:CASCCodeTwo"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCCodeTwo = xmlNode4.InnerText.Trim()
                                                                                                    Case "cbc:CASCCodeThree"
                                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCCodeThree = xmlNode4.InnerText.Trim()
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                        ' Advances once per additional row kept. The cap
                                                                                        ' check stops it at 50 within one product.
                                                                                        intResultsCounter2 += 1
                                                                                    End If
                                                                                ' End-use lines attach to the additional row added
                                                                                ' last under this product.
                                                                                ' cac:AdditionalCASCIdentification must therefore
                                                                                ' come before cac:EndUseDescription.
                                                                                Case "cac:EndUseDescription"
                                                                                    For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                        strHdr = xmlNode4.Name
                                                                                        ' Only the first cbc:EndUseLine with text fills
                                                                                        ' EndUseDescription1. Once that field is set, later
                                                                                        ' lines leave it as it is.
                                                                                        If strHdr.Equals("cbc:EndUseLine") AndAlso Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2 - 1).EndUseDescription1) <= 0 Then
                                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2 - 1).EndUseDescription1 = xmlNode4.InnerText.Trim()
                                                                                        End If
                                                                                    Next
                                                                            End Select
                                                                        End If
                                                                    Next
                                                                    ' Zeroed so the next CASC product indexes its own
                                                                    ' additional rows from 0.
                                                                    intResultsCounter2 = 0
                                                                    ' Advances only for products kept, so the cap test
                                                                    ' sees how many products this item holds so far.
                                                                    intResultsCounter1 += 1
                                                                End If
                                                            Case "cbc:BrandName"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).BrandName = xmlNode2.InnerText.Trim()
                                                            Case "cbc:ModelDescription"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ModelDescription = xmlNode2.InnerText.Trim()
                                                            Case "cbc:DangerousGoodsIndicator"
                                                                ' Only the exact lowercase text 'true' sets 'Y'.
                                                                ' Values such as 'True', '1' or 'false' leave
                                                                ' DangerousGoodsIndicator as it was. This differs
                                                                ' from cbc:DeclarationIndicator, which goes through
                                                                ' Convert.ToBoolean and ignores case.
                                                                If xmlNode2.InnerText.Trim() = "true" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).DangerousGoodsIndicator = "Y"
                                                                End If
                                                            Case "cac:PackingDescription"
                                                                ' Pack quantities sit under cac:PackingDescription,
                                                                ' each with an optional unitCode as its first
                                                                ' attribute.
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    strHdr = xmlNode3.Name
                                                                    If strHdr <> "#text" Then
                                                                        Select Case strHdr
                                                                            Case "cbc:OuterPackQuantity"
                                                                                ' Pack quantities go through Convert.ToInt32, so a
                                                                                ' fractional count such as '2.5' throws
                                                                                ' FormatException.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OuterPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OuterPackUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:InPackQuantity"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InPackUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:InnerPackQuantity"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InnerPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InnerPackUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cbc:InmostPackQuantity"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InmostPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InmostPackUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                        End Select
                                                                    End If
                                                                Next
                                                            Case "cac:ShippingMarksInformation"
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    strHdr = xmlNode3.Name
                                                                    If strHdr <> "#text" Then
                                                                        Select Case strHdr
                                                                            Case "cbc:ShippingMarks"
                                                                                ' One marks row is added per cbc:ShippingMarks
                                                                                ' element and numbered within its item; the marks
                                                                                ' text is stored whole, without splitting.
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers())
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).JobNumber = strJobNumber
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).CRNumber = strCRNumber
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).UserID = strUserID
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).ItemNumber = intResultsCounter10 + 1
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).SequenceNumber = intResultsCounter3 + 1
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).MarksAndNumbers = xmlNode3.InnerText.Trim()
                                                                        End Select
                                                                    End If
                                                                    intResultsCounter3 += 1
                                                                Next
                                                            Case "cac:LotIdentification"
                                                                ' There is no '#text' check here. Text nodes match
                                                                ' no case, and a repeated lot element overwrites the
                                                                ' earlier value.
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    strHdr = xmlNode3.Name
                                                                    Select Case strHdr
                                                                        Case "cbc:CurrentLotNumber"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).CurrentLotNumber = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:PreviousLotNumber"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).PreviousLotNumber = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:Marking"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).Marking = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                Next
                                                            Case "cbc:InMAWBOUCROBLNumber"
                                                                ' The four bill numbers on the item are read
                                                                ' independently of the master bill number under the
                                                                ' transports. Nothing here compares them.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InMAWBOUCROBLNumber = xmlNode2.InnerText.Trim()
                                                            Case "cbc:OutMAWBOUCROBLNumber"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OutMAWBOUCROBLNumber = xmlNode2.InnerText.Trim()
                                                            Case "cbc:InHAWBHUCRHBLNumber"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).InHAWBHUCRHBLNumber = xmlNode2.InnerText.Trim()
                                                            Case "cbc:OutHAWBHUCRHBLNumber"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).OutHAWBHUCRHBLNumber = xmlNode2.InnerText.Trim()
                                                            Case "cbc:EngineCapacity"
                                                                ' Engine capacity is stored as a double. A unitCode
                                                                ' that is the element's first attribute is stored as
                                                                ' EngineCapacityCode.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).EngineCapacityValue = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                                If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(intResultsCounter10).EngineCapacityCode = xmlNode2.Attributes(0).Value
                                                                End If
                                                        End Select
                                                    End If
                                                Next
                                                ' Per-item counters return to 0 so the next item's
                                                ' descriptions, CASC products and marks index their
                                                ' own new lists from the start. intResultsCounter1
                                                ' must be zero here, because the Summary and later
                                                ' sections share it.
                                                intResultsCounter10 += 1
                                                intResultsCounter1 = 0
                                                intResultsCounter3 = 0
                                                intResultsCounter4 = 0
                                                intResultsCounter2 = 0
                                            End If
                                        Case "tnp:Summary"
                                            ' Summary values go onto the single Summary object,
                                            ' and a repeated element overwrites the earlier value.
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                xmlNodeList2 = xmlNode2.ChildNodes
                                                strHdr = xmlNode2.Name
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        Case "cbc:NumberOfItems"
                                                            ' Summary figures are stored as received. Nothing
                                                            ' compares NumberOfItems with the items actually
                                                            ' kept, which stop at 50, or TotalCIFFOBAmount with
                                                            ' the sum of the item values.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Summary.NumberOfItems = Convert.ToInt32(xmlNode2.InnerText.Trim())
                                                        Case "cbc:TotalCIFFOBValue"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                        Case "cbc:TotalOuterPack"
                                                            ' TotalOuterPack is parsed as a double, while item
                                                            ' pack quantities are parsed as integers. So '12.5'
                                                            ' is accepted here but rejected there.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                            If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalOuterPackUOM = xmlNode2.Attributes(0).Value
                                                            End If
                                                        Case "cbc:TotalGrossWeight"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                            If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalGrossWeightUOM = xmlNode2.Attributes(0).Value
                                                            End If
                                                    End Select
                                                End If
                                            Next
                                    End Select
                                End If
                            Next
                            ' After the Declaration block, the counters used by its sections are
                            ' zeroed, so the approval conditions under cac:Permit start at index
                            ' 0. intResultsCounter6 and intResultsCounter8 are not reset. Their
                            ' licence and document caps therefore count across every Declaration
                            ' in xmlBase2, not per Declaration.
                            intResultsCounter1 = 0
                            intResultsCounter7 = 0
                            intResultsCounter9 = 0
                            intResultsCounter10 = 0
                        ' A second cac:OriginalDateDetails overwrites only the dates it carries. A
                        ' date it omits keeps the value read earlier.
                        Case "cac:OriginalDateDetails"
                            ' The two original dates are held only in locals here. They are
                            ' written to the message record after the permit has been saved.
                            For Each xmlNode1 As XmlNode In xmlNodeList0
                                xmlNodeList2 = xmlNode1.ChildNodes
                                strHdr = xmlNode1.Name
                                If strHdr <> "#text" Then
                                    Select Case strHdr
                                        Case "cbc:DateReceived"
                                            ' Same fixed yyyyMMddHHmmss layout as
                                            ' SubmissionDatetime, read as local time. A shorter or
                                            ' non-numeric value throws before anything is saved.
                                            dtDateTime1 = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                        ' Parsed exactly like cbc:DateReceived. The two dates
                                        ' differ only in how a missing value is written to the
                                        ' message record.
                                        Case "cbc:DateSubmitted"
                                            dtDateTime2 = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                    End Select
                                End If
                            Next
                        Case "cac:Permit"
                            ' Permit children go onto objTranshipmentMovementPermit.Permit, not
                            ' onto TranshipmentMovement.
                            For Each xmlNode1 As XmlNode In xmlNodeList0
                                xmlNodeList1 = xmlNode1.ChildNodes
                                strHdr = xmlNode1.Name
                                If strHdr <> "#text" Then
                                    Select Case strHdr
                                        Case "cbc:PermitNumber"
                                            ' Stored as received. A repeated cbc:PermitNumber
                                            ' overwrites the earlier value.
                                            objTranshipmentMovementPermit.Permit.PermitNumber = xmlNode1.InnerText.Trim()
                                        Case "cbc:CertificateNumber"
                                            objTranshipmentMovementPermit.Permit.CertificateNumber = xmlNode1.InnerText.Trim()
                                        Case "cbc:PermitApprovalDate"
                                            ' Date only, characters 0-7. A later
                                            ' cbc:PermitApprovalDatetime replaces this value with
                                            ' its own date part.
                                            objTranshipmentMovementPermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)))
                                        Case "cbc:OriginalApprovalDatetime"
                                            ' Full yyyyMMddHHmmss timestamp, local time, with the
                                            ' same length and digit rules as SubmissionDatetime.
                                            objTranshipmentMovementPermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                        Case "cac:PermitValidityPeriod"
                                            ' The validity start and end dates are read
                                            ' independently. Either may be missing, and it then
                                            ' keeps whatever value it held before.
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                strHdr = xmlNode2.Name
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        Case "cbc:StartDate"
                                                            ' Validity dates use the date-only yyyyMMdd layout,
                                                            ' characters 0-7; any time written after them is
                                                            ' ignored.
                                                            objTranshipmentMovementPermit.Permit.PermitValidityStartDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(6, 2)))
                                                        Case "cbc:EndDate"
                                                            objTranshipmentMovementPermit.Permit.PermitValidityEndDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(6, 2)))
                                                    End Select
                                                End If
                                            Next
                                        Case "cbc:CAApprovalDatetime"
                                            ' The CA approval time uses the full
                                            ' fourteen-character layout, so text shorter than 14
                                            ' characters throws ArgumentOutOfRangeException from
                                            ' Substring.
                                            objTranshipmentMovementPermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                        Case "cbc:PermitApprovalDatetime"
                                            ' The timestamp and the date written below are parsed
                                            ' from the same text, so they agree on year, month and
                                            ' day.
                                            objTranshipmentMovementPermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                            ' Both the full timestamp and its date part are set
                                            ' here. cbc:PermitApprovalDate also writes
                                            ' PermitApprovalDate, so that field ends up with
                                            ' whichever of the two approval elements comes later
                                            ' in cac:Permit.
                                            objTranshipmentMovementPermit.Permit.PermitApprovalDate = New DateTime(Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode1.InnerText.Trim().Substring(6, 2)))
                                        Case "cac:CAApprovalCondition"
                                            ' Up to 20 CA approval conditions are kept, indexed by
                                            ' intResultsCounter1. The Declaration reset left that
                                            ' counter at 0, so CAApprovalConditions must be empty
                                            ' on entry.
                                            If intResultsCounter1 < 20 Then
                                                ' Appended before its children are read, so a
                                                ' condition element with no matching children still
                                                ' takes a slot and a sequence number.
                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition())
                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).JobNumber = strJobNumber
                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).CRNumber = strCRNumber
                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).UserID = strUserID
                                                ' The third CA condition kept gets SequenceNumber 3.
                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).SequenceNumber = intResultsCounter1 + 1
                                                For Each xmlNode2 As XmlNode In xmlNodeList1
                                                    strHdr = xmlNode2.Name
                                                    If strHdr <> "#text" Then
                                                        Select Case strHdr
                                                            Case "cbc:AgencyCode"
                                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).AgencyCode = xmlNode2.InnerText.Trim()
                                                            Case "cbc:ConditionCode"
                                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).ConditionCode = xmlNode2.InnerText.Trim()
                                                            Case "cbc:ConditionDescription"
                                                                ' The condition description is stored without Trim,
                                                                ' unlike the other fields in this method, so leading
                                                                ' and trailing spaces and line breaks from the reply
                                                                ' are kept as they are.
                                                                objTranshipmentMovementPermit.Permit.CAApprovalConditions(intResultsCounter1).ConditionCodeDescription1 = xmlNode2.InnerText
                                                        End Select
                                                    End If
                                                Next
                                                ' Advances only for conditions that were kept.
                                                intResultsCounter1 += 1
                                            End If
                                        Case "cac:SCApprovalCondition"
                                            ' Up to 20 SC approval conditions are kept, indexed by
                                            ' intResultsCounter7, which counts separately from the
                                            ' CA conditions.
                                            If intResultsCounter7 < 20 Then
                                                ' The SC condition is built with job, CR and user
                                                ' passed to its constructor, and the same three
                                                ' values are then set again on the added entry.
                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition(strJobNumber, strCRNumber, strUserID))
                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).JobNumber = strJobNumber
                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).CRNumber = strCRNumber
                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).UserID = strUserID
                                                ' SC numbering runs separately from CA numbering. A
                                                ' permit with two CA and three SC conditions numbers
                                                ' them 1 to 2 and 1 to 3.
                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).SequenceNumber = intResultsCounter7 + 1
                                                For Each xmlNode2 As XmlNode In xmlNodeList1
                                                    strHdr = xmlNode2.Name
                                                    If strHdr <> "#text" Then
                                                        Select Case strHdr
                                                            Case "cbc:AgencyCode"
                                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).AgencyCode = xmlNode2.InnerText.Trim()
                                                            Case "cbc:ConditionCode"
                                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).ConditionCode = xmlNode2.InnerText.Trim()
                                                            Case "cbc:ConditionDescription"
                                                                ' As for CA conditions, the description keeps its
                                                                ' surrounding whitespace because it is not trimmed.
                                                                objTranshipmentMovementPermit.Permit.SCApprovalConditions(intResultsCounter7).ConditionCodeDescription1 = xmlNode2.InnerText
                                                        End Select
                                                    End If
                                                Next
                                                ' Advances only for SC conditions that were kept, so
                                                ' the cap test reads how many are stored.
                                                intResultsCounter7 += 1
                                            End If
                                    End Select
                                End If
                            Next
                            ' Both condition counters go back to 0 in case xmlBase2 holds another
                            ' cac:Permit element.
                            intResultsCounter1 = 0
                            intResultsCounter7 = 0
                    End Select
                End If
            End If
        Next

        ' The permit is saved only after every top-level element has been read. Any exception
        ' while parsing means this method never saves it, although the object passed in already
        ' holds every field read up to the failing element.
        objTranshipmentMovementPermit.Update()

        ' The message type is assigned before LoadRecord runs, so any lookup LoadRecord makes with
        ' it sees 'TNPPMT'.
        objTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objTradeNetMessage.MessageType = "TNPPMT"
        ' The fields assigned after LoadRecord replace whatever values it loaded into them.
        objTradeNetMessage.LoadRecord()
        ' A missing submission date is stored as CalnoRixConstant.MinDate() rather than as
        ' Date.MinValue. DateReceived gets no such substitution: it is written as read, or as
        ' Date.MinValue when cac:OriginalDateDetails had no cbc:DateReceived.
        If dtDateTime2 = Date.MinValue Then
            objTradeNetMessage.DateSubmitted = CalnoRixConstant.MinDate()
        Else
            objTradeNetMessage.DateSubmitted = dtDateTime2
        End If
        objTradeNetMessage.PermitPrintIndicator = objTradeNetMessage.PermitPrintIndicator
        ' The received date is written as read, or as Date.MinValue when the reply had none.
        objTradeNetMessage.DateReceived = dtDateTime1
        ' 'R' marks the message as received.
        objTradeNetMessage.MessageStatus = "R"
        ' Runs only after the permit's Update has returned. If that call throws, the message
        ' record is never marked 'R'.
        objTradeNetMessage.Update()

        ' A fresh Header built from the same three keys, not the header object filled from
        ' tnp:Header.
        objHeader = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        ' As for the message record, the type is set to 'TNPPMT' before LoadRecord, and the header
        ' is then saved again after the permit and message updates.
        objHeader.MessageType = "TNPPMT"
        objHeader.LoadRecord()
        ' If this save throws, the permit and the message record have already been written, and no
        ' audit entry follows.
        objHeader.Update()

        objReports = New CalnoRix.Reports.Reports()
        ' The audit text is 'Save Document References : ' followed by the job number and
        ' '/TNPPMT'. For job J1 that reads 'Save Document References : J1/TNPPMT'.
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", "Save Document References : " & strJobNumber & "/TNPPMT")
        ' Released at once, because the reports object is used for this one audit write only.
        objReports = Nothing

        ' The returned record carries the values just written, including status 'R' and both
        ' original dates.
        Return objTradeNetMessage
    End Function

End Class
