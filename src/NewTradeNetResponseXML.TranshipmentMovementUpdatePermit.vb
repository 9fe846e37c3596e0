Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports TradEConnectDC
Imports System.Xml

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Reads a transhipment movement update response into objTranshipmentMovementUpdatePermit: the
    ''' cac:Update part into UpdateTranshipmentMovement, the tnp:Declaration sections into
    ''' TranshipmentMovement and cac:Permit into Permit. Saves the permit, marks the stored TNPUPT
    ''' message received ("R"), saves its header, writes an audit entry and returns the message.
    ''' </summary>
    Private Shared Function saveTranshipmentMovementUpdatePermit(ByRef objTranshipmentMovementUpdatePermit As TradEPermit.UC.TranshipmentMovementUpdatePermit, _
                                                   ByVal strUserID As String, _
                                                   ByVal strJobNumber As String, _
                                                   ByVal strCRNumber As String, _
                                                   ByVal strRecipientID As String, _
                                                   ByVal xmlBase2 As System.Xml.XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' intHBCountTS indexes the SC approval conditions read from cac:Permit. It is used both as
        ' the list position of the entry just added and, plus one, as that entry's sequence
        ' number. Both uses are right only while the count of SCApprovalConditions equals
        ' intHBCountTS just before each Add, so the list must be empty when the permit section
        ' starts. The counter is set back to 0 once the permit section has been read.
        Dim intHBCountTS As Integer = 0
        ' intHBCountR serves two unrelated lists: extension reasons inside cac:Amendment and CA
        ' approval conditions inside cac:Permit. Each of those sections resets it to 0 when it
        ' finishes. Because of this, whichever section is read second still starts at index 0, and
        ' the first CA condition lands at position 0 with sequence number 1.
        Dim intHBCountR As Integer = 0
        ' intHBCountCP counts amendment reasons only. It caps them at four, supplies their index
        ' and 1-based sequence number, and is cleared after each cac:Amendment.
        Dim intHBCountCP As Integer = 0
        ' i1 numbers the SC update entries of one amendment. It is cleared only after the whole
        ' cac:Amendment, not after each cac:SCUpdateInformation block. So two blocks holding two
        ' cbc:UpdateSummaryCode elements each yield sequence numbers 1, 2, 3 and 4, not 1, 2, 1,
        ' 2.
        Dim i1 As Integer = 0

        Dim dtTran As Date
        Dim form_Reports As CalnoRix.Reports.Reports

        Dim objOptHeaderR As TradEPermit.UC.Header
        Dim objParty As TradEPermit.UC.Party
        Dim objTradeNetMessage As TradEPermit.UC.TradeNetMessage
        ' strNodeName is reused at every nesting depth. Each loop overwrites it with its own
        ' node's name before its Select Case. After an inner loop has run, the value belongs to
        ' the last inner node, not the outer one. Code placed after an inner loop must read the
        ' node's Name again instead of trusting this variable.
        Dim strNodeName As String

        ' nList2, nList3 and nList4 hold the child lists of the nodes at the first three depths of
        ' the cac:Update and cac:Permit sections. The tnp:Declaration branch uses childNodes2 to
        ' childNodes6 for the same purpose.
        Dim nList2, nList3, nList4 As System.Xml.XmlNodeList
        Dim objSupportingDocRef As TradEPermit.UC.SupportingDocRef
        ' indexItem is the position of the current tnp:Item and caps items at 50. indexLicence
        ' caps licences and starts from 1, not 0. indexSupportingDocRef caps supporting document
        ' references at 10 and also supplies their 1-based sequence numbers.
        Dim indexItem, indexLicence, indexSupportingDocRef As Integer
        Dim childNodes2, childNodes3, childNodes4, childNodes5, childNodes6 As XmlNodeList
        ' subItemIndex is shared by four lists: header customs procedure codes, cargo transport
        ' equipment, transports, and the CASC products of one item. Each of these resets it to 0
        ' when its section or item ends. The next list therefore again finds the entry it has just
        ' added at the position named by the counter.
        Dim subItemIndex As Integer
        ' subElementIndex numbers header remarks within one cac:Remarks element and processing
        ' codes within one cac:CustomsProcedureCodeInformation element. It is reset after each of
        ' those elements so that numbering restarts at 1.
        Dim subElementIndex As Integer
        ' addCISCount positions the additional identifications inside one CASC product and caps
        ' them at 50. It is cleared after each product and after each item.
        Dim addCISCount As Integer
        ' descCount positions goods descriptions within one item. marksCount positions shipping
        ' marks within one item. Both are cleared when the item ends, so each item's descriptions
        ' and marks start again at index 0.
        Dim descCount As Integer
        Dim marksCount As Integer
        subItemIndex = 0
        indexItem = 0
        indexSupportingDocRef = 0
        addCISCount = 0
        descCount = 0
        marksCount = 0
        subElementIndex = 0
        ' indexLicence begins at 1, so the test "indexLicence < 5" at the licence branch admits
        ' the licences met while the counter is 1, 2, 3 and 4, which is at most four licences.
        indexLicence = 1

        ' Each node of xmlBase2 is dispatched on its qualified name. Only cac:Update,
        ' tnp:Declaration and cac:Permit are handled; other names are passed over without error.
        ' The object passed ByRef is filled in place, so the caller sees every value assigned here
        ' even if a later parse throws. No exception is caught anywhere in the method. A bad
        ' number or date therefore leaves it before the stored message is updated at the end.
        For Each xmlNode1 As System.Xml.XmlNode In xmlBase2

            ' The child list is taken before the name test and is used only by whichever section
            ' branch matches.
            nList2 = xmlNode1.ChildNodes

            ' Nodes whose Name is empty are skipped before the dispatch.
            If xmlNode1.Name.Length > 0 Then
                strNodeName = xmlNode1.Name
                ' Text nodes carry the name "#text" and are skipped here. Other non-element nodes,
                ' such as comments, carry names that match no Case below and are ignored the same
                ' way.
                If Not strNodeName = "#text" Then
                    Select Case strNodeName

                        Case "cac:Update"
                            ' A new Update object is created each time a cac:Update element is
                            ' met. A second cac:Update therefore discards everything read from the
                            ' first. If cac:Permit came earlier, it also loses the permit number
                            ' that the permit section copied into UpdatePermitNumber. The key
                            ' values and the False flag are passed straight to the constructor.
                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement = New TradEPermit.UC.Update(strJobNumber, strCRNumber, strUserID, False)
                            For Each xmlNode2 As System.Xml.XmlNode In nList2
                                nList3 = xmlNode2.ChildNodes

                                strNodeName = xmlNode2.Name
                                If Not strNodeName = "#text" Then
                                    Select Case strNodeName
                                        ' Scalar update fields are copied as trimmed strings with
                                        ' no check of their content or length.
                                        Case "cbc:UpdateIndicatorCode" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateIndicatorCode = xmlNode2.InnerText.Trim
                                        ' Convert.ToInt32 throws FormatException on empty or
                                        ' non-numeric text, such as "" or "1.0". It throws
                                        ' OverflowException beyond the Int32 range. Either
                                        ' exception ends the whole method here, because nothing
                                        ' catches it.
                                        Case "cbc:UpdateRequestNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdateRequestNumber = Convert.ToInt32(xmlNode2.InnerText.Trim)
                                        Case "cbc:UpdatePermitNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdatePermitNumber = xmlNode2.InnerText.Trim
                                        Case "cbc:CertificateNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.CertificateNumber = xmlNode2.InnerText.Trim
                                        Case "cbc:ReplacementPermitNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.ReplacementPermitNumber = xmlNode2.InnerText.Trim
                                        ' The Refund object is taken as it comes with the Update
                                        ' just created. This branch only stamps the job, CR and
                                        ' user keys on it before reading its children.
                                        Case "cac:Refund"
                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.JobNumber = strJobNumber
                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.CRNumber = strCRNumber
                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.UserID = strUserID

                                            For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                strNodeName = xmlNode3.Name
                                                If Not strNodeName = "#text" Then
                                                    Select Case strNodeName
                                                        ' The refund reference and reason code are plain
                                                        ' trimmed copies; a repeated element overwrites the
                                                        ' earlier value.
                                                        Case "cbc:RefundReferenceNumber" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.RefundReferenceNumber = xmlNode3.InnerText.Trim
                                                        Case "cbc:ReasonCode" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.ReasonCode = xmlNode3.InnerText.Trim

                                                        Case "cbc:Reason"
                                                            ' A reason is kept only when cbc:ReasonCode has
                                                            ' already been read with non-empty text.
                                                            ' cbc:ReasonCode must therefore come before
                                                            ' cbc:Reason in the document; any reason that
                                                            ' precedes its code is dropped.
                                                            If Not objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.ReasonCode = "" Then
                                                                ' Reasons fill the first of four slots whose length
                                                                ' is 0. A fifth reason finds no empty slot and is
                                                                ' dropped. A reason whose trimmed text is empty
                                                                ' leaves its slot empty, so the next reason reuses
                                                                ' it. For example, reasons "A", "" and "B" end as
                                                                ' Reason1 = "A" and Reason2 = "B".
                                                                If Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason1) = 0 Then
                                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason1 = xmlNode3.InnerText.Trim
                                                                ElseIf Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason2) = 0 Then
                                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason2 = xmlNode3.InnerText.Trim
                                                                ElseIf Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason3) = 0 Then
                                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason3 = xmlNode3.InnerText.Trim
                                                                ElseIf Len(objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason4) = 0 Then
                                                                    objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Refund.Reason4 = xmlNode3.InnerText.Trim
                                                                End If
                                                            End If

                                                    End Select
                                                End If
                                            Next

                                        ' Amendment data lives on the Amendment object of the
                                        ' current Update. Like Refund, it gets only the three key
                                        ' values here before its children are read.
                                        Case "cac:Amendment"

                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.JobNumber = strJobNumber
                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.CRNumber = strCRNumber
                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.UserID = strUserID

                                            For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                ' nList4 feeds the SC update information loop below.
                                                ' For other amendment children it is read but not
                                                ' used.
                                                nList4 = xmlNode3.ChildNodes

                                                strNodeName = xmlNode3.Name
                                                If Not strNodeName = "#text" Then
                                                    Select Case strNodeName
                                                        ' NumberOfAmendedFields is stored as sent and is not
                                                        ' compared with how many SC update entries are read.
                                                        ' Empty or non-numeric text throws as with any
                                                        ' Convert.ToInt32 call here.
                                                        Case "cbc:NumberOfAmendedFields" : objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.NumberOfAmendedFields = Convert.ToInt32(xmlNode3.InnerText.Trim)

                                                        Case "cac:SCUpdateInformation"
                                                            ' Only cbc:UpdateSummaryCode children produce
                                                            ' entries. Any other child, text nodes included,
                                                            ' matches no Case and is passed over, so no "#text"
                                                            ' test is needed in this loop.
                                                            For Each xmlNode4 As System.Xml.XmlNode In nList4
                                                                strNodeName = xmlNode4.Name
                                                                Select Case strNodeName
                                                                    Case "cbc:UpdateSummaryCode"

                                                                        ' The entry is appended and then reached as
                                                                        ' SCUpdateInformations(i1). This finds the new entry
                                                                        ' only while the list was empty when the amendment
                                                                        ' began, because i1 is advanced once per Add.
                                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations.Add(New TradEPermit.UC.UpdatePermitSCInformation)
                                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(i1).JobNumber = strJobNumber
                                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(i1).CRNumber = strCRNumber
                                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(i1).UserID = strUserID
                                                                        ' Sequence numbers are 1-based positions across the
                                                                        ' whole amendment: the first summary code gets 1,
                                                                        ' the second gets 2.
                                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(i1).SequenceNumber = i1 + 1
                                                                        objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(i1).UpdateSummaryCode1 = xmlNode4.InnerText.Trim

                                                                        ' The update type is read only when the first
                                                                        ' attribute of cbc:UpdateSummaryCode is named
                                                                        ' exactly "type". A type attribute in any other
                                                                        ' position, or with a prefix, is ignored and
                                                                        ' UpdateType keeps its prior value.
                                                                        If xmlNode4.Attributes.Count > 0 Then
                                                                            If xmlNode4.Attributes(0).Name = "type" Then
                                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.SCUpdateInformations(i1).UpdateType = xmlNode4.Attributes(0).Value.Trim
                                                                            End If
                                                                        End If

                                                                        i1 += 1

                                                                End Select
                                                            Next

                                                        Case "cbc:PermitValidityExtensionIndicator"
                                                            ' The text is upper-cased, so "y", "t" and "true" in
                                                            ' any case set the flag to True, and "n", "f" and
                                                            ' "false" set it to False. Any other text, including
                                                            ' empty text, leaves the property as it was and does
                                                            ' not throw.
                                                            If xmlNode3.InnerText.Trim.ToUpper = "Y" Or xmlNode3.InnerText.Trim.ToUpper = "T" Or xmlNode3.InnerText.Trim.ToUpper = "TRUE" Then
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.PermitValidityExtensionIndicator = True
                                                            ElseIf xmlNode3.InnerText.Trim.ToUpper = "N" Or xmlNode3.InnerText.Trim.ToUpper = "F" Or xmlNode3.InnerText.Trim.ToUpper = "FALSE" Then
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.PermitValidityExtensionIndicator = False
                                                            End If

                                                        Case "cbc:ExtensionReason"
                                                            ' At most four extension reasons are kept, and
                                                            ' further ones are dropped. They share the
                                                            ' AmendmentReasons type with amendment reasons, and
                                                            ' the qualifier "EXT" marks them apart from the
                                                            ' "AME" entries. Their index and sequence come from
                                                            ' intHBCountR, which the permit section later
                                                            ' reuses.
                                                            If intHBCountR < 4 Then
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intHBCountR).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intHBCountR).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intHBCountR).UserID = strUserID
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intHBCountR).SequenceNumber = intHBCountR + 1
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intHBCountR).Qualifier = "EXT"
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.ExtensionReasonsS(intHBCountR).Reason = xmlNode3.InnerText.Trim
                                                                intHBCountR += 1
                                                            End If

                                                        Case "cbc:AmendmentReason"
                                                            ' Amendment reasons follow the same four-entry cap
                                                            ' and 1-based numbering as extension reasons, but
                                                            ' with their own counter and the qualifier "AME".
                                                            If intHBCountCP < 4 Then
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intHBCountCP).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intHBCountCP).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intHBCountCP).UserID = strUserID
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intHBCountCP).SequenceNumber = intHBCountCP + 1
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intHBCountCP).Qualifier = "AME"
                                                                objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.Amendment.AmendmentReasonsS(intHBCountCP).Reason = xmlNode3.InnerText.Trim
                                                                intHBCountCP += 1
                                                            End If

                                                    End Select
                                                End If
                                            Next
                                            ' All three amendment counters are cleared after the
                                            ' amendment. A cac:Permit read later then starts its
                                            ' CA approval conditions at index 0. A second
                                            ' cac:Amendment would also start its lists from
                                            ' position 0 again.
                                            intHBCountR = 0
                                            intHBCountCP = 0
                                            i1 = 0

                                    End Select
                                End If
                            Next

                        ' A tnp:Declaration is read section by section. The Header, Cargo,
                        ' Transport, Party, Licence, SupportingDocumentReference, Item and Summary
                        ' children each fill their part of TranshipmentMovement. Sections may come
                        ' in any order, because every counter that a section shares is reset when
                        ' that section ends.
                        Case "tnp:Declaration"
                            For Each node2 As XmlNode In nList2
                                childNodes2 = node2.ChildNodes

                                Select Case node2.Name
                                    ' Text nodes between sections select this empty Case and are
                                    ' skipped.
                                    Case ("#text")

                                    Case "tnp:Header"
                                        For Each node3 As XmlNode In childNodes2
                                            childNodes3 = node3.ChildNodes
                                            ' DeclarantID is set to the recipient ID for every
                                            ' child of tnp:Header, text nodes included, so it is
                                            ' in place before any header element is handled.
                                            ' Whatever the document holds, the header's declarant
                                            ' ends as strRecipientID.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarantID = strRecipientID
                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cbc:MessageReference"
                                                    ' The message reference is copied as trimmed text.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.MessageReference = node3.InnerText.Trim
                                                Case "cac:UniqueReferenceNumber"
                                                    ' The parts of the unique reference number are
                                                    ' stored as strings. UCRDate is kept as text and is
                                                    ' not parsed into a date here.
                                                    For Each node4 As XmlNode In childNodes3
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:ID"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.UCRID = node4.InnerText.Trim
                                                            Case "cbc:Date"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.UCRDate = node4.InnerText.Trim
                                                            Case "cbc:SequenceNumeric"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.UCRSequence = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                                Case "cbc:IssuingAuthorityID"
                                                    ' IssuingAuthorityID is taken only when DeclarantID
                                                    ' is empty. Because DeclarantID has just been set
                                                    ' from strRecipientID, this holds only when the
                                                    ' recipient ID passed in is empty.
                                                    If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarantID) <= 0 Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.IssuingAuthorityID = node3.InnerText.Trim
                                                    End If
                                                Case "cbc:CommonAccessReference"
                                                    ' The common access reference is written both to the
                                                    ' nested TradeNetMessage's MessageType and to the
                                                    ' header's MessageType, so the two always agree
                                                    ' after parsing.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.MessageType = node3.InnerText.Trim
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.MessageType = node3.InnerText.Trim
                                                Case "cbc:DeclarationType"
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarationType = node3.InnerText.Trim
                                                Case "cbc:ApplicationType"
                                                    ' ApplicationType is stored only while
                                                    ' DeclarationType is still empty, so element order
                                                    ' decides the outcome. If cbc:DeclarationType with
                                                    ' text came first, cbc:ApplicationType is ignored.
                                                    ' If it comes after, both are kept.
                                                    If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarationType) <= 0 Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.ApplicationType = node3.InnerText.Trim
                                                    End If
                                                Case "cbc:DeclarationIndicator"
                                                    ' Convert.ToBoolean accepts only "true" or "false",
                                                    ' in any case. Text such as "1", "Y" or an empty
                                                    ' element throws FormatException and ends the
                                                    ' method.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.DeclarationIndicator = Convert.ToBoolean(node3.InnerText.Trim)
                                                Case "cbc:PreviousPermitNumber"
                                                    ' The previous permit number is copied as trimmed
                                                    ' text.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.PreviousPermitNumber = node3.InnerText.Trim
                                                Case "cac:Remarks"
                                                    For Each node4 As XmlNode In childNodes3
                                                        Select Case node4.Name
                                                            Case "cbc:FreeText"
                                                                ' Each cbc:FreeText appends a HeaderRemarks. The new
                                                                ' entry is reached as the list's last element, so
                                                                ' this works whatever the list already held. Its
                                                                ' sequence number comes from subElementIndex, which
                                                                ' restarts at 1 for each cac:Remarks element.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks())
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).UserID = strUserID
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).Remarks = node4.InnerText.Trim
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderRemarks.Count - 1).SequenceNumber = subElementIndex + 1
                                                                subElementIndex = subElementIndex + 1
                                                        End Select
                                                    Next
                                                    ' The remark counter is cleared so that a later
                                                    ' cac:CustomsProcedureCodeInformation numbers its
                                                    ' processing codes from 1.
                                                    subElementIndex = 0
                                                ' Only an element named exactly
                                                ' "AdditionalRecipientID", with no prefix, matches.
                                                ' Values fill the first empty slot of three. A
                                                ' fourth value is dropped, and one whose trimmed
                                                ' text is empty leaves the slot open for the next.
                                                Case "AdditionalRecipientID"
                                                    If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID1) <= 0 Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID1 = node3.InnerText.Trim
                                                    ElseIf Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID2) <= 0 Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID2 = node3.InnerText.Trim
                                                    ElseIf Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID3) <= 0 Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.AdditionalRecipientID3 = node3.InnerText.Trim
                                                    End If
                                                Case "cbc:BankerGuaranteeCode"
                                                    ' The banker guarantee code is a plain trimmed copy.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.BankerGuaranteeCode = node3.InnerText.Trim
                                                Case "cac:CustomsProcedureCodeInformation"
                                                    ' A procedure code entry is appended before any
                                                    ' child is read, so an element with no children
                                                    ' still adds an entry. It is then reached as
                                                    ' position subItemIndex. That holds while the list
                                                    ' was empty when the header began and each earlier
                                                    ' block advanced the counter.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode())
                                                    For Each node4 As XmlNode In childNodes3
                                                        Select Case node4.Name
                                                            Case ("#text")

                                                            Case Else
                                                                ' Keys and the 1-based sequence are stamped again
                                                                ' for every non-text child, with the same values
                                                                ' each time. An element with only text children
                                                                ' leaves its entry without them.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).JobNumber = strJobNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).CRNumber = strCRNumber
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).UserID = strUserID
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).SequenceNumber = (subItemIndex + 1)
                                                                Select Case node4.Name
                                                                    Case "cbc:CustomsProcedureCode"
                                                                        ' The procedure code itself is a plain trimmed copy
                                                                        ' onto the current entry.
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).CustomsProcedureCode = node4.InnerText.Trim
                                                                    Case "cac:CPCProcessingCode"
                                                                        ' Each cac:CPCProcessingCode appends a processing
                                                                        ' code under the current procedure code.
                                                                        ' SequenceNumber copies the parent's sequence, and
                                                                        ' AdditionalSequenceNumber is its 1-based position
                                                                        ' inside the parent. For example, the third
                                                                        ' processing code of the second procedure code block
                                                                        ' gets SequenceNumber 2 and AdditionalSequenceNumber
                                                                        ' 3.
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode())
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).JobNumber = strJobNumber
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).CRNumber = strCRNumber
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).UserID = strUserID
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).SequenceNumber = objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).SequenceNumber
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).AdditionalSequenceNumber = (subElementIndex + 1)
                                                                        For Each node5 As XmlNode In node4.ChildNodes
                                                                            Select Case node5.Name
                                                                                Case "#text"

                                                                                Case "cbc:ProcessingCodeOne"
                                                                                    ' The three processing codes are plain trimmed
                                                                                    ' copies, and a repeated element overwrites its
                                                                                    ' earlier value.
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).ProcessingCodeOne = node5.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeTwo"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).ProcessingCodeTwo = node5.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeThree"
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).ProcessingCodeThree = node5.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                        ' Advancing after the child loop makes the next
                                                                        ' cac:CPCProcessingCode in the same block land at
                                                                        ' the next position.
                                                                        subElementIndex = subElementIndex + 1
                                                                End Select
                                                        End Select
                                                    Next
                                                    ' The procedure code counter moves on and the
                                                    ' processing code counter restarts, so each
                                                    ' procedure code block numbers its processing codes
                                                    ' from 1.
                                                    subItemIndex = subItemIndex + 1
                                                    subElementIndex = 0
                                                Case "cbc:SubmissionDatetime"
                                                    ' The text is read as a 14-character yyyyMMddHHmmss
                                                    ' value at fixed offsets. Fewer than 14 characters
                                                    ' makes Substring throw ArgumentOutOfRangeException.
                                                    ' A field out of range, such as month 13 or hour 24,
                                                    ' makes the DateTime constructor throw. Characters
                                                    ' after the fourteenth are ignored, and
                                                    ' DateTimeKind.Local only labels the value as local
                                                    ' time without converting it.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(node3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)

                                            End Select
                                        Next
                                        ' Both header counters are cleared so that Cargo's
                                        ' transport equipment and any later header start from 0.
                                        subItemIndex = 0
                                        subElementIndex = 0
                                    Case "tnp:Cargo"
                                        For Each node3 As XmlNode In childNodes2
                                            childNodes3 = node3.ChildNodes

                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cbc:CargoPackingType"
                                                    ' The cargo packing type is stored as trimmed text
                                                    ' without validation.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.CargoPackingType = node3.InnerText.Trim
                                                Case "cac:ReleaseLocation"
                                                    ' Of the release location, only the code and name
                                                    ' are kept. The name goes into
                                                    ' ReleaseLocationNameAddress, and other children are
                                                    ' ignored.
                                                    For Each node4 As XmlNode In childNodes3
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:LocationCode"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReleaseLocationCode = node4.InnerText.Trim
                                                            Case "cbc:LocationName"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReleaseLocationNameAddress = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                                Case "cac:ReceiptLocation"
                                                    ' The receipt location is mapped the same way as the
                                                    ' release location into its own pair of fields.
                                                    For Each node4 As XmlNode In childNodes3
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:LocationCode"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReceiptLocationCode = node4.InnerText.Trim
                                                            Case "cbc:LocationName"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.ReceiptLocationNameAddress = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                                Case "cac:StorageLocation"
                                                    ' For the storage location only the code is read; a
                                                    ' location name, if sent, is ignored.
                                                    For Each node4 As XmlNode In childNodes3
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:LocationCode"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.StorageLocationCode = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                                Case "cac:TransportEquipment"
                                                    ' At most 99 transport equipment entries are kept. A
                                                    ' 100th cac:TransportEquipment is skipped whole,
                                                    ' children included, while subItemIndex stays at 99
                                                    ' until the cargo section ends.
                                                    If subItemIndex < 99 Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment())
                                                        ' The new equipment entry is reached as position
                                                        ' subItemIndex, which matches only because the
                                                        ' counter was reset to 0 after the header and is
                                                        ' advanced once per Add.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).JobNumber = strJobNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).CRNumber = strCRNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).UserID = strUserID

                                                        For Each node4 As XmlNode In childNodes3
                                                            childNodes4 = node4.ChildNodes

                                                            Select Case node4.Name
                                                                Case "#text"

                                                                Case "cbc:SequenceNumeric"
                                                                    ' The equipment's sequence number comes from the
                                                                    ' document, not from its position. If
                                                                    ' cbc:SequenceNumeric is missing, it keeps whatever
                                                                    ' the new object held, and non-numeric text throws.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SequenceNumber = Convert.ToInt32(node4.InnerText.Trim)
                                                                Case "cbc:EquipmentID"
                                                                    ' The equipment identifier is copied as trimmed
                                                                    ' text.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).EquipmentID = node4.InnerText.Trim
                                                                Case "cbc:SizeTypeCode"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeTypeCode = String.Empty
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeCode = String.Empty
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).TypeCode = String.Empty

                                                                    ' The size-type code is split by position. The first
                                                                    ' three characters become TypeCode, and characters 4
                                                                    ' to 8 become SizeCode. For example, "ABCDE" gives
                                                                    ' TypeCode "ABC", SizeCode "DE" and SizeTypeCode
                                                                    ' "ABCDE". Mid returns what is there, so "AB" gives
                                                                    ' TypeCode "AB" and an empty SizeCode without
                                                                    ' throwing.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).TypeCode = Mid(node4.InnerText.Trim, 1, 3)
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeCode = Mid(node4.InnerText.Trim, 4, 5)
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeTypeCode = node4.InnerText.Trim
                                                                Case "cbc:EquipmentWeightMeasureNumeric"
                                                                    ' The weight goes through Convert.ToInt32, so
                                                                    ' decimal text such as "12.5" throws FormatException
                                                                    ' instead of being rounded.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).EquipmentWeightMeasureNumeric = Convert.ToInt32(node4.InnerText.Trim)
                                                                Case "cac:TransportEquipmentSeal"
                                                                    ' Only the seal ID is read from each seal. When an
                                                                    ' equipment has several seals, each one overwrites
                                                                    ' TransportEquipmentSealID and the last one is kept.
                                                                    For Each node5 As XmlNode In childNodes4
                                                                        Select Case node5.Name
                                                                            Case "#text"

                                                                            Case "cbc:SealID"
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).TransportEquipmentSealID = node5.InnerText.Trim
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next

                                                        ' The counter advances only for equipment actually
                                                        ' added, keeping it equal to the list's count.
                                                        subItemIndex = subItemIndex + 1
                                                    End If

                                                Case "cbc:RemovalStartDate"
                                                    ' Only the first eight characters are used, as
                                                    ' yyyyMMdd; anything after them is ignored. Fewer
                                                    ' than eight characters, or an invalid month or day,
                                                    ' throws.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Cargo.RemovalStartDate = New Date(Convert.ToInt32(node3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(6, 2)))
                                            End Select
                                        Next
                                        ' The counter is cleared after the cargo section so the
                                        ' transport section addresses its first entry at 0.
                                        subItemIndex = 0
                                    Case "tnp:Transport"
                                        For Each node3 As XmlNode In childNodes2
                                            childNodes3 = node3.ChildNodes

                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cac:InwardTransport"
                                                    ' Each cac:InwardTransport appends a Transport
                                                    ' marked with the two-letter direction "IN". The
                                                    ' entry is reached as position subItemIndex, which
                                                    ' matches only while the transport list started
                                                    ' empty and every entry before it advanced the
                                                    ' counter.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).JobNumber = strJobNumber
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).CRNumber = strCRNumber
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).UserID = strUserID
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).Direction = "IN"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:TransportMeans"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "cac:TransportMode"
                                                                            For Each node6 As XmlNode In childNodes5
                                                                                childNodes6 = node6.ChildNodes

                                                                                Select Case node6.Name
                                                                                    Case "#text"

                                                                                    Case "cbc:ModeCode"
                                                                                        ' The names change on the way in. cbc:ModeCode
                                                                                        ' becomes TransportModeCode,
                                                                                        ' cbc:ConveyanceReferenceNumber becomes TransportID,
                                                                                        ' and cbc:TransportIdentifier becomes VesselName.
                                                                                        ' Anyone searching by XML element name should look
                                                                                        ' for these property names.
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TransportModeCode = node6.InnerText.Trim
                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TransportID = node6.InnerText.Trim
                                                                                    Case "cbc:TransportIdentifier"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).VesselName = node6.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        Case "cbc:MAWBOUCROBLNumber"
                                                                            ' The master bill number sits inside
                                                                            ' cac:TransportMeans, beside cac:TransportMode, not
                                                                            ' inside it.
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).MAWBOUCROBLNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cbc:ArrivalDate"
                                                                ' The arrival date uses the same eight-character
                                                                ' yyyyMMdd reading as the removal start date, and it
                                                                ' throws on short or invalid text.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).ArrivalDate = New Date(Convert.ToInt32(node4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node4.InnerText.Trim().Substring(6, 2)))

                                                            Case "cbc:LoadingPort"
                                                                ' The loading port is stored as trimmed text.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).LoadingPort = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                                    ' The inward transport counter advances after its
                                                    ' entry is filled.
                                                    subItemIndex = subItemIndex + 1

                                                Case "cac:OutwardTransport"
                                                    ' Each cac:OutwardTransport appends a Transport
                                                    ' marked "OU" and reaches it as position
                                                    ' subItemIndex.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).JobNumber = strJobNumber
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).CRNumber = strCRNumber
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).UserID = strUserID
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).Direction = "OU"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:TransportMeans"
                                                                ' The outward transport means are mapped to the same
                                                                ' TransportModeCode, TransportID, VesselName and
                                                                ' MAWBOUCROBLNumber fields as the inward ones.
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes
                                                                    Select Case node5.Name
                                                                        Case "cac:TransportMode"
                                                                            For Each node6 As XmlNode In childNodes5
                                                                                childNodes6 = node6.ChildNodes

                                                                                Select Case node6.Name
                                                                                    Case "#text"

                                                                                    Case "cbc:ModeCode"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TransportModeCode = node6.InnerText.Trim
                                                                                    Case "cbc:ConveyanceReferenceNumber"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TransportID = node6.InnerText.Trim
                                                                                    Case "cbc:TransportIdentifier"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).VesselName = node6.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        Case "cbc:MAWBOUCROBLNumber"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).MAWBOUCROBLNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:AdditionalVesselInformation"
                                                                ' Additional vessel information is read only under
                                                                ' cac:OutwardTransport; the inward branch has no
                                                                ' Case for it.
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes
                                                                    Select Case node5.Name
                                                                        Case "cbc:VesselType"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).VesselType = node5.InnerText.Trim
                                                                        Case "cbc:NetRegisterTonnage"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).NetRegisterTonnage = Convert.ToDouble(node5.InnerText.Trim)
                                                                        Case "cbc:VesselNationality"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).VesselNationality = node5.InnerText.Trim
                                                                        Case "cac:TowingVessel"
                                                                            For Each node6 As XmlNode In childNodes5
                                                                                Select Case node6.Name
                                                                                    Case "cbc:ModeCode"
                                                                                        ' The towing vessel's cbc:ModeCode writes the same
                                                                                        ' TransportModeCode field as cac:TransportMode.
                                                                                        ' Whichever of the two comes later in the document
                                                                                        ' decides the stored value.
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TransportModeCode = node6.InnerText.Trim
                                                                                    Case "cbc:VesselID"
                                                                                        ' The towing vessel's ID and name have fields of
                                                                                        ' their own and do not touch VesselName.
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TowingVesselID = node6.InnerText.Trim
                                                                                    Case "cbc:VesselName"
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).TowingVesselName = node6.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        Case "cbc:LoadingNextPort"
                                                                            ' The next and final loading ports are copied as
                                                                            ' trimmed text.
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).LoadingNextPort = node5.InnerText.Trim
                                                                        Case "cbc:LoadingFinalPort"
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).LoadingFinalPort = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cbc:DepartureDate"
                                                                ' The departure date uses the same eight-character
                                                                ' yyyyMMdd reading and raises the same exceptions as
                                                                ' the arrival date.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).DepartureDate = New Date(Convert.ToInt32(node4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node4.InnerText.Trim().Substring(6, 2)))
                                                            Case "cbc:DischargePort"
                                                                ' The discharge port and final destination country
                                                                ' are plain trimmed copies onto the current
                                                                ' transport entry.
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).DischargePort = node4.InnerText.Trim
                                                            Case "cbc:FinalDestinationCountry"
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Transports(subItemIndex).FinalDestinationCountry = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' The counter is cleared after the transport section so
                                        ' that item CASC products start from 0.
                                        subItemIndex = 0
                                    ' Each party role element builds one Party, fills it from its
                                    ' children and appends it to Parties. Every Party is keyed by
                                    ' the job number, CR number and user ID concatenated with a
                                    ' two-letter role code. A role that appears twice yields two
                                    ' entries with the same key string.
                                    Case "tnp:Party"
                                        For Each node3 As XmlNode In childNodes2
                                            childNodes3 = node3.ChildNodes

                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cac:DeclarantParty"
                                                    ' The key is a plain concatenation with no
                                                    ' separator. For example, job "J1", CR "C2" and user
                                                    ' "U3" give "J1C2U3DT" for the declarant.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "DT")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "DT"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            ' The declarant's personal details are read from
                                                            ' cac:PersonInformation, where cbc:CodeValue goes to
                                                            ' ICNumber.
                                                            Case "cac:PersonInformation"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:CodeValue"
                                                                            objParty.ICNumber = node5.InnerText.Trim
                                                                        Case "cbc:Name"
                                                                            ' Name1 takes the first name with non-empty trimmed
                                                                            ' text. Empty names are passed over, and any name
                                                                            ' after the first non-empty one is ignored.
                                                                            If Len(objParty.Name1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim()) > 0 Then
                                                                                    objParty.Name1 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                            Case "cbc:Telephone"
                                                                ' The declarant's telephone is read directly under
                                                                ' the party, not under cac:PersonInformation.
                                                                objParty.TelephoneNumber = node4.InnerText.Trim
                                                        End Select
                                                    Next
                                                    ' The party is appended only after all of its
                                                    ' children have been read, so an exception while
                                                    ' reading them leaves it out of Parties.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)

                                                Case "cac:DeclaringAgentParty"
                                                    ' The declaring agent is keyed with role code "AE"
                                                    ' and reads identification and name.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "AE")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "AE"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            ' The party ID goes into PartyCRNumber; if several
                                                            ' cbc:ID elements appear, the last one wins.
                                                            Case "cac:PartyIdentification"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            ' The first cbc:Name fills PartyName1, cut to 50
                                                                            ' characters by Mid, so a 70-character name keeps
                                                                            ' characters 1 to 50. A second cbc:Name goes to
                                                                            ' PartyName2, and further names are ignored because
                                                                            ' both slots are then filled.
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)

                                                Case "cac:FreightForwarderParty"
                                                    ' The freight forwarder is keyed with role code "FW"
                                                    ' and read exactly like the declaring agent.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "FW")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "FW"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyIdentification"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes
                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)

                                                Case "cac:InwardCarrierAgentParty"
                                                    ' The inward carrier agent is keyed with role code
                                                    ' "CG" and uses the same identification and
                                                    ' 50-character name rules.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "CG")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "CG"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyIdentification"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)

                                                Case "cac:ImporterParty"
                                                    ' The importer is keyed with role code "IM". Unlike
                                                    ' the other roles, its name is cut at 35 characters.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "IM")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "IM"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyIdentification"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                ' Importer names are limited to 35 characters, so a
                                                                                ' 40-character first name keeps characters 1 to 35
                                                                                ' in PartyName1.
                                                                                If Len(node5.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 35)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 35 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 36, 35)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)

                                                Case "cac:OutwardCarrierAgentParty"
                                                    ' The outward carrier agent is keyed with role code
                                                    ' "CA" and uses the 50-character name rule.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "CA")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "CA"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyIdentification"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes
                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)

                                                Case "cac:ExporterParty"
                                                    ' The exporter is keyed with role code "EX". Its
                                                    ' identification and name are nested one level
                                                    ' deeper, inside cac:PartyDetail, and it also
                                                    ' carries an address.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "EX")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "EX"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyDetail"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cac:PartyIdentification"
                                                                            For Each node6 As XmlNode In childNodes5
                                                                                Select Case node6.Name
                                                                                    Case "#text"

                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                                End Select
                                                                            Next
                                                                        Case "cac:PartyName"
                                                                            For Each node6 As XmlNode In childNodes5
                                                                                Select Case node6.Name
                                                                                    Case "#text"

                                                                                    Case "cbc:Name"
                                                                                        ' The exporter's names follow the same two-slot,
                                                                                        ' 50-character rule, read from the nested
                                                                                        ' cac:PartyName.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(node6.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(node6.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = node6.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(node6.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(node6.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = node6.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            Next
                                                                    End Select
                                                                Next
                                                            Case "cac:AddressLine"
                                                                ' Address lines fill PartyAddress1 and then
                                                                ' PartyAddress2, and a third cbc:Line is dropped.
                                                                ' City, subdivision code, subdivision name, postal
                                                                ' zone and country code are single fields, so a
                                                                ' repeated element overwrites the earlier one.
                                                                For Each node5 As XmlNode In childNodes4
                                                                    Select Case node5.Name
                                                                        Case "cbc:Line"
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = node5.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = node5.InnerText.Trim
                                                                            End If
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = node5.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = node5.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = node5.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = node5.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                Case "cac:ConsigneeParty"
                                                    ' The consignee is keyed with role code "CN". It
                                                    ' reads a name and an address but has no Case for
                                                    ' cac:PartyIdentification, so a party ID sent for it
                                                    ' is not kept.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "CN")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "CN"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            ' The consignee's names use the same two-slot,
                                                                            ' 50-character rule as the other roles.
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                            Case "cac:AddressLine"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    Select Case node5.Name
                                                                        Case "cbc:Line"
                                                                            ' The consignee's address follows the same two-line
                                                                            ' limit and single-field overwrite rules as the
                                                                            ' exporter's.
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = node5.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = node5.InnerText.Trim
                                                                            End If
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = node5.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = node5.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = node5.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = node5.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                Case "cac:EndUserParty"
                                                    ' The end user is keyed with role code "UC" and,
                                                    ' like the consignee, reads only a name and an
                                                    ' address.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "UC")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "UC"
                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes
                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                            Case "cac:AddressLine"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    Select Case node5.Name
                                                                        Case "cbc:Line"
                                                                            ' The end user's address lines fill the same two
                                                                            ' slots, and later lines are dropped.
                                                                            If Len(objParty.PartyAddress1) <= 0 Then
                                                                                objParty.PartyAddress1 = node5.InnerText.Trim
                                                                            ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                objParty.PartyAddress2 = node5.InnerText.Trim
                                                                            End If
                                                                        Case "cbc:CityName"
                                                                            objParty.CityName = node5.InnerText.Trim
                                                                        Case "cbc:CountrySubentityCode"
                                                                            objParty.CountrySubentityCode = node5.InnerText.Trim
                                                                        Case "cbc:CountrySubentity"
                                                                            objParty.CountrySubentity = node5.InnerText.Trim
                                                                        Case "cbc:PostalZone"
                                                                            objParty.PostalZone = node5.InnerText.Trim
                                                                        Case "cbc:CountryCode"
                                                                            objParty.CountryCode = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                                Case "cac:HandlingAgentParty"
                                                    ' The handling agent is keyed with role code "AH"
                                                    ' and reads identification and name like the
                                                    ' declaring agent.
                                                    objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "AH")
                                                    objParty.JobNumber = strJobNumber
                                                    objParty.CRNumber = strCRNumber
                                                    objParty.UserID = strUserID
                                                    objParty.Type = "AH"

                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cac:PartyIdentification"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "cbc:ID"
                                                                            objParty.PartyCRNumber = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                            Case "cac:PartyName"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes
                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Name"
                                                                            ' The handling agent's names use the two-slot,
                                                                            ' 50-character rule.
                                                                            If Len(objParty.PartyName1) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                                Else
                                                                                    objParty.PartyName1 = node5.InnerText.Trim
                                                                                End If
                                                                            ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                If Len(node5.InnerText.Trim) > 50 Then
                                                                                    objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                                Else
                                                                                    objParty.PartyName2 = node5.InnerText.Trim
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Parties.Add(objParty)
                                            End Select
                                        Next
                                    Case "cac:Licence"
                                        ' At most four licences are kept, because the counter
                                        ' starts at 1. The counter advances for every cac:Licence,
                                        ' kept or not, so later licences stay rejected.
                                        If indexLicence < 5 Then
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Add(New TradEPermit.UC.Licence())
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).JobNumber = strJobNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).CRNumber = strCRNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).UserID = strUserID
                                            ' IDNumber takes the InnerText of the whole
                                            ' cac:Licence element. That is the text of all its
                                            ' descendants run together, trimmed at the ends, so a
                                            ' licence with several child elements stores their
                                            ' texts joined with no separator.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).IDNumber = node2.InnerText.Trim
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Licences.Count - 1).SequenceNumber = indexLicence + 1
                                        End If
                                        indexLicence = indexLicence + 1
                                    Case "cac:SupportingDocumentReference"
                                        ' At most ten supporting document references are kept, and
                                        ' the eleventh and later ones are skipped. Unlike most
                                        ' lists here, each reference is built on its own and
                                        ' appended only after its children are read.
                                        If indexSupportingDocRef < 10 Then
                                            objSupportingDocRef = New TradEPermit.UC.SupportingDocRef()
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            objSupportingDocRef.SequenceNumber = indexSupportingDocRef + 1

                                            For Each node3 As XmlNode In childNodes2
                                                Select Case node3.Name
                                                    Case "#text"

                                                    Case "cbc:DocumentID"
                                                        ' Only the document ID and file name are read, and a
                                                        ' repeated element overwrites the earlier value.
                                                        objSupportingDocRef.DocumentID = node3.InnerText.Trim
                                                    Case "cbc:Filename"
                                                        objSupportingDocRef.FileName = node3.InnerText.Trim
                                                End Select
                                            Next

                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.SupportingDocRefs.Add(objSupportingDocRef)
                                            indexSupportingDocRef += 1
                                        End If
                                    Case "tnp:Item"
                                        ' At most 50 items are kept. A 51st tnp:Item is skipped
                                        ' whole, and indexItem stays at 50 for the rest of the
                                        ' declaration.
                                        If indexItem < 50 Then
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items.Add(New TradEPermit.UC.Item())
                                            ' The new item is reached as position indexItem, which
                                            ' matches because indexItem is advanced once per Add
                                            ' and cleared only after the declaration.
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).JobNumber = strJobNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).CRNumber = strCRNumber
                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).UserID = strUserID

                                            For Each node3 As XmlNode In childNodes2
                                                childNodes3 = node3.ChildNodes
                                                Select Case node3.Name
                                                    Case "#text"

                                                    Case "cbc:ItemSequenceNumeric"
                                                        ' The item's sequence number comes from the
                                                        ' document. Non-numeric text throws, and the
                                                        ' positional ItemNumber used by the child lists
                                                        ' below is computed separately.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).SequenceNumber = Convert.ToInt32(node3.InnerText.Trim)
                                                    Case "cbc:ItemHarmonizedSystemCode"
                                                        ' The HS code is stored as trimmed text without a
                                                        ' length check.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).HSCode = node3.InnerText.Trim
                                                    Case "cbc:GoodsDescription"
                                                        ' Each cbc:GoodsDescription appends its own
                                                        ' ItemDescription of type "GDS", reached at position
                                                        ' descCount. Its ItemNumber is the item's 1-based
                                                        ' position, not cbc:ItemSequenceNumeric.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription())
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).DescriptionType = "GDS"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).JobNumber = strJobNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).CRNumber = strCRNumber
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).UserID = strUserID
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).ItemNumber = indexItem + 1
                                                        ' The description is cut into 50-character pieces
                                                        ' across Description1 to Description11, covering up
                                                        ' to 550 characters; the rest is dropped. For a
                                                        ' 120-character text, Description1 gets characters 1
                                                        ' to 50, Description2 gets 51 to 100, and
                                                        ' Description3 gets 101 to 120. Description4 and
                                                        ' later stay empty because 120 is not greater than
                                                        ' 151.
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description1) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 50 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description1 = Mid(node3.InnerText.Trim, 1, 50)
                                                            Else
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description1 = node3.InnerText.Trim
                                                            End If
                                                        End If
                                                        ' Each further piece is written only when the text
                                                        ' is longer than its threshold. Description2 needs
                                                        ' more than 51 characters and starts at character
                                                        ' 51; each later piece starts 50 characters further
                                                        ' on.
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description2) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 51 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description2 = Mid(node3.InnerText.Trim, 51, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description3) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 101 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description3 = Mid(node3.InnerText.Trim, 101, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description4) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 151 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description4 = Mid(node3.InnerText.Trim, 151, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description5) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 201 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description5 = Mid(node3.InnerText.Trim, 201, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description6) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 251 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description6 = Mid(node3.InnerText.Trim, 251, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description7) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 301 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description7 = Mid(node3.InnerText.Trim, 301, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description8) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 351 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description8 = Mid(node3.InnerText.Trim, 351, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description9) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 401 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description9 = Mid(node3.InnerText.Trim, 401, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description10) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 451 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description10 = Mid(node3.InnerText.Trim, 451, 50)
                                                            End If
                                                        End If
                                                        If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description11) <= 0 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                            If Len(node3.InnerText.Trim) > 501 Then
                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description11 = Mid(node3.InnerText.Trim, 501, 50)
                                                            End If
                                                        End If
                                                        ' The description counter advances so the next
                                                        ' cbc:GoodsDescription of the same item lands at the
                                                        ' next position.
                                                        descCount = descCount + 1
                                                    Case "cac:ItemQuantity"
                                                        For Each node4 As XmlNode In childNodes3
                                                            childNodes4 = node4.ChildNodes

                                                            Select Case node4.Name
                                                                Case "#text"

                                                                Case "cbc:HarmonizedSystemQuantity"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cbc:TotalDutiableQuantity"
                                                                    ' The total dutiable quantity and its unit follow
                                                                    ' the same parse and first-attribute rule.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).TotalDutiableQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).TotalDutiableUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cbc:DutiableQuantity"
                                                                    ' The dutiable quantity and its unit follow the same
                                                                    ' parse and first-attribute rule.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).DutiableQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).DutiableUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cbc:AlcoholPercent"
                                                                    ' The alcohol percentage has no unit attribute and
                                                                    ' is parsed as a Double.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).AlcoholPercentQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                            End Select
                                                        Next
                                                    Case "cbc:OriginCountry"
                                                        ' The origin country is stored as trimmed text.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).CountryOrigin = node3.InnerText.Trim

                                                    Case "cac:TransactionValue"
                                                        For Each node4 As XmlNode In childNodes3
                                                            childNodes4 = node4.ChildNodes

                                                            Select Case node4.Name
                                                                Case "cbc:ItemCIFFOBValue"
                                                                    ' The CIF/FOB value and last selling price are
                                                                    ' parsed as Doubles under the current culture, and
                                                                    ' empty text throws.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).CIFFOBAmount = Convert.ToDouble(node4.InnerText.Trim)
                                                                Case "cbc:LastSellingPriceValue"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).LastSellingPriceAmount = Convert.ToDouble(node4.InnerText.Trim)
                                                                Case "cac:UnitPriceValue"
                                                                    ' Enumerating node4 itself walks its child nodes,
                                                                    ' the same as node4.ChildNodes would.
                                                                    For Each node5 As XmlNode In node4
                                                                        childNodes5 = node5.ChildNodes

                                                                        Select Case node5.Name
                                                                            Case "#text"

                                                                            Case "cbc:Amount"
                                                                                ' The unit price amount is parsed as a Double. The
                                                                                ' currency is taken only when the first attribute is
                                                                                ' named "currencyID".
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).UnitPriceAmount = Convert.ToDouble(node5.InnerText.Trim)
                                                                                If node5.Attributes.Item(0).Name = "currencyID" Then
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).UnitPriceCurrencyCode = node5.Attributes.Item(0).Value
                                                                                End If
                                                                            Case "cbc:ExchangeRate"
                                                                                ' The exchange rate is parsed with the same
                                                                                ' culture-dependent Double conversion.
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).UnitPriceExchangeRate = Convert.ToDouble(node5.InnerText.Trim)
                                                                        End Select
                                                                    Next
                                                                Case "cac:OptionalItemCharge"
                                                                    For Each node5 As XmlNode In childNodes4
                                                                        childNodes5 = node5.ChildNodes

                                                                        Select Case node5.Name
                                                                            Case "#text"

                                                                            Case "cbc:Amount"
                                                                                ' The optional item charge uses the same amount,
                                                                                ' currency and exchange rate handling as the unit
                                                                                ' price, but into its own fields.
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OptionalItemChargeAmount = Convert.ToDouble(node5.InnerText.Trim)
                                                                                If node5.Attributes.Item(0).Name = "currencyID" Then
                                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OptionalItemChargeCurrencyCode = node5.Attributes.Item(0).Value
                                                                                End If
                                                                            Case "cbc:ExchangeRate"
                                                                                objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OptionalItemChargeExchangeRate = Convert.ToDouble(node5.InnerText.Trim)
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                    Case "cac:CASCProduct"
                                                        ' At most five CASC products are kept per item, and
                                                        ' a sixth is skipped with its children. Product
                                                        ' positions use the shared subItemIndex, cleared
                                                        ' after each item, so every item's products start at
                                                        ' position 0 and sequence 1.
                                                        If subItemIndex < 5 Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct())
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).JobNumber = strJobNumber
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CRNumber = strCRNumber
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).UserID = strUserID
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).SequenceNumber = subItemIndex + 1
                                                            ' ItemNumber links the product to the item's 1-based
                                                            ' position.
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemNumber = indexItem + 1

                                                            For Each node4 As XmlNode In childNodes3
                                                                childNodes4 = node4.ChildNodes

                                                                Select Case node4.Name
                                                                    Case "#text"

                                                                    Case "cbc:CASCProductCode"
                                                                        ' The product code must be read before any
                                                                        ' additional identification, because each additional
                                                                        ' entry copies it at creation.
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductCode = node4.InnerText.Trim
                                                                    Case "cbc:CASCProductQuantity"
                                                                        ' The CASC quantity is parsed as a Double, and its
                                                                        ' unit comes only from a first attribute named
                                                                        ' "unitCode".
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                        If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductUOM = node4.Attributes.Item(0).Value
                                                                        End If
                                                                    Case "cac:AdditionalCASCIdentification"
                                                                        ' At most 50 additional identifications are kept per
                                                                        ' product. Each records the item's position, the
                                                                        ' product's 1-based position as SequenceNumber and
                                                                        ' its own 1-based position as
                                                                        ' AdditionalSequenceNumber. For example, the second
                                                                        ' identification of the third product is numbered 3
                                                                        ' and 2.
                                                                        If addCISCount < 50 Then
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional())
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).JobNumber = strJobNumber
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CRNumber = strCRNumber
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).UserID = strUserID
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).ItemNumber = indexItem + 1
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).SequenceNumber = subItemIndex + 1
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).AdditionalSequenceNumber = addCISCount + 1
                                                                            ' The product code is copied from what has already
                                                                            ' been read for this product. If cbc:CASCProductCode
                                                                            ' comes later in the document, the copy does not
                                                                            ' receive it.
                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCProductCode = objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductCode.Trim
                                                                            For Each node5 As XmlNode In childNodes4
                                                                                childNodes5 = node5.ChildNodes

                                                                                ' Text nodes are filtered out explicitly before the
                                                                                ' three CASC codes are matched.
                                                                                If node5.Name <> "#text" Then
                                                                                    Select Case node5.Name
                                                                                        Case "cbc:CASCCodeOne"
                                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCCodeOne = node5.InnerText.Trim
                                                                                        Case "cbc:CASCCodeTwo"
                                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCCodeTwo = node5.InnerText.Trim
                                                                                        Case "cbc:CASCCodeThree"
                                                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCCodeThree = node5.InnerText.Trim
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                            ' The counter advances only for identifications
                                                                            ' actually added, keeping it equal to the product's
                                                                            ' list count.
                                                                            addCISCount = addCISCount + 1
                                                                        End If
                                                                    Case "cac:EndUseDescription"
                                                                        For Each node5 As XmlNode In childNodes4
                                                                            Select Case node5.Name
                                                                                Case "cbc:EndUseLine"
                                                                                    ' The end use line is written to the most recently
                                                                                    ' added additional identification. An
                                                                                    ' cac:AdditionalCASCIdentification must therefore
                                                                                    ' come before cac:EndUseDescription in the same
                                                                                    ' product. Only the first end use line is kept,
                                                                                    ' because later lines find EndUseDescription1
                                                                                    ' already filled.
                                                                                    If Len(objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount - 1).EndUseDescription1) <= 0 Then
                                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount - 1).EndUseDescription1 = node5.InnerText.Trim
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                            ' The additional identification counter is cleared
                                                            ' per product, so each product's entries number from
                                                            ' 1. The product counter then moves to the next
                                                            ' position.
                                                            addCISCount = 0
                                                            subItemIndex = subItemIndex + 1
                                                        End If
                                                    Case "cbc:BrandName"
                                                        ' The brand name and model description are stored as
                                                        ' trimmed text.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).BrandName = node3.InnerText.Trim
                                                    Case "cbc:ModelDescription"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ModelDescription = node3.InnerText.Trim
                                                    Case "cbc:DangerousGoodsIndicator"
                                                        ' Only the exact lowercase text "true" sets the
                                                        ' indicator to "Y". "True", "1" or "false" leave it
                                                        ' as it was, so the field is never set to a "no"
                                                        ' value here.
                                                        If node3.InnerText.Trim = "true" Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).DangerousGoodsIndicator = "Y"
                                                        End If
                                                    Case "cac:PackingDescription"
                                                        For Each node4 As XmlNode In childNodes3

                                                            Select Case node4.Name
                                                                Case "#text"

                                                                Case "cbc:OuterPackQuantity"
                                                                    ' Pack quantities go through Convert.ToInt32, so
                                                                    ' fractional or empty text throws. Each unit is
                                                                    ' taken only from a first attribute named
                                                                    ' "unitCode".
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OuterPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OuterPackUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cbc:InPackQuantity"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InPackUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cbc:InnerPackQuantity"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InnerPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InnerPackUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cbc:InmostPackQuantity"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InmostPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InmostPackUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                            End Select
                                                        Next
                                                    Case "cac:ShippingMarksInformation"
                                                        For Each node4 As XmlNode In childNodes3

                                                            Select Case node4.Name
                                                                Case "#text"

                                                                Case "cbc:ShippingMarks"
                                                                    ' Each cbc:ShippingMarks appends an
                                                                    ' ItemMarksAndNumbers, reached at position
                                                                    ' marksCount, with the item's 1-based position as
                                                                    ' ItemNumber.
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers())
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).JobNumber = strJobNumber
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).CRNumber = strCRNumber
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).UserID = strUserID
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).ItemNumber = indexItem + 1
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).SequenceNumber = marksCount + 1
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).MarksAndNumbers = node4.InnerText.Trim
                                                            End Select
                                                            marksCount = marksCount + 1
                                                        Next
                                                    Case "cac:LotIdentification"
                                                        For Each node4 As XmlNode In childNodes3

                                                            Select Case node4.Name
                                                                ' The lot numbers and marking are single fields, so
                                                                ' a repeated element overwrites the earlier value.
                                                                Case "cbc:CurrentLotNumber"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).CurrentLotNumber = node4.InnerText.Trim
                                                                Case "cbc:PreviousLotNumber"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).PreviousLotNumber = node4.InnerText.Trim
                                                                Case "cbc:Marking"
                                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).Marking = node4.InnerText.Trim
                                                            End Select
                                                        Next

                                                    Case "cbc:InMAWBOUCROBLNumber"
                                                        ' The inward and outward master and house bill
                                                        ' numbers are plain trimmed copies onto the item.
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InMAWBOUCROBLNumber = node3.InnerText.Trim

                                                    Case "cbc:OutMAWBOUCROBLNumber"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OutMAWBOUCROBLNumber = node3.InnerText.Trim

                                                    Case "cbc:InHAWBHUCRHBLNumber"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).InHAWBHUCRHBLNumber = node3.InnerText.Trim

                                                    Case "cbc:OutHAWBHUCRHBLNumber"
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).OutHAWBHUCRHBLNumber = node3.InnerText.Trim
                                                    Case "cbc:EngineCapacity"
                                                        ' The engine capacity is parsed as a Double, and its
                                                        ' unit code comes only from a first attribute named
                                                        ' "unitCode".
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).EngineCapacityValue = Convert.ToDouble(node3.InnerText.Trim)

                                                        If node3.Attributes.Count > 0 AndAlso node3.Attributes.Item(0).Name = "unitCode" Then
                                                            objTranshipmentMovementUpdatePermit.TranshipmentMovement.Items(indexItem).EngineCapacityCode = node3.Attributes.Item(0).Value
                                                        End If
                                                End Select
                                            Next
                                            ' Once an item is finished, the item position moves on
                                            ' and every per-item counter is cleared, so the next
                                            ' item's descriptions, marks and CASC products all
                                            ' start at position 0.
                                            indexItem = indexItem + 1
                                            subItemIndex = 0
                                            marksCount = 0
                                            descCount = 0
                                            addCISCount = 0
                                        End If
                                    Case "tnp:Summary"
                                        For Each node3 As XmlNode In childNodes2
                                            childNodes3 = node3.ChildNodes

                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cbc:NumberOfItems"
                                                    ' The summary totals are stored as sent.
                                                    ' NumberOfItems is not checked against the number of
                                                    ' tnp:Item elements actually kept.
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.NumberOfItems = Convert.ToInt32(node3.InnerText.Trim)
                                                Case "cbc:TotalCIFFOBValue"
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalCIFFOBAmount = Convert.ToDouble(node3.InnerText.Trim)
                                                Case "cbc:TotalOuterPack"
                                                    ' Totals are parsed as Doubles under the current
                                                    ' culture, and each unit comes only from a first
                                                    ' attribute named "unitCode".
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalOuterPackValue = Convert.ToDouble(node3.InnerText.Trim)
                                                    If node3.Attributes.Count > 0 AndAlso node3.Attributes.Item(0).Name = "unitCode" Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalOuterPackUOM = node3.Attributes.Item(0).Value
                                                    End If
                                                Case "cbc:TotalGrossWeight"
                                                    objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalGrossWeightValue = Convert.ToDouble(node3.InnerText.Trim)
                                                    If node3.Attributes.Count > 0 AndAlso node3.Attributes.Item(0).Name = "unitCode" Then
                                                        objTranshipmentMovementUpdatePermit.TranshipmentMovement.Summary.TotalGrossWeightUOM = node3.Attributes.Item(0).Value
                                                    End If
                                            End Select
                                        Next

                                End Select
                            Next
                            ' The item and shared sub-item counters are cleared after the
                            ' declaration, so a second tnp:Declaration would again address its
                            ' lists from position 0.
                            subItemIndex = 0
                            indexItem = 0


                        Case "cac:Permit"

                            ' The permit gets the job, CR and user keys before its children are
                            ' read, whether or not any of them match.
                            objTranshipmentMovementUpdatePermit.Permit.JobNumber = strJobNumber
                            objTranshipmentMovementUpdatePermit.Permit.CRNumber = strCRNumber
                            objTranshipmentMovementUpdatePermit.Permit.UserID = strUserID

                            For Each xmlNode2 As System.Xml.XmlNode In nList2
                                nList3 = xmlNode2.ChildNodes
                                strNodeName = xmlNode2.Name
                                If Not strNodeName = "#text" Then
                                    Select Case strNodeName
                                        Case "cbc:PermitNumber"
                                            objTranshipmentMovementUpdatePermit.Permit.PermitNumber = xmlNode2.InnerText.Trim
                                            ' The permit number is written both to the permit and
                                            ' to the current Update's UpdatePermitNumber. If
                                            ' cac:Update is read after this section, its new
                                            ' Update object no longer carries this copy.
                                            objTranshipmentMovementUpdatePermit.UpdateTranshipmentMovement.UpdatePermitNumber = xmlNode2.InnerText.Trim
                                        ' The certificate number is a plain trimmed copy onto the
                                        ' permit.
                                        Case "cbc:CertificateNumber" : objTranshipmentMovementUpdatePermit.Permit.CertificateNumber = xmlNode2.InnerText.Trim

                                        ' The original approval time uses the same fixed
                                        ' 14-character yyyyMMddHHmmss reading as the header
                                        ' submission time. It throws on short or out-of-range
                                        ' text.
                                        Case "cbc:OriginalApprovalDatetime" : objTranshipmentMovementUpdatePermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                        Case "cac:PermitValidityPeriod"
                                            For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                strNodeName = xmlNode3.Name
                                                If Not strNodeName = "#text" Then
                                                    Select Case strNodeName
                                                        ' The validity start and end dates use the first
                                                        ' eight characters as yyyyMMdd and ignore any time
                                                        ' part.
                                                        Case "cbc:StartDate" : objTranshipmentMovementUpdatePermit.Permit.PermitValidityStartDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))
                                                        Case "cbc:EndDate" : objTranshipmentMovementUpdatePermit.Permit.PermitValidityEndDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))

                                                    End Select
                                                End If
                                            Next

                                        ' The CA approval time follows the same 14-character
                                        ' reading.
                                        Case "cbc:CAApprovalDatetime" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                        Case "cbc:PermitApprovalDatetime"
                                            ' The permit approval text fills two fields.
                                            ' PermitApprovalDateTime keeps the full date and time,
                                            ' and PermitApprovalDate keeps only the first eight
                                            ' characters as a date.
                                            objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                            objTranshipmentMovementUpdatePermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)))

                                        Case "cac:CAApprovalCondition"
                                            ' At most 20 CA approval conditions are kept. The
                                            ' index is intHBCountR, which the amendment section
                                            ' leaves at 0, so the first condition sits at position
                                            ' 0 with sequence 1 whether or not an amendment came
                                            ' first.
                                            If intHBCountR < 20 Then
                                                objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                                objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).JobNumber = strJobNumber
                                                objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).CRNumber = strCRNumber
                                                objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).UserID = strUserID
                                                objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).SequenceNumber = intHBCountR + 1
                                                objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionType = "CAA"
                                                For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                    strNodeName = xmlNode3.Name
                                                    If Not strNodeName = "#text" Then
                                                        Select Case strNodeName
                                                            Case "cbc:AgencyCode" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).AgencyCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionCode" : objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionDescription"
                                                                ' The length is measured on the untrimmed text.
                                                                ' Descriptions over 512 characters pass through
                                                                ' RemoveExtraSpaces; shorter ones are stored exactly
                                                                ' as sent, with leading and trailing whitespace
                                                                ' kept.
                                                                If Len(xmlNode3.InnerText) > 512 Then
                                                                    objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
                                                                Else
                                                                    objTranshipmentMovementUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCodeDescription1 = xmlNode3.InnerText
                                                                End If
                                                        End Select
                                                    End If
                                                Next
                                                ' The counter advances only for conditions actually
                                                ' added, so it stays equal to the list's count.
                                                intHBCountR += 1
                                            End If
                                        Case "cac:SCApprovalCondition"

                                            ' SC approval conditions have their own counter and
                                            ' 20-entry cap and are filled the same way as the CA
                                            ' conditions.
                                            If intHBCountTS < 20 Then
                                                objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                                objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).JobNumber = strJobNumber
                                                objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).CRNumber = strCRNumber
                                                objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).UserID = strUserID
                                                objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).SequenceNumber = intHBCountTS + 1
                                                objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionType = "CAA"

                                                For Each xmlNode3 As System.Xml.XmlNode In nList3
                                                    strNodeName = xmlNode3.Name
                                                    If Not strNodeName = "#text" Then
                                                        Select Case strNodeName
                                                            Case "cbc:AgencyCode" : objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).AgencyCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionCode" : objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCode = xmlNode3.InnerText.Trim
                                                            Case "cbc:ConditionDescription"
                                                                ' SC condition descriptions follow the same
                                                                ' 512-character rule as CA descriptions.
                                                                If Len(xmlNode3.InnerText) > 512 Then
                                                                    objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
                                                                Else
                                                                    objTranshipmentMovementUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCodeDescription1 = xmlNode3.InnerText
                                                                End If
                                                        End Select
                                                    End If

                                                Next
                                                intHBCountTS += 1
                                            End If
                                    End Select
                                End If
                            Next
                            ' Both permit counters are cleared, so a later cac:Update's extension
                            ' reasons, or a second cac:Permit, start again at position 0.
                            intHBCountR = 0
                            intHBCountTS = 0
                    End Select
                End If
            End If
        Next

        ' Update_MessageType runs on the permit object only after every section has been read, so
        ' it acts on the complete data. If parsing threw earlier, this call and everything after
        ' it is skipped.
        objTranshipmentMovementUpdatePermit.Update_MessageType()
        ' The TNPUPT message record is reached through the same job, CR and user keys used
        ' throughout.
        objTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objTradeNetMessage.MessageType = "TNPUPT"
        ' LoadRecord runs before any field is changed, so fields not set below keep their stored
        ' values when the record is written back.
        objTradeNetMessage.LoadRecord()
        dtTran = objTradeNetMessage.DateSubmitted
        objTradeNetMessage.DateSubmitted = dtTran
        objTradeNetMessage.PermitPrintIndicator = True
        objTradeNetMessage.DateReceived = DateTime.Now
        ' The status "R", the receipt time and the print indicator are set together just before
        ' the record is written, and the receipt time is taken from the local clock.
        objTradeNetMessage.MessageStatus = "R"
        ' Update_MessageType writes the changed message record back.
        objTradeNetMessage.Update_MessageType()
        ' The TNPUPT header is loaded with the same keys and written straight back without any
        ' field being changed in between.
        objOptHeaderR = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objOptHeaderR.MessageType = "TNPUPT"
        objOptHeaderR.LoadRecord()
        objOptHeaderR.Update_MessageType()

        form_Reports = New CalnoRix.Reports.Reports
        ' The audit text joins the job number and message type with a slash. For job "J1", it
        ' reads "Receive Document References : J1/TNPUPT", logged under the CR number and user ID.
        form_Reports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "TNPUPT")
        form_Reports = Nothing
        ' The caller receives the message record in the state just written, with status "R" and
        ' the new receipt time.
        saveTranshipmentMovementUpdatePermit = objTradeNetMessage
    End Function

End Class
