Imports CalnoRix.Utilities
Imports System.Xml

Partial Public Class NewTradeNetResponseXML
#Region "TNP : Transhipment Movement Response Update Permit"
    ''' <summary>
    ''' Reads one archived transhipment movement update permit into objTranshipmentMovementUpdatePermit:
    ''' the cac:Update part into UpdateTranshipmentMovement, the tnp:Declaration sections into
    ''' TranshipmentMovement, cac:OriginalDateDetails into the message dates and cac:Permit into Permit.
    ''' Saves the permit, then reloads and updates the TNPUPT message and header records, writes an
    ''' audit entry and returns the message.
    ''' </summary>
    Private Shared Function saveArchiveTranshipmentMovementUpdatePermit _
                                    (ByRef objTranshipmentMovementUpdatePermit As TradEPermit.UC.TranshipmentMovementUpdatePermit, _
                                    ByVal strUserID As String, ByVal strJobNumber As String, _
                                    ByVal strCRNumber As String, _
                                    ByVal strRecipientID As String, _
                                    ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        ' Counts the cac:SCApprovalCondition entries taken from cac:Permit. It is both the index
        ' of the entry just added to Permit.SCApprovalConditions and the cap that stops that list
        ' at 20. Nothing in the method sets it back to zero, so its count runs on across every
        ' cac:Permit element met in xmlBase2.
        Dim intShippingMarkCount As Integer = 0
        ' Counts the cac:CAApprovalCondition entries read from cac:Permit. It indexes
        ' Permit.CAApprovalConditions, caps that list at 20 and goes back to zero once each
        ' cac:Permit element has been read.
        Dim intHeaderRemarkCount As Integer = 0
        ' Index and cap for cbc:AmendmentReason entries within one cac:Amendment. At most four are
        ' kept, numbered 1 to 4, and the count restarts when that amendment ends.
        Dim intAmendmentReasonsCount As Integer = 0
        ' Index and cap for cbc:ExtensionReason entries within one cac:Amendment. They are kept to
        ' four in the same way as amendment reasons and the count restarts at the end of each
        ' amendment.
        Dim intExtesionReasonsCount As Integer = 0
        ' Position of the next cbc:UpdateSummaryCode within one cac:Amendment. It runs on across
        ' several cac:SCUpdateInformation blocks of the same amendment, so their codes form one
        ' numbered sequence, and it restarts when the amendment ends.
        Dim inCodeCount As Integer = 0
        ' Both stay at the default DateTime value unless cac:OriginalDateDetails supplies them.
        ' The save step at the end tests dtmSubmit against that default to choose a replacement
        ' value, while dtmReceive is written as it stands.
        Dim dtmSubmit, dtmReceive As DateTime
        ' objReports exists only to write the audit entry after saving and is released straight
        ' after. objHeader is the header record that is reloaded and written back once the permit
        ' has been saved.
        Dim objReports As CalnoRix.Reports.Reports
        Dim objHeader As TradEPermit.UC.Header
        ' One Party object is built for each party element under tnp:Party and handed to the
        ' Parties list. The variable is then reassigned for the next party, so each list entry is
        ' a separate object.
        Dim objParty As TradEPermit.UC.Party
        ' Filled only after the whole document is read, from a record reloaded for the same job,
        ' CR number and user, and returned to the caller.
        Dim objResultTradeNetMessage As TradEPermit.UC.TradeNetMessage
        ' These counters are shared by several sections and mean different things in each.
        ' intResultsCounter1 indexes customs procedure codes in tnp:Header, transport equipment in
        ' tnp:Cargo, transports in tnp:Transport and CASC products inside each tnp:Item.
        ' intResultsCounter2 indexes additional CASC identifications, intResultsCounter3 shipping
        ' marks, intResultsCounter4 goods descriptions, intResultsCounter5 header remarks and
        ' processing codes, intResultsCounter10 items. Each section resets the counters it
        ' borrowed, so code that reads one after its section ends sees zero.
        Dim intResultsCounter1, intResultsCounter2, intResultsCounter3 As Integer
        Dim intResultsCounter4, intResultsCounter5 As Integer
        ' intResultsCounter6 numbers cac:Licence entries and intResultsCounter8 numbers
        ' cac:SupportingDocumentReference entries. Neither is reset anywhere in the method, so
        ' both count across the whole document.
        Dim intResultsCounter6, intResultsCounter8 As Integer
        Dim intResultsCounter10 As Integer
        ' Holds the name of the node being examined at the current depth. Every loop reassigns it
        ' before its own Select Case, and each Select Case is evaluated before its inner loops
        ' run, so the name an inner loop leaves behind never steers a decision already taken
        ' further out.
        Dim strHdr As String
        ' Child lists of the node at each depth, reassigned for every node visited. They carry
        ' nothing from one node to the next.
        Dim xmlNodeList1 As XmlNodeList
        Dim xmlNodeList2 As XmlNodeList
        Dim xmlNodeList3 As XmlNodeList
        Dim xmlNodeList4 As XmlNodeList
        Dim xmlNodeList5 As XmlNodeList
        ' Built fresh for each supporting document reference, filled from that element's children
        ' and then appended to SupportingDocRefs.
        Dim objSupportingDocRef As TradEPermit.UC.SupportingDocRef
        ' Most lists below are indexed by one of these counters right after an Add, so the counter
        ' must equal the list's Count before the Add. Starting at zero therefore assumes the lists
        ' on objTranshipmentMovementUpdatePermit are empty when the method begins.
        intResultsCounter10 = 0
        intResultsCounter8 = 0
        intResultsCounter1 = 0
        intResultsCounter2 = 0
        intResultsCounter3 = 0
        intResultsCounter4 = 0
        intResultsCounter5 = 0
        ' Licence counting starts at one rather than zero. Traced: the first cac:Licence sees 1,
        ' passes the "< 5" test and gets SequenceNumber 2. The fourth sees 4 and gets 5. The fifth
        ' sees 5 and is skipped, so at most four licences are kept, numbered 2 to 5.
        intResultsCounter6 = 1

        ' xmlBase2 holds the top-level sections of the archived response. Each one is handled by
        ' its element name, and names not listed below are passed over without error. Every
        ' section is read into objTranshipmentMovementUpdatePermit before anything is saved, and
        ' the caller's object is filled in place; its reference is never replaced.
        For Each element As XmlNode In xmlBase2
            Dim xmlname2 As XmlNodeList = element.ChildNodes
            Dim objValue As String
            ' Guards against a node with an empty name. Text and comment nodes have names such as
            ' "#text" and "#comment", so they still enter the Select Case, where they match no
            ' branch.
            If element.Name.Length > 0 Then
                objValue = Trim(element.Name)
                ' Section names are compared together with their namespace prefixes, exactly as
                ' written in the document, so a document that binds the same namespaces to other
                ' prefixes would match no branch here.
                Select Case Trim(element.Name)
                    Case "cac:Update"
                        ' A new Update object replaces whatever UpdateTranshipmentMovement held,
                        ' so everything read below for the update, its refund and its amendment
                        ' lands on this fresh object. If a cac:Permit section came earlier in
                        ' xmlBase2, the permit number it copied into UpdatePermitNumber is lost
                        ' unless cbc:UpdatePermitNumber appears here too.
                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement = New TradEPermit.UC.Update(strJobNumber, strCRNumber, strUserID, False)
                        ' Children of cac:Update are matched by name; any child not listed,
                        ' including text nodes, is passed over.
                        For Each element1 As XmlNode In xmlname2
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' Each simple field takes the element's trimmed InnerText, which
                                ' for an element is the joined text of all its descendants.
                                Case "cbc:UpdateIndicatorCode" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode = Trim(element1.InnerText)
                                ' CInt raises InvalidCastException when the trimmed text is empty
                                ' or not a number. That exception ends the whole method before
                                ' anything is saved, because nothing here catches it.
                                Case "cbc:UpdateRequestNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateRequestNumber = CInt(Trim(element1.InnerText))
                                Case "cbc:UpdatePermitNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdatePermitNumber = Trim(element1.InnerText)
                                Case "cbc:CertificateNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.CertificateNumber = Trim(element1.InnerText)
                                Case "cbc:ReplacementPermitNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.ReplacementPermitNumber = Trim(element1.InnerText)
                                ' The refund is stamped with the same job, CR number and user as
                                ' every other record built here, so the rows saved later share one
                                ' key.
                                Case "cac:Refund"
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.JobNumber = strJobNumber
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.CRNumber = strCRNumber
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.UserID = strUserID
                                    ' Refund children are read in document order, and that order
                                    ' matters for reasons, as the next branches show.
                                    For Each element2 As XmlNode In element1
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            Case "cbc:RefundReferenceNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.RefundReferenceNumber = Trim(element2.InnerText)
                                            Case "cbc:ReasonCode" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.ReasonCode = Trim(element2.InnerText)
                                            ' A reason is kept only once a non-empty ReasonCode
                                            ' has been read, so in document order cbc:ReasonCode
                                            ' must come before any cbc:Reason. Reasons placed
                                            ' ahead of the code are dropped.
                                            Case "cbc:Reason"
                                                If objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.ReasonCode <> "" Then
                                                    ' Reasons fill Reason1 to Reason4 in turn, each
                                                    ' going to the first empty slot. Traced: three
                                                    ' reasons land in slots 1, 2 and 3, and a fifth
                                                    ' reason finds no empty slot and is dropped. An
                                                    ' empty reason leaves its slot empty, so the next
                                                    ' reason fills that same slot.
                                                    If Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason1) = 0 Then
                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason1 = Trim(element2.InnerText)
                                                    ElseIf Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason2) = 0 Then
                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason2 = Trim(element2.InnerText)
                                                    ElseIf Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason3) = 0 Then
                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason3 = Trim(element2.InnerText)
                                                    ElseIf Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason4) = 0 Then
                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason4 = Trim(element2.InnerText)
                                                    End If
                                                End If
                                        End Select
                                    Next
                                ' As with the refund, the amendment takes the shared job, CR
                                ' number and user key before its children are read.
                                Case "cac:Amendment"
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.JobNumber = strJobNumber
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.CRNumber = strCRNumber
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.UserID = strUserID
                                    ' Each child's own child list is taken up front because
                                    ' cac:SCUpdateInformation is read one level deeper than the
                                    ' other amendment fields.
                                    For Each element2 As XmlNode In element1
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' The count is stored as read; nothing here compares
                                            ' it with the number of summary codes read below.
                                            Case "cbc:NumberOfAmendedFields" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.NumberOfAmendedFields = CInt(Trim(element2.InnerText))
                                            Case "cac:SCUpdateInformation"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        ' Each cbc:UpdateSummaryCode becomes its own
                                                        ' UpdatePermitSCInformation, numbered inCodeCount +
                                                        ' 1. Other children of cac:SCUpdateInformation are
                                                        ' ignored.
                                                        Case "cbc:UpdateSummaryCode"
                                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations.Add(New TradEPermit.UC.UpdatePermitSCInformation)
                                                            ' The new entry is reached through inCodeCount,
                                                            ' which points at it only while SCUpdateInformations
                                                            ' held exactly inCodeCount entries before the Add.
                                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(inCodeCount).JobNumber = strJobNumber
                                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(inCodeCount).CRNumber = strCRNumber
                                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(inCodeCount).UserID = strUserID
                                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(inCodeCount).SequenceNumber = inCodeCount + 1
                                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(inCodeCount).UpdateSummaryCode1 = Trim(element3.InnerText)
                                                            ' Only the first attribute is inspected, and only
                                                            ' when it is named "type". A type attribute in any
                                                            ' other position is not read and UpdateType keeps
                                                            ' its earlier value.
                                                            If element3.Attributes.Count > 0 Then
                                                                If element3.Attributes(0).Name = "type" Then
                                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(inCodeCount).UpdateType = Trim(element3.Attributes(0).Value)
                                                                End If
                                                            End If
                                                            inCodeCount = inCodeCount + 1
                                                    End Select
                                                Next
                                            ' Accepts Y, T or TRUE as true and N, F or FALSE as
                                            ' false, in any letter case and ignoring surrounding
                                            ' spaces. Any other text leaves the indicator
                                            ' unchanged instead of raising an error.
                                            Case "cbc:PermitValidityExtensionIndicator"
                                                If Trim(element2.InnerText).ToUpper = "Y" Or _
                                                    Trim(element2.InnerText).ToUpper = "T" Or _
                                                    Trim(element2.InnerText).ToUpper = "TRUE" Then
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.PermitValidityExtensionIndicator = True
                                                ElseIf Trim(element2.InnerText).ToUpper = "N" Or _
                                                    Trim(element2.InnerText).ToUpper = "F" Or _
                                                    Trim(element2.InnerText).ToUpper = "FALSE" Then
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.PermitValidityExtensionIndicator = False
                                                End If
                                            Case "cbc:ExtensionReason"
                                                ' At most four extension reasons are kept and later
                                                ' ones are skipped without error. Traced: the fifth
                                                ' reason sees a count of 4 and fails the test.
                                                If intExtesionReasonsCount < 4 Then
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intExtesionReasonsCount).JobNumber = strJobNumber
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intExtesionReasonsCount).CRNumber = strCRNumber
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intExtesionReasonsCount).UserID = strUserID
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intExtesionReasonsCount).SequenceNumber = intExtesionReasonsCount + 1
                                                    ' Extension reasons and amendment reasons share the
                                                    ' AmendmentReasons type and are told apart only by
                                                    ' this qualifier, "EXT" here and "AME" for amendment
                                                    ' reasons.
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intExtesionReasonsCount).Qualifier = "EXT"
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intExtesionReasonsCount).Reason = Trim(element2.InnerText)
                                                    intExtesionReasonsCount = intExtesionReasonsCount + 1
                                                End If
                                            Case "cbc:AmendmentReason"
                                                ' The same four-entry cap applies to amendment
                                                ' reasons, counted apart from extension reasons, so
                                                ' one amendment can hold four of each.
                                                If intAmendmentReasonsCount < 4 Then
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).JobNumber = strJobNumber
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).CRNumber = strCRNumber
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).UserID = strUserID
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).SequenceNumber = intAmendmentReasonsCount + 1
                                                    ' Numbering restarts at 1 in each list, so an
                                                    ' extension reason and an amendment reason can both
                                                    ' carry SequenceNumber 1 and differ only by
                                                    ' qualifier.
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).Qualifier = "AME"
                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).Reason = Trim(element2.InnerText)
                                                    intAmendmentReasonsCount = intAmendmentReasonsCount + 1
                                                End If
                                        End Select
                                    Next
                                    ' The three counters are reset once per cac:Amendment, so
                                    ' numbering of reasons and summary codes starts again at 1 for
                                    ' the next amendment.
                                    intExtesionReasonsCount = 0
                                    intAmendmentReasonsCount = 0
                                    inCodeCount = 0
                            End Select
                        Next
                    ' tnp:Declaration carries the full transhipment movement. Its children are
                    ' dispatched by name to the header, cargo, transport, party, licence,
                    ' supporting-document, item and summary readers below, in whatever order the
                    ' document gives them.
                    Case "tnp:Declaration"
                        For Each xmlNode1 As XmlNode In xmlname2
                            xmlNodeList1 = xmlNode1.ChildNodes
                            strHdr = xmlNode1.Name
                            ' Text nodes are named "#text" and are skipped here. The same test
                            ' recurs at most depths below; where it is absent the Select Case
                            ' simply finds no match for them.
                            If strHdr <> "#text" Then
                                Select Case strHdr
                                    Case "tnp:Header"
                                        ' Header fields are single values except remarks,
                                        ' additional recipients and customs procedure codes, which
                                        ' build lists or fill numbered slots.
                                        For Each xmlNode2 As XmlNode In xmlNodeList1
                                            xmlNodeList2 = xmlNode2.ChildNodes
                                            strHdr = xmlNode2.Name
                                            ' DeclarantID comes from strRecipientID, not from the
                                            ' document, and is set again for every child of
                                            ' tnp:Header, text nodes included, before that child
                                            ' is examined. It is therefore non-empty whenever
                                            ' strRecipientID is.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarantID = strRecipientID
                                            If strHdr <> "#text" Then
                                                Select Case strHdr
                                                    ' The message reference and the unique reference
                                                    ' number values are copied as trimmed text with no
                                                    ' conversion, so any format passes through
                                                    ' unchanged.
                                                    Case "cbc:MessageReference"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.MessageReference = xmlNode2.InnerText.Trim()
                                                    ' The unique reference number is spread over three
                                                    ' Header fields. UCRDate and UCRSequence are stored
                                                    ' as element text, not parsed as a date or a number.
                                                    Case "cac:UniqueReferenceNumber"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    Case "cbc:ID"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.UCRID = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:Date"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.UCRDate = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:SequenceNumeric"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.UCRSequence = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                    Case "cbc:IssuingAuthorityID"
                                                        ' Because DeclarantID was already set from
                                                        ' strRecipientID, IssuingAuthorityID is recorded
                                                        ' only when strRecipientID is empty. Traced: with a
                                                        ' recipient ID "R1", Len(DeclarantID) is 2 and the
                                                        ' issuing authority is skipped.
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarantID) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.IssuingAuthorityID = xmlNode2.InnerText.Trim()
                                                        End If
                                                    Case "cbc:CommonAccessReference"
                                                        ' The same code goes to both the declaration's
                                                        ' TradeNetMessage and its Header, so the two message
                                                        ' types agree for this record.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.MessageType = xmlNode2.InnerText.Trim()
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.MessageType = xmlNode2.InnerText.Trim()
                                                    Case "cbc:DeclarationType"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarationType = xmlNode2.InnerText.Trim()
                                                    Case "cbc:ApplicationType"
                                                        ' ApplicationType is kept only if no DeclarationType
                                                        ' has been read yet, so the outcome depends on
                                                        ' document order: placed before cbc:DeclarationType
                                                        ' it is kept, placed after it is dropped.
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarationType) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.ApplicationType = xmlNode2.InnerText.Trim()
                                                        End If
                                                    Case "cbc:DeclarationIndicator"
                                                        ' Convert.ToBoolean accepts "true" or "false" in any
                                                        ' letter case. Text such as "Y" or "1" raises
                                                        ' FormatException and ends the method before
                                                        ' anything is saved.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarationIndicator = Convert.ToBoolean(xmlNode2.InnerText.Trim())
                                                    Case "cbc:PreviousPermitNumber"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.PreviousPermitNumber = xmlNode2.InnerText.Trim()
                                                    ' Each cbc:FreeText child becomes one HeaderRemarks
                                                    ' entry; children with other names are ignored.
                                                    Case "cac:Remarks"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            strHdr = xmlNode3.Name
                                                            If strHdr = "cbc:FreeText" Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks())
                                                                ' Indexing by Count - 1 always reaches the entry
                                                                ' just added, so remarks, unlike most lists here, do
                                                                ' not rely on a counter matching the list size.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).UserID = strUserID
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).Remarks = xmlNode3.InnerText.Trim()
                                                                ' Numbering comes from intResultsCounter5, which
                                                                ' goes back to zero after each cac:Remarks. A second
                                                                ' cac:Remarks element therefore numbers its remarks
                                                                ' from 1 again while still appending to the same
                                                                ' list.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).SequenceNumber = intResultsCounter5 + 1
                                                                intResultsCounter5 += 1
                                                            End If
                                                        Next
                                                        intResultsCounter5 = 0
                                                    ' Matched without a namespace prefix, unlike its
                                                    ' neighbours. Up to three values fill
                                                    ' AdditionalRecipientID1, 2 and 3 in turn; a fourth
                                                    ' finds all three filled and is dropped.
                                                    Case "AdditionalRecipientID"
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID1) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID1 = xmlNode2.InnerText.Trim()
                                                        ElseIf Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID2) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID2 = xmlNode2.InnerText.Trim()
                                                        ElseIf Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID3) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID3 = xmlNode2.InnerText.Trim()
                                                        End If
                                                    Case "cbc:BankerGuaranteeCode"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.BankerGuaranteeCode = xmlNode2.InnerText.Trim()
                                                    Case "cac:CustomsProcedureCodeInformation"
                                                        ' One HeaderCustomsProcedureCode is added for each
                                                        ' cac:CustomsProcedureCodeInformation element before
                                                        ' its children are read, so an element with no
                                                        ' usable children still leaves an entry holding only
                                                        ' defaults.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode())
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                ' The key fields and SequenceNumber are written
                                                                ' again for every non-text child, with the same
                                                                ' result each time. SequenceNumber is
                                                                ' intResultsCounter1 + 1, so procedure codes are
                                                                ' numbered 1, 2, 3 in document order.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).UserID = strUserID
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).SequenceNumber = intResultsCounter1 + 1
                                                                Select Case strHdr
                                                                    Case "cbc:CustomsProcedureCode"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).CustomsProcedureCode = xmlNode3.InnerText.Trim()
                                                                    Case "cac:CPCProcessingCode"
                                                                        ' Each cac:CPCProcessingCode adds a processing code
                                                                        ' under the current procedure code, indexed by
                                                                        ' intResultsCounter5, which counts processing codes
                                                                        ' within that procedure code only.
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode())
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).JobNumber = strJobNumber
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).CRNumber = strCRNumber
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).UserID = strUserID
                                                                        ' A processing code carries its parent's
                                                                        ' SequenceNumber plus its own
                                                                        ' AdditionalSequenceNumber. Traced: the second
                                                                        ' procedure code with two processing codes yields
                                                                        ' the pairs (2, 1) and (2, 2).
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).SequenceNumber = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).SequenceNumber
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).AdditionalSequenceNumber = intResultsCounter5 + 1
                                                                        ' The three processing code values are read from the
                                                                        ' children of cac:CPCProcessingCode; each is a plain
                                                                        ' trimmed string.
                                                                        For Each xmlNode4 As XmlNode In xmlNode3
                                                                            strHdr = xmlNode4.Name
                                                                            If strHdr <> "#text" Then
                                                                                Select Case strHdr
                                                                                    Case "cbc:ProcessingCodeOne"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).ProcessingCodeOne = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:ProcessingCodeTwo"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).ProcessingCodeTwo = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:ProcessingCodeThree"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(intResultsCounter1).HeaderCustomsProcessingCodes(intResultsCounter5).ProcessingCodeThree = xmlNode4.InnerText.Trim()
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                        intResultsCounter5 += 1
                                                                End Select
                                                            End If
                                                        Next
                                                        ' Moving on to the next procedure code:
                                                        ' intResultsCounter1 advances, and
                                                        ' intResultsCounter5 restarts so the next code's
                                                        ' processing codes number from 1.
                                                        intResultsCounter1 += 1
                                                        intResultsCounter5 = 0
                                                    Case "cbc:SubmissionDatetime"
                                                        ' The text is read as fourteen fixed digits: year in
                                                        ' the first four, then month, day, hour, minute and
                                                        ' second, two digits each, with no separators. Text
                                                        ' shorter than fourteen characters makes Substring
                                                        ' throw ArgumentOutOfRangeException, non-digits make
                                                        ' Convert.ToInt32 throw FormatException, and
                                                        ' impossible values such as month 13 make the
                                                        ' DateTime constructor throw. The result is marked
                                                        ' as local time.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                                End Select
                                            End If
                                        Next
                                        ' Header counters are cleared so tnp:Cargo and later
                                        ' sections start their own indexing at zero.
                                        intResultsCounter1 = 0
                                        intResultsCounter5 = 0
                                    ' tnp:Cargo fills the single Cargo object and builds the
                                    ' CargoTransportEquipments list.
                                    Case "tnp:Cargo"
                                        For Each xmlNode2 As XmlNode In xmlNodeList1
                                            xmlNodeList2 = xmlNode2.ChildNodes
                                            strHdr = xmlNode2.Name
                                            If strHdr <> "#text" Then
                                                Select Case strHdr
                                                    Case "cbc:CargoPackingType"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.CargoPackingType = xmlNode2.InnerText.Trim()
                                                    ' Release, receipt and storage locations are read
                                                    ' the same way. Storage takes only a code, while
                                                    ' release and receipt also take a name, which goes
                                                    ' into the NameAddress field.
                                                    Case "cac:ReleaseLocation"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    Case "cbc:LocationCode"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReleaseLocationCode = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:LocationName"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReleaseLocationNameAddress = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                    Case "cac:ReceiptLocation"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    Case "cbc:LocationCode"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReceiptLocationCode = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:LocationName"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReceiptLocationNameAddress = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                    Case "cac:StorageLocation"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    Case "cbc:LocationCode"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.StorageLocationCode = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                    Case "cac:TransportEquipment"
                                                        ' At most 99 transport equipment entries are kept:
                                                        ' counter values 0 to 98 pass the test, and the
                                                        ' hundredth element, seeing 99, is skipped whole.
                                                        If intResultsCounter1 < 99 Then
                                                            ' The entry is added before its children are read
                                                            ' and then indexed by intResultsCounter1, which
                                                            ' matches it only if the list was empty when
                                                            ' tnp:Cargo began.
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment())
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).JobNumber = strJobNumber
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).CRNumber = strCRNumber
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).UserID = strUserID
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cbc:SequenceNumeric"
                                                                            ' SequenceNumber comes from the document, not from
                                                                            ' the counter, so equipment keeps whatever numbering
                                                                            ' the message gave it. Text that is not a whole
                                                                            ' number raises FormatException.
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SequenceNumber = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                        Case "cbc:EquipmentID"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).EquipmentID = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:SizeTypeCode"
                                                                            ' The three fields are cleared first and then filled
                                                                            ' from the same text: TypeCode takes characters 1 to
                                                                            ' 3, SizeCode characters 4 to 8, and SizeTypeCode
                                                                            ' keeps the whole value. Traced: "ABCDE" gives
                                                                            ' TypeCode "ABC", SizeCode "DE" and SizeTypeCode
                                                                            ' "ABCDE". Text of three characters or fewer gives
                                                                            ' an empty SizeCode, because Mid returns an empty
                                                                            ' string past the end.
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeTypeCode = String.Empty
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeCode = String.Empty
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).TypeCode = String.Empty
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).TypeCode = Mid(xmlNode3.InnerText.Trim(), 1, 3)
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeCode = Mid(xmlNode3.InnerText.Trim(), 4, 5)
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).SizeTypeCode = xmlNode3.InnerText.Trim()
                                                                        Case "cbc:EquipmentWeightMeasureNumeric"
                                                                            ' Weight is converted with Convert.ToInt32, so a
                                                                            ' value with a decimal part such as "12.5" raises
                                                                            ' FormatException instead of being rounded.
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                        Case "cac:TransportEquipmentSeal"
                                                                            For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                strHdr = xmlNode4.Name
                                                                                ' For each cbc:SealID child, the value written is
                                                                                ' the InnerText of the enclosing
                                                                                ' cac:TransportEquipmentSeal, which is the joined
                                                                                ' text of all its children. With several seal
                                                                                ' children the field is assigned once for each
                                                                                ' cbc:SealID, each time with that same joined text.
                                                                                If strHdr <> "#text" AndAlso strHdr = "cbc:SealID" Then
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(intResultsCounter1).TransportEquipmentSealID = xmlNode3.InnerText.Trim()
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' Advances only for equipment that passed the
                                                            ' 99-entry test, which keeps the counter equal to
                                                            ' the list size.
                                                            intResultsCounter1 += 1
                                                        End If
                                                    Case "cbc:RemovalStartDate"
                                                        ' Only the first eight characters are used, read as
                                                        ' year, month and day. Any time part is ignored and
                                                        ' the DateTime has unspecified kind. Shorter text or
                                                        ' impossible dates raise exceptions, as for the
                                                        ' submission time.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.RemovalStartDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim().Substring(6, 2)))
                                                End Select
                                            End If
                                        Next
                                        ' Cleared so tnp:Transport indexes its transports from
                                        ' zero.
                                        intResultsCounter1 = 0
                                    Case "tnp:Transport"
                                        For Each xmlNode2 As XmlNode In xmlNodeList1
                                            xmlNodeList2 = xmlNode2.ChildNodes
                                            strHdr = xmlNode2.Name
                                            If strHdr <> "#text" Then
                                                Select Case strHdr
                                                    ' Inward and outward transports go into the same
                                                    ' Transports list and are told apart only by
                                                    ' Direction, "IN" or "OU".
                                                    Case "cac:InwardTransport"
                                                        ' Indexed by intResultsCounter1, which starts at
                                                        ' zero for this section; the entry matches only if
                                                        ' Transports was empty when tnp:Transport began.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).JobNumber = strJobNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).CRNumber = strCRNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).UserID = strUserID
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).Direction = "IN"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            xmlNodeList3 = xmlNode3.ChildNodes
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    ' Mode, conveyance reference and transport
                                                                    ' identifier sit one level deeper, under
                                                                    ' cac:TransportMode. cbc:TransportIdentifier fills
                                                                    ' VesselName and cbc:ConveyanceReferenceNumber fills
                                                                    ' TransportID.
                                                                    Case "cac:TransportMeans"
                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                            xmlNodeList4 = xmlNode4.ChildNodes
                                                                            strHdr = xmlNode4.Name
                                                                            ' No text-node test is made at this depth; text
                                                                            ' nodes simply match no Case.
                                                                            Select Case strHdr
                                                                                Case "cac:TransportMode"
                                                                                    For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                        xmlNodeList5 = xmlNode5.ChildNodes
                                                                                        strHdr = xmlNode5.Name
                                                                                        If strHdr <> "#text" Then
                                                                                            Select Case strHdr
                                                                                                Case "cbc:ModeCode"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TransportModeCode = xmlNode5.InnerText.Trim()
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TransportID = xmlNode5.InnerText.Trim()
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).VesselName = xmlNode5.InnerText.Trim()
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                                ' The master reference number sits beside
                                                                                ' cac:TransportMode inside cac:TransportMeans and is
                                                                                ' copied as trimmed text.
                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).MAWBOUCROBLNumber = xmlNode4.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:ArrivalDate"
                                                                        ' Arrival date uses the first eight characters as
                                                                        ' year, month and day, like the removal start date.
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).ArrivalDate = New DateTime(Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(6, 2)))
                                                                    Case "cbc:LoadingPort"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).LoadingPort = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                        ' intResultsCounter1 advances here, after an inward
                                                        ' transport, so an outward transport that follows it
                                                        ' is written at the next index.
                                                        intResultsCounter1 += 1
                                                    ' Outward transport reads the same
                                                    ' means-of-transport fields as inward, and adds
                                                    ' vessel details, departure date, discharge port and
                                                    ' final destination.
                                                    Case "cac:OutwardTransport"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).JobNumber = strJobNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).CRNumber = strCRNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).UserID = strUserID
                                                        ' intResultsCounter1 is not advanced after an
                                                        ' outward transport, so any later transport element
                                                        ' in this section is indexed at the same position.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).Direction = "OU"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            xmlNodeList3 = xmlNode3.ChildNodes
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    Case "cac:TransportMeans"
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
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TransportModeCode = xmlNode5.InnerText.Trim()
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TransportID = xmlNode5.InnerText.Trim()
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).VesselName = xmlNode5.InnerText.Trim()
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).MAWBOUCROBLNumber = xmlNode4.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                    Case "cac:AdditionalVesselInformation"
                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                            ' Vessel details are single values; a repeated
                                                                            ' element overwrites the one read before it.
                                                                            xmlNodeList4 = xmlNode4.ChildNodes
                                                                            strHdr = xmlNode4.Name
                                                                            Select Case strHdr
                                                                                Case "cbc:VesselType"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).VesselType = xmlNode4.InnerText.Trim()
                                                                                Case "cbc:NetRegisterTonnage"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).NetRegisterTonnage = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                Case "cbc:VesselNationality"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).VesselNationality = xmlNode4.InnerText.Trim()
                                                                                Case "cac:TowingVessel"
                                                                                    For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                        strHdr = xmlNode5.Name
                                                                                        Select Case strHdr
                                                                                            ' A cbc:ModeCode under cac:TowingVessel is written
                                                                                            ' to the same TransportModeCode as the transport
                                                                                            ' mode, so whichever of the two comes later in the
                                                                                            ' document is the value kept.
                                                                                            Case "cbc:ModeCode"
                                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TransportModeCode = xmlNode5.InnerText.Trim()
                                                                                            Case "cbc:VesselID"
                                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TowingVesselID = xmlNode5.InnerText.Trim()
                                                                                            Case "cbc:VesselName"
                                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).TowingVesselName = xmlNode5.InnerText.Trim()
                                                                                        End Select
                                                                                    Next
                                                                                Case "cbc:LoadingNextPort"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).LoadingNextPort = xmlNode4.InnerText.Trim()
                                                                                Case "cbc:LoadingFinalPort"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).LoadingFinalPort = xmlNode4.InnerText.Trim()
                                                                            End Select
                                                                        Next
                                                                    ' Departure date is read like the arrival date: the
                                                                    ' first eight digits as year, month and day.
                                                                    Case "cbc:DepartureDate"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).DepartureDate = New DateTime(Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim().Substring(6, 2)))
                                                                    Case "cbc:DischargePort"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).DischargePort = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:FinalDestinationCountry"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(intResultsCounter1).FinalDestinationCountry = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                End Select
                                            End If
                                        Next
                                        ' Cleared after the section so the counter is free for the
                                        ' next one.
                                        intResultsCounter1 = 0
                                    ' Each recognised party element creates a Party with a fixed
                                    ' Type code, which is appended to Parties once its children
                                    ' are read. An element repeated in the document yields a
                                    ' second Party of the same type.
                                    Case "tnp:Party"
                                        For Each xmlNode2 As XmlNode In xmlNodeList1
                                            xmlNodeList2 = xmlNode2.ChildNodes
                                            strHdr = xmlNode2.Name
                                            If strHdr <> "#text" Then
                                                Select Case strHdr
                                                    Case "cac:DeclarantParty"
                                                        ' The constructor argument is the concatenation of
                                                        ' job number, CR number, user ID and the party's
                                                        ' type code. Traced: job "J1", CR "C2" and user "U3"
                                                        ' give "J1C2U3DT" for the declarant.
                                                        objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "DT")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "DT"
                                                        For Each xmlNode3 As XmlNode In xmlNodeList2
                                                            xmlNodeList3 = xmlNode3.ChildNodes
                                                            strHdr = xmlNode3.Name
                                                            If strHdr <> "#text" Then
                                                                Select Case strHdr
                                                                    ' The declarant is described by person information
                                                                    ' rather than by party identification: cbc:CodeValue
                                                                    ' goes to ICNumber and the first non-empty cbc:Name
                                                                    ' to Name1.
                                                                    Case "cac:PersonInformation"
                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                            xmlNodeList4 = xmlNode4.ChildNodes
                                                                            strHdr = xmlNode4.Name
                                                                            If strHdr <> "#text" Then
                                                                                Select Case strHdr
                                                                                    Case "cbc:CodeValue"
                                                                                        objParty.ICNumber = xmlNode4.InnerText.Trim()
                                                                                    Case "cbc:Name"
                                                                                        ' A name is taken only while Name1 is empty and the
                                                                                        ' new text is not, so once one name is stored, later
                                                                                        ' names are ignored.
                                                                                        If Len(objParty.Name1) <= 0 AndAlso Len(xmlNode4.InnerText.Trim()) > 0 Then
                                                                                            objParty.Name1 = xmlNode4.InnerText.Trim()
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' Telephone is read directly under the declarant
                                                                    ' element, not from person information.
                                                                    Case "cbc:Telephone"
                                                                        objParty.TelephoneNumber = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                        ' The declarant is appended even when none of its
                                                        ' children matched, so an empty element still yields
                                                        ' a Party holding only its key fields and Type.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    Case "cac:DeclaringAgentParty"
                                                        ' The declaring agent and the parties below follow
                                                        ' one pattern: party identification gives
                                                        ' PartyCRNumber, and up to two cbc:Name values give
                                                        ' PartyName1 and PartyName2.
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
                                                                                        ' Names fill PartyName1 and then PartyName2. The
                                                                                        ' first is cut to its first 50 characters; the
                                                                                        ' second, when longer than 50, keeps only its
                                                                                        ' characters 51 to 100. Traced: a 60-character first
                                                                                        ' name stores characters 1 to 50, and a 70-character
                                                                                        ' second name stores its characters 51 to 70. A
                                                                                        ' third name is ignored.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNode4.InnerText.Trim()) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNode4.InnerText.Trim()
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            ' A second name of 50 characters or fewer is stored
                                                                                            ' whole; the slice from character 51 applies only to
                                                                                            ' longer text.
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' Freight forwarder parties are read exactly like
                                                    ' the declaring agent, with Type "FW".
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The inward carrier agent follows the same
                                                    ' identification and name rules, with Type "CG".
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The importer follows the same pattern, but splits
                                                    ' names at 35 characters instead of 50.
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
                                                                            ' Tested with Equals instead of a Select Case. Text
                                                                            ' nodes never equal "cbc:ID", so the effect matches
                                                                            ' the "#text" test used elsewhere.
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
                                                                                            ' Traced with the 35-character limit: a 40-character
                                                                                            ' first name stores characters 1 to 35, and a
                                                                                            ' 40-character second name stores its characters 36
                                                                                            ' to 40.
                                                                                            If Len(xmlNode4.InnerText.Trim()) > 35 Then
                                                                                                objParty.PartyName1 = Mid(xmlNode4.InnerText.Trim(), 1, 35)
                                                                                            Else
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The outward carrier agent returns to the
                                                    ' 50-character split, with Type "CA".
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The exporter nests identification and name inside
                                                    ' cac:PartyDetail and also carries an address, so
                                                    ' its reading goes one level deeper than the parties
                                                    ' above.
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
                                                                    Case "cac:PartyDetail"
                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                            xmlNodeList4 = xmlNode4.ChildNodes
                                                                            strHdr = xmlNode4.Name
                                                                            If strHdr <> "#text" Then
                                                                                Select Case strHdr
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlNode5 As XmlNode In xmlNodeList4
                                                                                            strHdr = xmlNode5.Name
                                                                                            If strHdr <> "#text" Then
                                                                                                Select Case strHdr
                                                                                                    Case "cbc:ID"
                                                                                                        ' The value written is the InnerText of the
                                                                                                        ' cac:PartyIdentification element, its joined child
                                                                                                        ' text, assigned once for each cbc:ID child found.
                                                                                                        objParty.PartyCRNumber = xmlNode4.InnerText.Trim()
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                    ' Exporter names follow the same 50-character split,
                                                                                    ' read one level deeper.
                                                                                    Case "cac:PartyName"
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
                                                                    ' Address lines fill PartyAddress1 and then
                                                                    ' PartyAddress2, and a third cbc:Line is ignored.
                                                                    ' City, subentity code, subentity, postal zone and
                                                                    ' country code are single values, so a later element
                                                                    ' overwrites an earlier one.
                                                                    Case "cac:AddressLine"
                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                            strHdr = xmlNode4.Name
                                                                            Select Case strHdr
                                                                                Case "cbc:Line"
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The consignee has no identification element; only
                                                    ' names and address are read, with Type "CN".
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The end user is read like the consignee, names and
                                                    ' address only, with Type "UC".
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
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                    ' The handling agent is read like the declaring
                                                    ' agent, identification and names only, with Type
                                                    ' "AH".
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
                                                        ' No counter needs resetting after the parties,
                                                        ' since they are appended with Add and never reached
                                                        ' through an index.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                End Select
                                            End If
                                        Next
                                    ' Licences sit directly under tnp:Declaration, and their whole
                                    ' InnerText becomes IDNumber.
                                    Case "cac:Licence"
                                        ' intResultsCounter6 starts at 1 and rises for every
                                        ' cac:Licence, kept or not, so the fifth and later
                                        ' licences are skipped.
                                        If intResultsCounter6 < 5 Then
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Add(New TradEPermit.UC.Licence())
                                            ' Indexed by Count - 1, the entry just added, so
                                            ' licences do not rely on a counter matching the list
                                            ' size.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).JobNumber = strJobNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).CRNumber = strCRNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).UserID = strUserID
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).IDNumber = xmlNode1.InnerText.Trim()
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).SequenceNumber = intResultsCounter6 + 1
                                        End If
                                        intResultsCounter6 += 1
                                    Case "cac:SupportingDocumentReference"
                                        ' At most ten supporting document references are kept,
                                        ' numbered 1 to 10; the eleventh sees a count of 10 and is
                                        ' skipped.
                                        If intResultsCounter8 < 10 Then
                                            objSupportingDocRef = New TradEPermit.UC.SupportingDocRef()
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            objSupportingDocRef.SequenceNumber = intResultsCounter8 + 1
                                            ' Only cbc:DocumentID and cbc:Filename are read; other
                                            ' children are ignored.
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
                                            ' The count advances only after a reference is
                                            ' appended, so skipped references never take a number.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.SupportingDocRefs.Add(objSupportingDocRef)
                                            intResultsCounter8 += 1
                                        End If
                                    Case "tnp:Item"
                                        ' At most fifty items are kept: counter values 0 to 49
                                        ' pass, and the fifty-first tnp:Item is skipped whole.
                                        If intResultsCounter10 < 50 Then
                                            ' Items is indexed by intResultsCounter10 straight
                                            ' after the Add, which matches the new item only if
                                            ' the list was empty when the declaration began.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items.Add(New TradEPermit.UC.Item())
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).JobNumber = strJobNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).CRNumber = strCRNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).UserID = strUserID
                                            For Each xmlNode2 As XmlNode In xmlNodeList1
                                                xmlNodeList2 = xmlNode2.ChildNodes
                                                strHdr = xmlNode2.Name
                                                If strHdr <> "#text" Then
                                                    Select Case strHdr
                                                        Case "cbc:ItemSequenceNumeric"
                                                            ' SequenceNumber is taken from the document, while
                                                            ' child records below get intResultsCounter10 + 1,
                                                            ' the item's position, as ItemNumber. The two agree
                                                            ' only when the message numbers its items 1, 2, 3 in
                                                            ' order.
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).SequenceNumber = Convert.ToInt32(xmlNode2.InnerText.Trim())
                                                        Case "cbc:ItemHarmonizedSystemCode"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).HSCode = xmlNode2.InnerText.Trim()
                                                        Case "cbc:GoodsDescription"
                                                            ' Each cbc:GoodsDescription becomes one
                                                            ' ItemDescription with DescriptionType "GDS",
                                                            ' indexed by intResultsCounter4, which counts
                                                            ' descriptions within the current item.
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription())
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).DescriptionType = "GDS"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).JobNumber = strJobNumber
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).CRNumber = strCRNumber
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).UserID = strUserID
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).ItemNumber = intResultsCounter10 + 1
                                                            ' The text is cut into 50-character slices over
                                                            ' Description1 to Description11: Description1 takes
                                                            ' characters 1 to 50, Description2 characters 51 to
                                                            ' 100 when the text is longer than 50, and so on, up
                                                            ' to Description11 with characters 501 to 550.
                                                            ' Traced: a 120-character text fills Description1
                                                            ' with 1 to 50, Description2 with 51 to 100 and
                                                            ' Description3 with 101 to 120, leaving the rest
                                                            ' empty. Text beyond 550 characters is dropped.
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description1) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 50 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description1 = Mid(xmlNode2.InnerText.Trim(), 1, 50)
                                                                Else
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description1 = xmlNode2.InnerText.Trim()
                                                                End If
                                                            End If
                                                            ' Each slice test sets SequenceNumber again to
                                                            ' intResultsCounter4 + 1; the value never changes
                                                            ' within one description.
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description2) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 50 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description2 = Mid(xmlNode2.InnerText.Trim(), 51, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description3) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 100 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description3 = Mid(xmlNode2.InnerText.Trim(), 101, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description4) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 150 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description4 = Mid(xmlNode2.InnerText.Trim(), 151, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description5) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 200 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description5 = Mid(xmlNode2.InnerText.Trim(), 201, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description6) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 250 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description6 = Mid(xmlNode2.InnerText.Trim(), 251, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description7) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 300 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description7 = Mid(xmlNode2.InnerText.Trim(), 301, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description8) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 350 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description8 = Mid(xmlNode2.InnerText.Trim(), 351, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description9) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 400 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description9 = Mid(xmlNode2.InnerText.Trim(), 401, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description10) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 450 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description10 = Mid(xmlNode2.InnerText.Trim(), 451, 50)
                                                                End If
                                                            End If
                                                            If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description11) <= 0 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).SequenceNumber = intResultsCounter4 + 1
                                                                If Len(xmlNode2.InnerText.Trim()) > 500 Then
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemDescriptions(intResultsCounter4).Description11 = Mid(xmlNode2.InnerText.Trim(), 501, 50)
                                                                End If
                                                            End If
                                                            ' Advances per goods description, so the next one in
                                                            ' this item gets the next index and sequence number.
                                                            intResultsCounter4 += 1
                                                        Case "cac:ItemQuantity"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        Case "cbc:HarmonizedSystemQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:TotalDutiableQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).TotalDutiableQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).TotalDutiableUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:DutiableQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).DutiableQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).DutiableUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                        ' The alcohol percentage has no unit attribute and
                                                                        ' is stored as a plain number.
                                                                        Case "cbc:AlcoholPercent"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).AlcoholPercentQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cbc:OriginCountry"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).CountryOrigin = xmlNode2.InnerText.Trim()
                                                        ' Transaction values are read one level down. Child
                                                        ' names are not tested for "#text" here; text nodes
                                                        ' simply match no Case.
                                                        Case "cac:TransactionValue"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                xmlNodeList3 = xmlNode3.ChildNodes
                                                                strHdr = xmlNode3.Name
                                                                Select Case strHdr
                                                                    Case "cbc:ItemCIFFOBValue"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).CIFFOBAmount = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                    Case "cbc:LastSellingPriceValue"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).LastSellingPriceAmount = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                    Case "cac:UnitPriceValue"
                                                                        For Each xmlNode4 As XmlNode In xmlNode3
                                                                            xmlNodeList5 = xmlNode4.ChildNodes
                                                                            strHdr = xmlNode4.Name
                                                                            If strHdr <> "#text" Then
                                                                                Select Case strHdr
                                                                                    ' Amount reads Attributes(0) without checking the
                                                                                    ' count, so the element is expected to carry at
                                                                                    ' least one attribute. The currency is taken only
                                                                                    ' when that first attribute is named "currencyID".
                                                                                    Case "cbc:Amount"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).UnitPriceAmount = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                        If xmlNode4.Attributes(0).Name = "currencyID" Then
                                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).UnitPriceCurrencyCode = xmlNode4.Attributes(0).Value
                                                                                        End If
                                                                                    ' The exchange rate is stored as given, with no
                                                                                    ' calculation against the amount.
                                                                                    Case "cbc:ExchangeRate"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).UnitPriceExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' Optional item charges follow the same amount,
                                                                    ' currency and exchange-rate pattern as the unit
                                                                    ' price.
                                                                    Case "cac:OptionalItemCharge"
                                                                        For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                            xmlNodeList4 = xmlNode4.ChildNodes
                                                                            strHdr = xmlNode4.Name
                                                                            If strHdr <> "#text" Then
                                                                                Select Case strHdr
                                                                                    Case "cbc:Amount"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OptionalItemChargeAmount = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                        If xmlNode4.Attributes(0).Name = "currencyID" Then
                                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OptionalItemChargeCurrencyCode = xmlNode4.Attributes(0).Value
                                                                                        End If
                                                                                    Case "cbc:ExchangeRate"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim())
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:CASCProduct"
                                                            ' At most five CASC products are kept per item:
                                                            ' intResultsCounter1 values 0 to 4 pass, and the
                                                            ' counter is cleared after each item.
                                                            If intResultsCounter1 < 5 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct())
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).UserID = strUserID
                                                                ' SequenceNumber counts products within the item
                                                                ' while ItemNumber carries the item's position, so
                                                                ' the products of the second item are numbered (2,
                                                                ' 1), (2, 2) and so on.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).SequenceNumber = intResultsCounter1 + 1
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemNumber = intResultsCounter10 + 1
                                                                For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                    xmlNodeList3 = xmlNode3.ChildNodes
                                                                    strHdr = xmlNode3.Name
                                                                    If strHdr <> "#text" Then
                                                                        Select Case strHdr
                                                                            Case "cbc:CASCProductCode"
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductCode = xmlNode3.InnerText.Trim()
                                                                            ' Product quantity takes its unit from the first
                                                                            ' attribute when that attribute is named "unitCode".
                                                                            Case "cbc:CASCProductQuantity"
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductQuantity = Convert.ToDouble(xmlNode3.InnerText.Trim())
                                                                                If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductUOM = xmlNode3.Attributes(0).Value
                                                                                End If
                                                                            Case "cac:AdditionalCASCIdentification"
                                                                                ' Up to fifty additional identifications per
                                                                                ' product; intResultsCounter2 counts them within the
                                                                                ' current product and is cleared after it.
                                                                                If intResultsCounter2 < 50 Then
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional())
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).JobNumber = strJobNumber
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CRNumber = strCRNumber
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).UserID = strUserID
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).ItemNumber = intResultsCounter10 + 1
                                                                                    ' An additional entry carries three keys: the item
                                                                                    ' number, the product's SequenceNumber and its own
                                                                                    ' AdditionalSequenceNumber. Traced: the second
                                                                                    ' additional of the first product of item 3 is (3,
                                                                                    ' 1, 2).
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).SequenceNumber = intResultsCounter1 + 1
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).AdditionalSequenceNumber = intResultsCounter2 + 1
                                                                                    ' The product code is copied from the product as
                                                                                    ' read so far, so cbc:CASCProductCode must come
                                                                                    ' before cac:AdditionalCASCIdentification in the
                                                                                    ' product element to be carried over.
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCProductCode = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).CASCProductCode.Trim()
                                                                                    For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                        xmlNodeList4 = xmlNode4.ChildNodes
                                                                                        strHdr = xmlNode4.Name
                                                                                        If strHdr <> "#text" Then
                                                                                            Select Case strHdr
                                                                                                Case "cbc:CASCCodeOne"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCCodeOne = xmlNode4.InnerText.Trim()
                                                                                                Case "cbc:CASCCodeTwo"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCCodeTwo = xmlNode4.InnerText.Trim()
                                                                                                Case "cbc:CASCCodeThree"
                                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2).CASCCodeThree = xmlNode4.InnerText.Trim()
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                                    intResultsCounter2 += 1
                                                                                End If
                                                                            Case "cac:EndUseDescription"
                                                                                For Each xmlNode4 As XmlNode In xmlNodeList3
                                                                                    strHdr = xmlNode4.Name
                                                                                    ' An end-use line attaches to the additional
                                                                                    ' identification added most recently, index
                                                                                    ' intResultsCounter2 - 1, so it relies on at least
                                                                                    ' one cac:AdditionalCASCIdentification earlier in
                                                                                    ' the same product. Only the first line with text is
                                                                                    ' kept in EndUseDescription1.
                                                                                    If strHdr.Equals("cbc:EndUseLine") AndAlso Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2 - 1).EndUseDescription1) <= 0 Then
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemCASCProducts(intResultsCounter1).ItemCASCProductAdditionals(intResultsCounter2 - 1).EndUseDescription1 = xmlNode4.InnerText.Trim()
                                                                                    End If
                                                                                Next
                                                                        End Select
                                                                    End If
                                                                Next
                                                                ' Cleared so the next product's additional
                                                                ' identifications number from 1; the product counter
                                                                ' then advances.
                                                                intResultsCounter2 = 0
                                                                intResultsCounter1 += 1
                                                            End If
                                                        Case "cbc:BrandName"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).BrandName = xmlNode2.InnerText.Trim()
                                                        Case "cbc:ModelDescription"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ModelDescription = xmlNode2.InnerText.Trim()
                                                        Case "cbc:DangerousGoodsIndicator"
                                                            ' Only the exact lowercase text "true" sets the
                                                            ' indicator to "Y". Any other value, including
                                                            ' "TRUE" or "1", leaves it as it was.
                                                            If xmlNode2.InnerText.Trim() = "true" Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).DangerousGoodsIndicator = "Y"
                                                            End If
                                                        Case "cac:PackingDescription"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        ' Pack quantities use Convert.ToInt32, so decimal
                                                                        ' text raises FormatException; each unit comes from
                                                                        ' a first attribute named "unitCode".
                                                                        Case "cbc:OuterPackQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OuterPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OuterPackUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:InPackQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InPackUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:InnerPackQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InnerPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InnerPackUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:InmostPackQuantity"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InmostPackQuantity = Convert.ToInt32(xmlNode3.InnerText.Trim())
                                                                            If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InmostPackUOM = xmlNode3.Attributes(0).Value
                                                                            End If
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:ShippingMarksInformation"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                If strHdr <> "#text" Then
                                                                    Select Case strHdr
                                                                        ' Each cbc:ShippingMarks child becomes an
                                                                        ' ItemMarksAndNumbers entry numbered by
                                                                        ' intResultsCounter3, with the item's position as
                                                                        ' ItemNumber.
                                                                        Case "cbc:ShippingMarks"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers())
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).JobNumber = strJobNumber
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).CRNumber = strCRNumber
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).UserID = strUserID
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).ItemNumber = intResultsCounter10 + 1
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).SequenceNumber = intResultsCounter3 + 1
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).ItemMarksAndNumbers(intResultsCounter3).MarksAndNumbers = xmlNode3.InnerText.Trim()
                                                                    End Select
                                                                End If
                                                                ' intResultsCounter3 advances for every child of
                                                                ' cac:ShippingMarksInformation, whatever its name,
                                                                ' so the index matches the entry just added only
                                                                ' while every child is a cbc:ShippingMarks element.
                                                                intResultsCounter3 += 1
                                                            Next
                                                        ' Lot numbers and marking are single values; a
                                                        ' repeated element overwrites the earlier one.
                                                        Case "cac:LotIdentification"
                                                            For Each xmlNode3 As XmlNode In xmlNodeList2
                                                                strHdr = xmlNode3.Name
                                                                Select Case strHdr
                                                                    Case "cbc:CurrentLotNumber"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).CurrentLotNumber = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:PreviousLotNumber"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).PreviousLotNumber = xmlNode3.InnerText.Trim()
                                                                    Case "cbc:Marking"
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).Marking = xmlNode3.InnerText.Trim()
                                                                End Select
                                                            Next
                                                        ' The four inward and outward reference numbers are
                                                        ' copied as trimmed text with no checks.
                                                        Case "cbc:InMAWBOUCROBLNumber"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InMAWBOUCROBLNumber = xmlNode2.InnerText.Trim()
                                                        Case "cbc:OutMAWBOUCROBLNumber"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OutMAWBOUCROBLNumber = xmlNode2.InnerText.Trim()
                                                        Case "cbc:InHAWBHUCRHBLNumber"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).InHAWBHUCRHBLNumber = xmlNode2.InnerText.Trim()
                                                        Case "cbc:OutHAWBHUCRHBLNumber"
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).OutHAWBHUCRHBLNumber = xmlNode2.InnerText.Trim()
                                                        Case "cbc:EngineCapacity"
                                                            ' Engine capacity is a number, with its unit code
                                                            ' taken from a first attribute named "unitCode".
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).EngineCapacityValue = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                            If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(intResultsCounter10).EngineCapacityCode = xmlNode2.Attributes(0).Value
                                                            End If
                                                    End Select
                                                End If
                                            Next
                                            ' Per-item counters are reset once the item ends, so
                                            ' the next item numbers its descriptions, products and
                                            ' marks from 1. Items skipped by the fifty-item cap do
                                            ' not reach this step.
                                            intResultsCounter10 += 1
                                            intResultsCounter1 = 0
                                            intResultsCounter3 = 0
                                            intResultsCounter4 = 0
                                            intResultsCounter2 = 0
                                        End If
                                    ' Summary totals are stored as read; none is compared with the
                                    ' items parsed above.
                                    Case "tnp:Summary"
                                        For Each xmlNode2 As XmlNode In xmlNodeList1
                                            xmlNodeList2 = xmlNode2.ChildNodes
                                            strHdr = xmlNode2.Name
                                            If strHdr <> "#text" Then
                                                Select Case strHdr
                                                    Case "cbc:NumberOfItems"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.NumberOfItems = Convert.ToInt32(xmlNode2.InnerText.Trim())
                                                    Case "cbc:TotalCIFFOBValue"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                    Case "cbc:TotalOuterPack"
                                                        ' Totals take their unit from a first attribute
                                                        ' named "unitCode", as the item quantities do.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                        If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalOuterPackUOM = xmlNode2.Attributes(0).Value
                                                        End If
                                                    Case "cbc:TotalGrossWeight"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNode2.InnerText.Trim())
                                                        If xmlNode2.Attributes.Count > 0 AndAlso xmlNode2.Attributes(0).Name = "unitCode" Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalGrossWeightUOM = xmlNode2.Attributes(0).Value
                                                        End If
                                                End Select
                                            End If
                                        Next
                                End Select
                            End If
                        Next
                        ' After the declaration the shared counters are cleared again, so a
                        ' further tnp:Declaration would start its indexing from zero.
                        intResultsCounter1 = 0
                        intResultsCounter10 = 0
                    ' The original submission and receipt times are held in locals until the
                    ' message record is updated after parsing.
                    Case "cac:OriginalDateDetails"
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' Both times use the fourteen-digit layout of year, month, day,
                                ' hour, minute and second and are marked local. CInt and Substring
                                ' raise exceptions on text that is too short or not numeric.
                                Case "cbc:DateReceived" : dtmReceive = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:DateSubmitted" : dtmSubmit = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                            End Select
                        Next
                    Case "cac:Permit"
                        ' The permit takes the shared key fields before its children are read.
                        objTranshipmentMovementUpdatePermit.Permit.JobNumber = strJobNumber
                        objTranshipmentMovementUpdatePermit.Permit.CRNumber = strCRNumber
                        objTranshipmentMovementUpdatePermit.Permit.UserID = strUserID
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                Case "cbc:PermitNumber"
                                    objTranshipmentMovementUpdatePermit.Permit.PermitNumber = Trim(element1.InnerText)
                                    ' The permit number is also copied into the update's
                                    ' UpdatePermitNumber, overwriting any value taken from
                                    ' cbc:UpdatePermitNumber when cac:Permit comes after
                                    ' cac:Update.
                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdatePermitNumber = Trim(element1.InnerText)
                                Case "cbc:CertificateNumber" : objTranshipmentMovementUpdatePermit.Permit.CertificateNumber = Trim(element1.InnerText)
                                ' The approval date uses only the first eight characters. If
                                ' cbc:PermitApprovalDatetime also appears, whichever of the two
                                ' comes later sets PermitApprovalDate.
                                Case "cbc:PermitApprovalDate" : objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDate = New Date(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)))
                                Case "cbc:OriginalApprovalDatetime" : objTranshipmentMovementUpdatePermit.Permit.OriginalApprovalDate = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                ' Start and end of the validity period are read as eight-digit
                                ' dates; nothing here compares the end with the start.
                                Case "cac:PermitValidityPeriod"
                                    For Each Element2 As XmlNode In xmlname3
                                        objValue = Trim(Element2.Name)
                                        Select Case Trim(Element2.Name)
                                            Case "cbc:StartDate" : objTranshipmentMovementUpdatePermit.Permit.PermitValidityStartDate = New Date(CInt(Trim(Element2.InnerText).Substring(0, 4)), CInt(Trim(Element2.InnerText).Substring(4, 2)), CInt(Trim(Element2.InnerText).Substring(6, 2)))
                                            Case "cbc:EndDate" : objTranshipmentMovementUpdatePermit.Permit.PermitValidityEndDate = New Date(CInt(Trim(Element2.InnerText).Substring(0, 4)), CInt(Trim(Element2.InnerText).Substring(4, 2)), CInt(Trim(Element2.InnerText).Substring(6, 2)))
                                        End Select
                                    Next
                                Case "cbc:CAApprovalDatetime" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalDateTime = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                ' One value fills both the approval date-time and the approval
                                ' date, the latter keeping only year, month and day.
                                Case "cbc:PermitApprovalDatetime"
                                    objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                    objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDate = New Date(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)))
                                Case "cac:CAApprovalCondition"
                                    ' Up to twenty CA approval conditions are kept; the
                                    ' twenty-first is skipped.
                                    If intHeaderRemarkCount < 20 Then
                                        objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).JobNumber = strJobNumber
                                        objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).CRNumber = strCRNumber
                                        objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).UserID = strUserID
                                        objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).SequenceNumber = intHeaderRemarkCount + 1
                                        ' Both approval condition lists stamp ConditionType "CAA",
                                        ' so the list an entry sits in is what separates them.
                                        objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionType = "CAA"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                Case "cbc:AgencyCode" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionCode = Trim(Element2.InnerText)
                                                ' Only one description line is read, into
                                                ' ConditionCodeDescription1; a repeated description
                                                ' overwrites it.
                                                Case "cbc:ConditionDescription" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        intHeaderRemarkCount = intHeaderRemarkCount + 1
                                    End If
                                Case "cac:SCApprovalCondition"
                                    ' Up to twenty SC approval conditions are kept, counted by
                                    ' intShippingMarkCount, which is not cleared between
                                    ' cac:Permit elements.
                                    If intShippingMarkCount < 20 Then
                                        objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).JobNumber = strJobNumber
                                        objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).CRNumber = strCRNumber
                                        objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).UserID = strUserID
                                        objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).SequenceNumber = intShippingMarkCount + 1
                                        objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionType = "CAA"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                Case "cbc:AgencyCode" : objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionDescription" : objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        intShippingMarkCount = intShippingMarkCount + 1
                                    End If

                            End Select
                        Next
                        ' Only the CA condition count is cleared after the permit.
                        intHeaderRemarkCount = 0
                End Select
            End If
        Next
        ' Saving happens only once every section has been read, so an exception raised while
        ' parsing ends this call with nothing saved.
        objTranshipmentMovementUpdatePermit.Update()

        ' The message record is built for the same key, given type "TNPUPT" and then loaded, so
        ' every field not set below keeps its loaded value.
        objResultTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objResultTradeNetMessage.MessageType = "TNPUPT"
        objResultTradeNetMessage.LoadRecord()
        ' dtmSubmit still holds the default DateTime when no cbc:DateSubmitted was read; in that
        ' case the library's MinDate constant is stored instead.
        If dtmSubmit = Nothing Then
            objResultTradeNetMessage.DateSubmitted = CalnoRix.Utilities.CalnoRixConstant.MinDate
        Else
            objResultTradeNetMessage.DateSubmitted = dtmSubmit
        End If
        objResultTradeNetMessage.PermitPrintIndicator = objResultTradeNetMessage.PermitPrintIndicator
        ' DateReceived is written as read, including the default DateTime when cbc:DateReceived
        ' was absent.
        objResultTradeNetMessage.DateReceived = dtmReceive
        objResultTradeNetMessage.MessageStatus = "R"
        ' The record is written back only after its dates and status have been set.
        objResultTradeNetMessage.Update()

        ' The header record is built for the same key with type "TNPUPT", loaded and written back
        ' with no changes in between.
        objHeader = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "TNPUPT"
        objHeader.LoadRecord()
        objHeader.Update()
        objReports = New CalnoRix.Reports.Reports
        ' The audit entry names the archive action together with the job number and message type.
        ' Traced: job "J1" gives "Save Document References : J1/TNPUPT".
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", String.Concat("Save Document References : ", strJobNumber, "/TNPUPT"))
        objReports = Nothing

        ' The returned message is the reloaded record with its dates and status updated, not the
        ' declaration's own TradeNetMessage.
        Return objResultTradeNetMessage
    End Function
#End Region

End Class
