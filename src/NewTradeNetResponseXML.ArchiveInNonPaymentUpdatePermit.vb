Imports CalnoRix.Utilities
Imports System.Xml
Imports TradEPermit.UC

Partial Public Class NewTradeNetResponseXML
#Region "INP : In Non Payment Response Update Permit"
    ''' <summary>
    ''' Reads one archived inward non-payment update permit into objInNonPaymentUpdatePermit: the
    ''' cac:Update part into UpdateInNonPayment, the inp:Declaration sections into InNonPayment,
    ''' cac:OriginalDateDetails into the message dates and cac:Permit into Permit. Saves the permit,
    ''' then reloads and updates the INPUPT message and header records, writes an audit entry and
    ''' returns the message.
    ''' </summary>
    Private Shared Function saveArchiveInNonPaymentUpdatePermit _
                                    (ByRef objInNonPaymentUpdatePermit As TradEPermit.UC.InNonPaymentUpdatePermit, _
                                    ByVal strUserID As String, ByVal strJobNumber As String, _
                                    ByVal strCRNumber As String, _
                                    ByVal strRecipientID As String, _
                                    ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        ' Counts the SC approval conditions read under cac:Permit. It indexes
        ' Permit.SCApprovalConditions and is tested against a cap of 20 before each add. Nothing
        ' in this method resets it, so within one call all SC condition blocks share one numbering
        ' that starts at 1.
        Dim intShippingMarkCount As Integer = 0
        ' Counts the CA approval conditions read under cac:Permit. It indexes
        ' Permit.CAApprovalConditions and supplies their sequence numbers from 1. It is capped at
        ' 20 entries and reset to 0 when each cac:Permit block ends.
        Dim intHeaderRemarkCount As Integer = 0
        ' Position of the next amendment reason in Amendment.AmendmentReasonsS. Each new entry is
        ' appended and then addressed at this index, so the counter must equal the list's count
        ' when an amendment block starts. It goes back to 0 after each cac:Amendment block.
        Dim intAmendmentReasonsCount As Integer = 0
        ' Does the same job as the amendment-reason counter, for Amendment.ExtensionReasonsS. Its
        ' value plus one becomes each entry's sequence number, and it stops new entries once four
        ' have been kept in the current amendment block.
        Dim intExtesionReasonsCount As Integer = 0
        ' Position of the next SC update summary entry in Amendment.SCUpdateInformations. The
        ' entry's SequenceNumber is this value plus one, so the first summary code in a block is
        ' numbered 1.
        Dim inCodeCount As Integer = 0
        ' Filled only from cac:OriginalDateDetails. When that section or one of its elements is
        ' missing, the variable keeps the default DateTime value, and the end of the method tests
        ' the submit date for exactly that case.
        Dim dtmSubmit, dtmReceive As DateTime
        ' Created only to write the audit entry after the records are saved, and set to Nothing
        ' straight after that single call.
        Dim objReports As CalnoRix.Reports.Reports
        ' Used after parsing to reload the stored header for this job under message type INPUPT
        ' and to save it again.
        Dim objHeader As TradEPermit.UC.Header
        ' Reassigned in every party block, and each assignment creates a new Party, so fields read
        ' for one party never carry into the next.
        Dim objParty As TradEPermit.UC.Party
        ' Built after the permit object is saved, loaded from storage, updated with the dates and
        ' status, and returned to the caller.
        Dim objResultTradeNetMessage As TradEPermit.UC.TradeNetMessage
        ' Holds the name of the node being matched at the current depth. Every nested loop
        ' overwrites it, so after an inner loop it no longer names the outer node; each loop
        ' therefore re-reads it before its own Select.
        Dim strInfoType As String
        ' Index of the current item in InNonPayment.Items. Each accepted inp:Item appends one
        ' entry and addresses it at this index, so the list is expected to start empty. The
        ' counter is reset after the declaration.
        Dim intItemNum As Integer = 0
        Dim intInvNum As Integer = 0
        ' Number of supporting document references kept so far. It also sets their sequence
        ' numbers, so the first kept reference gets 1 and the tenth gets 10.
        Dim intDocRefNum As Integer = 0
        ' Shared index used by three unrelated lists: header customs procedure codes, cargo
        ' transport equipment and each item's CASC products. Each section resets it to 0 when it
        ' ends, so a change in one section's reset can shift the indexes of the next section.
        Dim intAC As Integer = 0
        ' Index of the next additional CASC identification within the current CASC product. It is
        ' reset after each product and again at the end of each item, so numbering restarts at 1
        ' for every product.
        Dim intCASCAddNum As Integer = 0
        ' Index of the next shipping mark within the current item. The item's marks are numbered
        ' from 1, and the counter goes back to 0 at the end of each item.
        Dim intShipMNum As Integer = 0
        ' Index of the next goods description within the current item. It addresses the
        ' description just appended and returns to 0 at the end of each item.
        Dim intDescNum As Integer = 0
        ' Reused by two blocks: it numbers header remarks, and inside a customs procedure code it
        ' numbers the processing code groups. Each block resets it when it ends so the other
        ' starts from 0.
        Dim intRemark As Integer = 0
        ' Starts at 1 rather than 0, so the cap test in the licence branch admits counts 1, 2, 3
        ' and 4, that is at most four licences.
        Dim intLicNum As Integer = 1
        ' Holders for the entry being built in a repeating section. Each is replaced with a new
        ' instance per block before its fields are filled, so entries added to a list are never
        ' shared.
        Dim objHeaderRemarks As HeaderRemarks
        Dim objInvoice As Invoice
        Dim objItemCASCProduct As TradEPermit.UC.ItemCASCProduct
        Dim objSupportingDocRef As SupportingDocRef
        ' These lists hold child node lists for successive nesting depths. Each is overwritten on
        ' every pass of its loop and carries no state between sections.
        Dim xmlElem2 As XmlNodeList
        Dim xmlElem3 As XmlNodeList
        Dim xmlElem4 As XmlNodeList
        Dim xmlElem5 As XmlNodeList
        Dim xmlElem6 As XmlNodeList

        ' Walks the top-level sections in document order. The section name decides which part of
        ' the permit object is filled: cac:Update, inp:Declaration, cac:OriginalDateDetails or
        ' cac:Permit. Nodes with any other name are passed over.
        For Each element As XmlNode In xmlBase2
            ' Child list of the current section, used by every branch below as the starting point
            ' of its own loop.
            Dim xmlname2 As XmlNodeList = element.ChildNodes
            Dim objValue As String
            ' Node names such as "#text" are not empty, so such nodes pass this test and simply
            ' match no case in the Select.
            If element.Name.Length > 0 Then
                objValue = Trim(element.Name)
                Select Case Trim(element.Name)
                    Case "cac:Update"
                        ' A new Update object is made for each cac:Update section and carries the
                        ' job, CR number and user keys. A second cac:Update section would replace
                        ' everything read from the first.
                        objInNonPaymentUpdatePermit.UpdateInNonPayment = New TradEPermit.UC.Update(strJobNumber, strCRNumber, strUserID, False)
                        ' Each child of the update is matched on its trimmed name; names not
                        ' listed are ignored.
                        For Each element1 As XmlNode In xmlname2
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' Stored as trimmed text; this method does not check it against
                                ' any set of allowed codes.
                                Case "cbc:UpdateIndicatorCode" : objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateIndicatorCode = Trim(element1.InnerText)
                                ' CInt raises InvalidCastException on non-numeric text and rounds
                                ' fractional text to the nearest even whole number, so "2.5" would
                                ' be stored as 2.
                                Case "cbc:UpdateRequestNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdateRequestNumber = CInt(Trim(element1.InnerText))
                                Case "cbc:UpdatePermitNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdatePermitNumber = Trim(element1.InnerText)
                                Case "cbc:CertificateNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.CertificateNumber = Trim(element1.InnerText)
                                Case "cbc:ReplacementPermitNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.ReplacementPermitNumber = Trim(element1.InnerText)
                                ' The refund is reached through the Update object created for this
                                ' section. Its three key fields are set before its children are
                                ' read so the record can be stored under the same job.
                                Case "cac:Refund"
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.JobNumber = strJobNumber
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.CRNumber = strCRNumber
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.UserID = strUserID
                                    ' Enumerating an XmlNode enumerates its child nodes, so this
                                    ' loop visits the refund's children in document order.
                                    For Each element2 As XmlNode In element1
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            Case "cbc:RefundReferenceNumber" : objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.RefundReferenceNumber = Trim(element2.InnerText)
                                            Case "cbc:ReasonCode" : objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.ReasonCode = Trim(element2.InnerText)
                                            ' A reason is kept only when cbc:ReasonCode has
                                            ' already been read for this refund, so the code
                                            ' element must come before its reasons. Reasons fill
                                            ' Reason1 to Reason4, each going into the first empty
                                            ' slot; a fifth reason is dropped. Example: a code
                                            ' followed by three cbc:Reason nodes fills Reason1,
                                            ' Reason2 and Reason3 and leaves Reason4 empty.
                                            Case "cbc:Reason"
                                                If objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.ReasonCode <> "" Then
                                                    If Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason1) = 0 Then
                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason1 = Trim(element2.InnerText)
                                                    ElseIf Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason2) = 0 Then
                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason2 = Trim(element2.InnerText)
                                                    ElseIf Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason3) = 0 Then
                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason3 = Trim(element2.InnerText)
                                                    ElseIf Len(objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason4) = 0 Then
                                                        objInNonPaymentUpdatePermit.UpdateInNonPayment.Refund.Reason4 = Trim(element2.InnerText)
                                                    End If
                                                End If
                                        End Select
                                    Next
                                ' As with the refund, the amendment belongs to the Update made for
                                ' this section and gets the same three keys before its contents
                                ' are read.
                                Case "cac:Amendment"
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.JobNumber = strJobNumber
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.CRNumber = strCRNumber
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.UserID = strUserID
                                    ' Amendment children are matched by trimmed name; text nodes
                                    ' and unknown names match no case.
                                    For Each element2 As XmlNode In element1
                                        Dim xmlname3 As XmlNodeList = element2.ChildNodes
                                        objValue = Trim(element2.Name)
                                        Select Case Trim(element2.Name)
                                            ' The count is stored as sent; it is not compared with
                                            ' the number of SC update entries read below. CInt
                                            ' raises an exception on non-numeric text.
                                            Case "cbc:NumberOfAmendedFields" : objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.NumberOfAmendedFields = CInt(Trim(element2.InnerText))
                                            ' Each cbc:UpdateSummaryCode child becomes its own
                                            ' entry; other child names inside this block are
                                            ' ignored.
                                            Case "cac:SCUpdateInformation"
                                                For Each element3 As XmlNode In xmlname3
                                                    objValue = Trim(element3.Name)
                                                    Select Case Trim(element3.Name)
                                                        Case "cbc:UpdateSummaryCode"
                                                            ' The entry is appended and then addressed at
                                                            ' inCodeCount, which works only while the list held
                                                            ' exactly inCodeCount entries before the add.
                                                            ' Example: with two codes already read, the third is
                                                            ' appended at index 2 and gets SequenceNumber 3.
                                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations.Add(New TradEPermit.UC.UpdatePermitSCInformation)
                                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(inCodeCount).JobNumber = strJobNumber
                                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(inCodeCount).CRNumber = strCRNumber
                                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(inCodeCount).UserID = strUserID
                                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(inCodeCount).SequenceNumber = inCodeCount + 1
                                                            objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(inCodeCount).UpdateSummaryCode1 = Trim(element3.InnerText)
                                                            ' Only the first attribute is examined, and only
                                                            ' when it is named "type". A type attribute in any
                                                            ' other position is not read, and a code with no
                                                            ' attributes keeps whatever UpdateType the new entry
                                                            ' starts with.
                                                            If element3.Attributes.Count > 0 Then
                                                                If element3.Attributes(0).Name = "type" Then
                                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.SCUpdateInformations(inCodeCount).UpdateType = Trim(element3.Attributes(0).Value)
                                                                End If
                                                            End If
                                                            ' Advances to the next slot so the next summary code
                                                            ' is appended and numbered after this one.
                                                            inCodeCount = inCodeCount + 1
                                                    End Select
                                                Next
                                            ' After trimming and upper-casing, Y, T or TRUE set
                                            ' the indicator to True and N, F or FALSE set it to
                                            ' False. Any other text, including an empty element,
                                            ' leaves the indicator at whatever value it already
                                            ' had.
                                            Case "cbc:PermitValidityExtensionIndicator"
                                                If Trim(element2.InnerText).ToUpper = "Y" Or _
                                                    Trim(element2.InnerText).ToUpper = "T" Or _
                                                    Trim(element2.InnerText).ToUpper = "TRUE" Then
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.PermitValidityExtensionIndicator = True
                                                ElseIf Trim(element2.InnerText).ToUpper = "N" Or _
                                                    Trim(element2.InnerText).ToUpper = "F" Or _
                                                    Trim(element2.InnerText).ToUpper = "FALSE" Then
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.PermitValidityExtensionIndicator = False
                                                End If
                                            ' At most four extension reasons are kept per
                                            ' amendment block; later ones are skipped without
                                            ' error. Each gets qualifier EXT and a sequence number
                                            ' one above its index, so the first is 1 and the
                                            ' fourth is 4.
                                            Case "cbc:ExtensionReason"
                                                If intExtesionReasonsCount < 4 Then
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).JobNumber = strJobNumber
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).CRNumber = strCRNumber
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).UserID = strUserID
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).SequenceNumber = intExtesionReasonsCount + 1
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).Qualifier = "EXT"
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.ExtensionReasonsS(intExtesionReasonsCount).Reason = Trim(element2.InnerText)
                                                    ' Moving the counter only after a successful add
                                                    ' keeps it equal to the list's count, which the
                                                    ' indexed writes above depend on.
                                                    intExtesionReasonsCount = intExtesionReasonsCount + 1
                                                End If
                                            ' Handled like the extension reasons but with
                                            ' qualifier AME and its own counter, so amendment and
                                            ' extension reasons are numbered independently, each
                                            ' from 1, and each list holds at most four entries.
                                            Case "cbc:AmendmentReason"
                                                If intAmendmentReasonsCount < 4 Then
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).JobNumber = strJobNumber
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).CRNumber = strCRNumber
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).UserID = strUserID
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).SequenceNumber = intAmendmentReasonsCount + 1
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).Qualifier = "AME"
                                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.Amendment.AmendmentReasonsS(intAmendmentReasonsCount).Reason = Trim(element2.InnerText)
                                                    intAmendmentReasonsCount = intAmendmentReasonsCount + 1
                                                End If
                                        End Select
                                    Next
                                    ' All three amendment counters go back to 0 once the amendment
                                    ' block is done, so another amendment block would start its
                                    ' own lists at index 0.
                                    intExtesionReasonsCount = 0
                                    intAmendmentReasonsCount = 0
                                    inCodeCount = 0
                            End Select
                        Next
                    ' The declaration holds the body of the permit. Each child section is
                    ' dispatched on its name and fills a different part of InNonPayment: header,
                    ' cargo, transports, parties, licences, document references, invoices, items
                    ' and summary.
                    Case "inp:Declaration"
                        ' Declaration children are read in document order. Several rules below
                        ' depend on that order: the application type, the claimant name, the
                        ' shared counters and which of two elements writing the same field is read
                        ' last.
                        For Each xmlNd1 As XmlNode In xmlname2
                            xmlElem2 = xmlNd1.ChildNodes
                            ' Text nodes carry the name "#text"; the test below keeps them out of
                            ' the Select.
                            strInfoType = xmlNd1.Name
                            If Not strInfoType = "#text" Then
                                Select Case strInfoType
                                    Case "inp:Header"
                                        ' Header children are read straight into
                                        ' InNonPayment.Header, apart from remarks and customs
                                        ' procedure codes, which go into their own lists.
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            ' DeclarantID is set from the recipient argument
                                            ' before every header child is examined, so it always
                                            ' holds strRecipientID whatever the XML contains.
                                            objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarantID = strRecipientID

                                            ' Each header child is matched by name; children not
                                            ' listed are ignored.
                                            Select Case strInfoType
                                                Case "cbc:MessageReference"
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.MessageReference = xmlNd2.InnerText.Trim
                                                Case "cac:UniqueReferenceNumber"
                                                    ' The unique reference number is split into three
                                                    ' header fields. All three are kept as trimmed text;
                                                    ' the date and sequence are not parsed here.
                                                    For Each xmlNd3 As XmlNode In xmlElem3
                                                        strInfoType = xmlNd3.Name
                                                        Select Case strInfoType
                                                            Case "cbc:ID"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Header.UCRID = xmlNd3.InnerText.Trim
                                                            Case "cbc:Date"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Header.UCRDate = xmlNd3.InnerText.Trim
                                                            Case "cbc:SequenceNumeric"
                                                                objInNonPaymentUpdatePermit.InNonPayment.Header.UCRSequence = xmlNd3.InnerText.Trim
                                                        End Select
                                                    Next

                                                ' Stored only when DeclarantID is empty. DeclarantID
                                                ' is assigned strRecipientID just above, so this
                                                ' branch stores a value only when that argument is
                                                ' empty or Nothing; Len returns 0 for Nothing.
                                                Case "cbc:IssuingAuthorityID"
                                                    If Len(objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarantID) <= 0 Then
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.IssuingAuthorityID = xmlNd2.InnerText.Trim
                                                    End If

                                                ' The same text goes to the message record and to
                                                ' the header, so their message types stay equal.
                                                Case "cbc:CommonAccessReference"
                                                    objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.MessageType = xmlNd2.InnerText.Trim
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.MessageType = xmlNd2.InnerText.Trim

                                                Case "cbc:DeclarationType"
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarationType = xmlNd2.InnerText.Trim

                                                ' Stored only when DeclarationType is still empty at
                                                ' this point, so the outcome depends on element
                                                ' order: if cbc:DeclarationType was read first,
                                                ' ApplicationType is not set.
                                                Case "cbc:ApplicationType"
                                                    If Len(objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarationType) <= 0 Then
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.ApplicationType = xmlNd2.InnerText.Trim
                                                    End If

                                                ' Convert.ToBoolean accepts only "True" or "False"
                                                ' in any letter case. Any other text, such as "Y" or
                                                ' "1", raises FormatException, which ends the method
                                                ' before anything is saved.
                                                Case "cbc:DeclarationIndicator"
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.DeclarationIndicator = Convert.ToBoolean(xmlNd2.InnerText.Trim)

                                                Case "cbc:PreviousPermitNumber"
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.PreviousPermitNumber = xmlNd2.InnerText.Trim

                                                ' Each cbc:FreeText becomes one remark, numbered
                                                ' from 1 in document order and keyed to this job;
                                                ' other child names in the block are skipped.
                                                Case "cac:Remarks"
                                                    For Each xmlNd3 As XmlNode In xmlElem3
                                                        strInfoType = xmlNd3.Name
                                                        Select Case strInfoType
                                                            Case "cbc:FreeText"
                                                                objHeaderRemarks = New HeaderRemarks()
                                                                objHeaderRemarks.JobNumber = strJobNumber
                                                                objHeaderRemarks.CRNumber = strCRNumber
                                                                objHeaderRemarks.UserID = strUserID
                                                                objHeaderRemarks.SequenceNumber = intRemark + 1
                                                                objHeaderRemarks.Remarks = xmlNd3.InnerText.Trim
                                                                ' The remark is added to the list as soon as it is
                                                                ' built, so remarks appear in the list in document
                                                                ' order.
                                                                objInNonPaymentUpdatePermit.InNonPayment.HeaderRemarks.Add(objHeaderRemarks)
                                                                intRemark = intRemark + 1
                                                        End Select
                                                    Next
                                                    ' The shared counter is reset here because the
                                                    ' customs procedure branch reuses it to number
                                                    ' processing code groups.
                                                    intRemark = 0

                                                ' Up to three additional recipients fill
                                                ' AdditionalRecipientID1, 2 and 3 in order, each
                                                ' into the first empty slot; a fourth value is
                                                ' dropped.
                                                Case "AdditionalRecipientID"
                                                    If Len(objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID1 = xmlNd2.InnerText.Trim
                                                    ElseIf Len(objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID2 = xmlNd2.InnerText.Trim
                                                    ElseIf Len(objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                        objInNonPaymentUpdatePermit.InNonPayment.Header.AdditionalRecipientID3 = xmlNd2.InnerText.Trim
                                                    End If

                                                Case "cbc:BankerGuaranteeCode"
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.BankerGuaranteeCode = xmlNd2.InnerText.Trim

                                                ' One customs procedure code entry is added per
                                                ' block and addressed at intAC, which assumes the
                                                ' list held intAC entries before the add.
                                                Case "cac:CustomsProcedureCodeInformation"
                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode)
                                                    For Each xmlNd3 As XmlNode In xmlElem3
                                                        strInfoType = xmlNd3.Name
                                                        ' The key fields and sequence number are written
                                                        ' again for each non-text child. The values are the
                                                        ' same each time, so a block whose only child is a
                                                        ' processing code still gets its keys set.
                                                        If Not strInfoType = "#text" Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).JobNumber = strJobNumber
                                                            objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).CRNumber = strCRNumber
                                                            objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).UserID = strUserID
                                                            objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).SequenceNumber = intAC + 1

                                                            Select Case strInfoType
                                                                Case "cbc:CustomsProcedureCode"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).CustomsProcedureCode = xmlNd3.InnerText.Trim
                                                                ' Each processing code group is appended at index
                                                                ' intRemark within the current procedure code. It
                                                                ' copies the parent's SequenceNumber and gets its
                                                                ' own AdditionalSequenceNumber from 1. Example: the
                                                                ' second procedure code's third group has
                                                                ' SequenceNumber 2 and AdditionalSequenceNumber 3.
                                                                Case "cac:CPCProcessingCode"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode)
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).JobNumber = strJobNumber
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).CRNumber = strCRNumber
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).UserID = strUserID
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).SequenceNumber = objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).SequenceNumber
                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).AdditionalSequenceNumber = intRemark + 1

                                                                    ' Enumerates the processing code element's children,
                                                                    ' each of which fills one of up to three code
                                                                    ' fields.
                                                                    For Each xmlNd4 As XmlNode In xmlNd3
                                                                        strInfoType = xmlNd4.Name
                                                                        If Not strInfoType = "#text" Then
                                                                            Select Case strInfoType
                                                                                Case "cbc:ProcessingCodeOne"
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).ProcessingCodeOne = xmlNd4.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeTwo"
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).ProcessingCodeTwo = xmlNd4.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeThree"
                                                                                    objInNonPaymentUpdatePermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).ProcessingCodeThree = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        End If
                                                                    Next
                                                                    ' Moves to the next processing code slot within the
                                                                    ' same procedure code.
                                                                    intRemark = intRemark + 1
                                                            End Select
                                                        End If
                                                    Next
                                                    ' Moves to the next procedure code and restarts
                                                    ' processing code numbering for it.
                                                    intAC = intAC + 1
                                                    intRemark = 0

                                                ' Needs at least fourteen characters laid out as
                                                ' year (characters 0-3), then month, day, hour,
                                                ' minute and second, two characters each. Shorter
                                                ' text raises ArgumentOutOfRangeException and
                                                ' non-digit text raises FormatException. The result
                                                ' is marked as local time.
                                                Case "cbc:SubmissionDatetime"
                                                    objInNonPaymentUpdatePermit.InNonPayment.Header.SubmissionDatetime = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                            End Select
                                        Next
                                        ' Clears the shared counters so the cargo and item
                                        ' sections that may follow start their own indexes at 0.
                                        intRemark = 0
                                        intAC = 0
                                    ' Cargo fields are single values apart from transport
                                    ' equipment, which is a list indexed by the shared intAC
                                    ' counter.
                                    Case "inp:Cargo"
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            ' Text nodes are filtered out before the Select, as in
                                            ' the other sections.
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    Case "cbc:CargoPackingType"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.CargoPackingType = xmlNd2.InnerText.Trim

                                                    ' Only code and name are read. The name goes into
                                                    ' the field that also holds address text.
                                                    Case "cac:ReleaseLocation"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            strInfoType = xmlNd3.Name
                                                            Select Case strInfoType
                                                                Case "cbc:LocationCode"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReleaseLocationCode = xmlNd3.InnerText.Trim
                                                                Case "cbc:LocationName"
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReleaseLocationNameAddress = xmlNd3.InnerText.Trim
                                                            End Select
                                                        Next

                                                    ' Reads the same two children as the release
                                                    ' location into the receipt location fields.
                                                    Case "cac:ReceiptLocation"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReceiptLocationCode = xmlNd3.InnerText.Trim
                                                                    Case "cbc:LocationName"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ReceiptLocationNameAddress = xmlNd3.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next

                                                    ' Only the location code is taken from the storage
                                                    ' location; other children are ignored.
                                                    Case "cac:StorageLocation"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.StorageLocationCode = xmlNd3.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next

                                                    ' At most 99 equipment entries are kept, at indexes
                                                    ' 0 to 98; further blocks are skipped. Each entry is
                                                    ' appended at index intAC, so the list must hold
                                                    ' intAC entries beforehand.
                                                    Case "cac:TransportEquipment"
                                                        If intAC < 99 Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments.Add(New CargoTransportEquipment)
                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).JobNumber = strJobNumber
                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).CRNumber = strCRNumber
                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).UserID = strUserID
                                                            ' Equipment children fill the entry at the current
                                                            ' index; the sequence number, identifier, size and
                                                            ' type, weight and seal come from separate elements.
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        ' The sequence number comes from the XML rather than
                                                                        ' from the counter, so it is whatever the sender
                                                                        ' supplied. Convert.ToInt32 raises FormatException
                                                                        ' on text that is not a whole number.
                                                                        Case "cbc:SequenceNumeric"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).SequenceNumber = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                        Case "cbc:EquipmentID"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).EquipmentID = xmlNd3.InnerText.Trim
                                                                        ' The combined code is split by position: the first
                                                                        ' three characters become TypeCode and characters
                                                                        ' four to eight become SizeCode, while the full text
                                                                        ' is kept as SizeTypeCode. Example: "45G1" gives
                                                                        ' TypeCode "45G" and SizeCode "1". Mid returns
                                                                        ' shorter or empty text when the input runs out,
                                                                        ' without raising an error.
                                                                        Case "cbc:SizeTypeCode"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).SizeTypeCode = String.Empty
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).SizeCode = String.Empty
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).TypeCode = String.Empty
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).TypeCode = Mid(xmlNd3.InnerText.Trim, 1, 3)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).SizeCode = Mid(xmlNd3.InnerText.Trim, 4, 5)
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).SizeTypeCode = xmlNd3.InnerText.Trim

                                                                        ' The weight is read as a whole number, so decimal
                                                                        ' text such as "12.5" raises FormatException.
                                                                        Case "cbc:EquipmentWeightMeasureNumeric"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                        Case "cac:TransportEquipmentSeal"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                xmlElem5 = xmlNd4.ChildNodes
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:SealID"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.CargoTransportEquipments(intAC).TransportEquipmentSealID = xmlNd3.InnerText.Trim
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The counter advances only when an entry was added,
                                                            ' which keeps it equal to the list's count.
                                                            intAC = intAC + 1
                                                        End If

                                                    ' Follows the same Convert.ToBoolean rule as the
                                                    ' header indicator: only text reading True or False
                                                    ' is accepted.
                                                    Case "cbc:SupplyIndicator"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.SupplyIndicator = Convert.ToBoolean(xmlNd2.InnerText.Trim)

                                                    ' Both period dates use the first eight characters
                                                    ' as year, month and day; text shorter than eight
                                                    ' characters raises an exception.
                                                    Case "cac:ExhibitionTemporaryImportPeriod"
                                                        For Each xmlNd3 As XmlNode In xmlNd2
                                                            xmlElem5 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:StartDate"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                                    Case "cbc:EndDate"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriod = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                                End Select
                                                            End If
                                                        Next

                                                    ' A blanket start date writes the same field as the
                                                    ' exhibition period start, so whichever of the two
                                                    ' elements is read later decides the stored value.
                                                    Case "cbc:BlanketStartDate"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)))
                                                End Select

                                            End If
                                        Next
                                        ' Releases the shared counter so the item section's CASC
                                        ' numbering starts at 0.
                                        intAC = 0

                                    ' One Transport object is created for the inward leg, keyed by
                                    ' job, CR number and user with direction IN. It is added to
                                    ' the list only when a cac:InwardTransport child is found.
                                    Case "inp:Transport"
                                        'New Transport Block
                                        Dim objAdditionalTransport As New Transport
                                        objAdditionalTransport.JobNumber = strJobNumber
                                        objAdditionalTransport.CRNumber = strCRNumber
                                        objAdditionalTransport.UserID = strUserID
                                        objAdditionalTransport.Direction = "IN"

                                        ' Transport children are the inward and outward legs; each
                                        ' leg reads its own transport means and dates.
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    Case "cac:InwardTransport"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:TransportMeans"
                                                                        ' Transport means holds the mode block and the
                                                                        ' master bill number; other children are ignored.
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cac:TransportMode"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5
                                                                                        xmlElem6 = xmlNd5.ChildNodes
                                                                                        strInfoType = xmlNd5.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:ModeCode"
                                                                                                    ' Mode code, conveyance reference and transport
                                                                                                    ' identifier map to TransportModeCode, TransportID
                                                                                                    ' and VesselName.
                                                                                                    objAdditionalTransport.TransportModeCode = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    objAdditionalTransport.TransportID = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    objAdditionalTransport.VesselName = xmlNd5.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next

                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    objAdditionalTransport.MAWBOUCROBLNumber = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' The arrival date is cut by position into year,
                                                                    ' month and day from the first eight characters.
                                                                    Case "cbc:ArrivalDate"
                                                                        objAdditionalTransport.ArrivalDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                                    Case "cbc:LoadingPort"
                                                                        objAdditionalTransport.LoadingPort = xmlNd3.InnerText.Trim

                                                                End Select
                                                            End If

                                                        Next
                                                        ' The inward transport is added after all its
                                                        ' children are read, so the list receives the
                                                        ' completed object.
                                                        objInNonPaymentUpdatePermit.InNonPayment.Transports.Add(objAdditionalTransport)
                                                    ' The outward leg gets a new object with direction
                                                    ' OU, so the inward object already added is not
                                                    ' changed by the fields read below.
                                                    Case "cac:OutwardTransport"
                                                        objAdditionalTransport = New Transport
                                                        objAdditionalTransport.JobNumber = strJobNumber
                                                        objAdditionalTransport.CRNumber = strCRNumber
                                                        objAdditionalTransport.UserID = strUserID
                                                        objAdditionalTransport.Direction = "OU"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:TransportMeans"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cac:TransportMode"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5
                                                                                        xmlElem6 = xmlNd5.ChildNodes
                                                                                        strInfoType = xmlNd5.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:ModeCode"
                                                                                                    objAdditionalTransport.TransportModeCode = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    objAdditionalTransport.TransportID = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    objAdditionalTransport.VesselName = xmlNd5.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next

                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    objAdditionalTransport.MAWBOUCROBLNumber = xmlNd4.InnerText.Trim

                                                                                ' Vessel location is read for the outward leg only.
                                                                                Case "cac:VesselLocation"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5
                                                                                        xmlElem6 = xmlNd5.ChildNodes
                                                                                        strInfoType = xmlNd5.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:LocationCode"
                                                                                                    objAdditionalTransport.VesselLocationCode = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:LocationName"
                                                                                                    objAdditionalTransport.VesselLocationName = xmlNd5.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                            End Select
                                                                        Next

                                                                    ' Additional vessel information is read for the
                                                                    ' outward leg only and fills vessel type, tonnage,
                                                                    ' nationality, towing vessel and the next and final
                                                                    ' loading ports.
                                                                    Case "cac:AdditionalVesselInformation"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name

                                                                            Select Case strInfoType
                                                                                Case "cbc:VesselType"
                                                                                    objAdditionalTransport.VesselType = xmlNd4.InnerText.Trim
                                                                                Case "cbc:NetRegisterTonnage"
                                                                                    objAdditionalTransport.NetRegisterTonnage = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                Case "cbc:VesselNationality"
                                                                                    objAdditionalTransport.VesselNationality = xmlNd4.InnerText.Trim

                                                                                ' A towing vessel's mode code writes the same
                                                                                ' TransportModeCode field as cac:TransportMode, so
                                                                                ' whichever element is read later decides the stored
                                                                                ' value.
                                                                                Case "cac:TowingVessel"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5

                                                                                        strInfoType = xmlNd5.Name
                                                                                        Select Case strInfoType
                                                                                            Case "cbc:ModeCode"
                                                                                                objAdditionalTransport.TransportModeCode = xmlNd5.InnerText.Trim
                                                                                            Case "cbc:VesselID"
                                                                                                objAdditionalTransport.TowingVesselID = xmlNd5.InnerText.Trim
                                                                                            Case "cbc:VesselName"
                                                                                                objAdditionalTransport.TowingVesselName = xmlNd5.InnerText.Trim

                                                                                        End Select
                                                                                    Next

                                                                                Case "cbc:LoadingNextPort"
                                                                                    objAdditionalTransport.LoadingNextPort = xmlNd4.InnerText.Trim

                                                                                Case "cbc:LoadingFinalPort"
                                                                                    objAdditionalTransport.LoadingFinalPort = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' The departure date uses the first eight characters
                                                                    ' as year, month and day.
                                                                    Case "cbc:DepartureDate"
                                                                        objAdditionalTransport.DepartureDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))

                                                                    Case "cbc:DischargePort"
                                                                        objAdditionalTransport.DischargePort = xmlNd3.InnerText.Trim

                                                                    Case "cbc:FinalDestinationCountry"
                                                                        objAdditionalTransport.FinalDestinationCountry = xmlNd3.InnerText.Trim

                                                                End Select
                                                            End If

                                                        Next
                                                        ' Added after its children are read, like the inward
                                                        ' leg. Both legs end up in the same Transports list
                                                        ' and are told apart by Direction.
                                                        objInNonPaymentUpdatePermit.InNonPayment.Transports.Add(objAdditionalTransport)
                                                End Select
                                            End If

                                        Next

                                    ' Each recognised party block builds a new Party whose key
                                    ' joins the job number, CR number, user ID and a two-letter
                                    ' type code, and adds it to Parties. Party names not listed
                                    ' are ignored.
                                    Case "inp:Party"
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    ' The declarant, type DT, reads only its person
                                                    ' information and telephone.
                                                    Case "cac:DeclarantParty"
                                                        '-------------------------------
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "DT")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "DT"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' ICNumber comes from cbc:CodeValue. Name1 takes the
                                                                    ' first non-empty cbc:Name; later names do not
                                                                    ' replace it.
                                                                    Case "cac:PersonInformation"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:CodeValue"
                                                                                        objParty.ICNumber = xmlNd4.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.Name1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 0 Then
                                                                                                objParty.Name1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' The telephone is a direct child of the declarant
                                                                    ' party, not of the person information block.
                                                                    Case "cbc:Telephone"
                                                                        objParty.TelephoneNumber = xmlNd3.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                        '------------------------
                                                    Case "cac:DeclaringAgentParty"
                                                        'Party Declaring Agent
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "AE")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "AE"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' Only cbc:ID inside the identification block is
                                                                    ' read; when several appear, the last one wins.
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    ' Names fill PartyName1, then PartyName2. The first
                                                                                    ' name is cut to its first 50 characters. For the
                                                                                    ' second name element, text longer than 50
                                                                                    ' characters is taken from character 51 on, up to 50
                                                                                    ' characters, and shorter text is stored whole.
                                                                                    ' Example: a second name of 60 characters stores its
                                                                                    ' characters 51 to 60. A third name element is
                                                                                    ' dropped.
                                                                                    Case "cbc:Name"

                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select

                                                            End If
                                                        Next
                                                        ' The party is added after all its children are
                                                        ' read, so the stored object holds every field from
                                                        ' the block.
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                        '---------------
                                                    Case "cac:FreightForwarderParty"
                                                        '------------FreightForwarder
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "FW")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "FW"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"

                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then

                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim

                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                    ' The inward carrier agent follows the same pattern
                                                    ' with type code CG.
                                                    Case "cac:InwardCarrierAgentParty"
                                                        'Party InwardCarrierAgentParty
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CG")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CG"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next

                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                    ' The importer, type IM, keeps names at 35
                                                    ' characters instead of 50. It matches cbc:ID
                                                    ' without the text-node test; text nodes never carry
                                                    ' that name, so the result is the same.
                                                    Case "cac:ImporterParty"
                                                        'Party Importer
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "IM")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "IM"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name

                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If strInfoType.Equals("cbc:ID") Then
                                                                                objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                            End If
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    ' Same fill order as the other parties but with a
                                                                                    ' 35-character cut: a first name of 40 characters
                                                                                    ' stores characters 1 to 35, and a long second name
                                                                                    ' is stored from character 36.
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 35)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 36, 35)

                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)

                                                    ' The outward carrier agent uses type code CA and
                                                    ' the 50-character name rule.
                                                    Case "cac:OutwardCarrierAgentParty"
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CA")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CA"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name

                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If strInfoType.Equals("cbc:ID") Then
                                                                                objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                            End If
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)

                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                    ' The exporter, type EX, keeps its identifier and
                                                    ' names one level deeper, inside cac:PartyDetail.
                                                    ' Its names are cut at 35 characters, and its
                                                    ' address comes from cac:AddressLine.
                                                    Case "cac:ExporterParty"
                                                        'Party Exporter
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "EX")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "EX"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyDetail"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5

                                                                                            strInfoType = xmlNd5.Name
                                                                                            If Not strInfoType = "#text" Then
                                                                                                Select Case strInfoType
                                                                                                    Case "cbc:ID"
                                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                    Case "cac:PartyName"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5
                                                                                            strInfoType = xmlNd5.Name
                                                                                            If Not strInfoType = "#text" Then
                                                                                                Select Case strInfoType
                                                                                                    Case "cbc:Name"
                                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 35 Then
                                                                                                                objParty.PartyName1 = Mid(xmlNd5.InnerText.Trim, 1, 35)
                                                                                                            Else
                                                                                                                objParty.PartyName1 = xmlNd5.InnerText.Trim
                                                                                                            End If
                                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 35 Then
                                                                                                                objParty.PartyName2 = Mid(xmlNd5.InnerText.Trim, 36, 35)
                                                                                                            Else
                                                                                                                objParty.PartyName2 = xmlNd5.InnerText.Trim

                                                                                                            End If
                                                                                                        End If
                                                                                                End Select

                                                                                            End If
                                                                                        Next
                                                                                End Select

                                                                            End If
                                                                        Next

                                                                    ' Address lines fill PartyAddress1, then
                                                                    ' PartyAddress2; a third line is dropped. City,
                                                                    ' region, postal zone and country are single fields,
                                                                    ' so a repeated element keeps the last value.
                                                                    Case "cac:AddressLine"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cbc:Line"
                                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                                        objParty.PartyAddress1 = xmlNd4.InnerText.Trim
                                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                        objParty.PartyAddress2 = xmlNd4.InnerText.Trim
                                                                                    End If

                                                                                Case "cbc:CityName"
                                                                                    objParty.CityName = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentityCode"
                                                                                    objParty.CountrySubentityCode = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentity"
                                                                                    objParty.CountrySubentity = xmlNd4.InnerText.Trim
                                                                                Case "cbc:PostalZone"
                                                                                    objParty.PostalZone = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountryCode"
                                                                                    objParty.CountryCode = xmlNd4.InnerText.Trim

                                                                            End Select

                                                                        Next
                                                                End Select

                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                    ' The consignee, type CN, is the only party here
                                                    ' with three name slots, each cut at 35 characters,
                                                    ' and it reads names and address but no identifier.
                                                    Case "cac:ConsigneeParty"
                                                        'New Party Consignee
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CN")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CN"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 35)

                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 36, 35)

                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName3 = Mid(xmlNd4.InnerText.Trim, 71, 35)

                                                                                            Else
                                                                                                objParty.PartyName3 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next

                                                                    ' The consignee's address follows the same rules as
                                                                    ' the exporter's: two address lines, then single
                                                                    ' city, region, postal and country fields.
                                                                    Case "cac:AddressLine"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cbc:Line"
                                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                                        objParty.PartyAddress1 = xmlNd4.InnerText.Trim
                                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                        objParty.PartyAddress2 = xmlNd4.InnerText.Trim
                                                                                    End If
                                                                                Case "cbc:CityName"
                                                                                    objParty.CityName = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentityCode"
                                                                                    objParty.CountrySubentityCode = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentity"
                                                                                    objParty.CountrySubentity = xmlNd4.InnerText.Trim
                                                                                Case "cbc:PostalZone"
                                                                                    objParty.PostalZone = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountryCode"
                                                                                    objParty.CountryCode = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                    ' The claimant, type CC, can get its name from
                                                    ' cac:PartyDetail or from cac:ClaimantInformation.
                                                    ' Both write PartyName1 only while it is empty, so
                                                    ' whichever appears first in the XML is kept.
                                                    Case "cac:ClaimantParty"
                                                        'Party Claimant
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CC")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CC"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyDetail"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5
                                                                                            xmlElem6 = xmlNd5.ChildNodes
                                                                                            strInfoType = xmlNd5.Name
                                                                                            ' The claimant's identifier is read from the cbc:ID
                                                                                            ' node itself, one level below
                                                                                            ' cac:PartyIdentification.
                                                                                            If strInfoType.Equals("cbc:ID") Then
                                                                                                objParty.PartyCRNumber = xmlNd5.InnerText.Trim
                                                                                            End If
                                                                                        Next
                                                                                    Case "cac:PartyName"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5
                                                                                            xmlElem6 = xmlNd5.ChildNodes
                                                                                            strInfoType = xmlNd5.Name
                                                                                            If Not strInfoType = "#text" Then
                                                                                                Select Case strInfoType
                                                                                                    Case "cbc:Name"
                                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 50 Then
                                                                                                                objParty.PartyName1 = Mid(xmlNd5.InnerText.Trim, 1, 50)
                                                                                                            Else
                                                                                                                objParty.PartyName1 = xmlNd5.InnerText.Trim
                                                                                                            End If
                                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 50 Then
                                                                                                                objParty.PartyName2 = Mid(xmlNd5.InnerText.Trim, 51, 50)
                                                                                                            Else
                                                                                                                objParty.PartyName2 = xmlNd5.InnerText.Trim
                                                                                                            End If
                                                                                                        End If
                                                                                                End Select
                                                                                            End If
                                                                                        Next

                                                                                End Select

                                                                            End If
                                                                        Next

                                                                    ' Claimant information supplies ICNumber and, when
                                                                    ' no name has been stored yet, a non-empty name into
                                                                    ' PartyName1.
                                                                    Case "cac:ClaimantInformation"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:CodeValue"
                                                                                        objParty.ICNumber = xmlNd4.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 0 Then
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentUpdatePermit.InNonPayment.Parties.Add(objParty)
                                                End Select
                                            End If
                                        Next

                                    ' The licence number is the whole element's InnerText, which
                                    ' joins the text of all its descendants. Blocks after the
                                    ' fourth are still counted but not stored.
                                    Case "cac:Licence"
                                        'Licence
                                        If intLicNum < 5 Then
                                            objInNonPaymentUpdatePermit.InNonPayment.Licences.Add(New Licence)

                                            ' The new entry is addressed as the last item through
                                            ' Count - 1, so it does not depend on a separate index
                                            ' staying in step.
                                            objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).JobNumber = strJobNumber
                                            objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).CRNumber = strCRNumber
                                            objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).UserID = strUserID
                                            objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).IDNumber = xmlNd1.InnerText.Trim
                                            objInNonPaymentUpdatePermit.InNonPayment.Licences(objInNonPaymentUpdatePermit.InNonPayment.Licences.Count - 1).SequenceNumber = intLicNum + 1
                                        End If
                                        intLicNum = intLicNum + 1

                                    ' Up to ten supporting document references are kept, numbered
                                    ' 1 to 10 in document order; later blocks are skipped
                                    ' entirely.
                                    Case "cac:SupportingDocumentReference" 'XML
                                        'Supporting Document Ref
                                        If intDocRefNum < 10 Then
                                            objSupportingDocRef = New SupportingDocRef()
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            objSupportingDocRef.SequenceNumber = intDocRefNum + 1

                                            ' Only the document ID and file name are read; when
                                            ' either repeats, the last value wins.
                                            For Each xmlNd2 As XmlNode In xmlElem2
                                                xmlElem3 = xmlNd2.ChildNodes

                                                strInfoType = xmlNd2.Name
                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:DocumentID"
                                                            objSupportingDocRef.DocumentID = xmlNd2.InnerText.Trim
                                                        Case "cbc:Filename"
                                                            objSupportingDocRef.FileName = xmlNd2.InnerText.Trim
                                                    End Select
                                                End If
                                            Next
                                            objInNonPaymentUpdatePermit.InNonPayment.SupportingDocRefs.Add(objSupportingDocRef)
                                            intDocRefNum = intDocRefNum + 1
                                        End If

                                    ' A new invoice object is created for every invoice block with
                                    ' the job, CR number and user keys, then filled from the child
                                    ' elements before it is added.
                                    Case "cac:Invoice"
                                        'New Invoice Block
                                        objInvoice = New Invoice
                                        objInvoice.JobNumber = strJobNumber
                                        objInvoice.CRNumber = strCRNumber
                                        objInvoice.UserID = strUserID

                                        If intInvNum < 20 Then
                                            For Each xmlNd2 As XmlNode In xmlElem2
                                                xmlElem3 = xmlNd2.ChildNodes

                                                strInfoType = xmlNd2.Name
                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:InvoiceNumber"
                                                            objInvoice.InvoiceNumber = xmlNd2.InnerText.Trim
                                                        Case "cbc:InvoiceDate"
                                                            ' The invoice date uses the first eight characters
                                                            ' as year, month and day.
                                                            objInvoice.InvoiceDate = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)))
                                                        Case "cac:SupplierManufacturerParty"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:CodeValue"
                                                                            objInvoice.SupplierManufacturerCode = xmlNd3.InnerText.Trim
                                                                        ' The first two cbc:Name values fill
                                                                        ' SupplierManufacturerName1 and
                                                                        ' SupplierManufacturerName2 in order, stored in
                                                                        ' full; later names are dropped.
                                                                        Case "cbc:Name"
                                                                            If Len(objInvoice.SupplierManufacturerName1) <= 0 Then
                                                                                objInvoice.SupplierManufacturerName1 = xmlNd3.InnerText.Trim
                                                                            ElseIf Len(objInvoice.SupplierManufacturerName2) <= 0 Then
                                                                                objInvoice.SupplierManufacturerName2 = xmlNd3.InnerText.Trim
                                                                            End If
                                                                    End Select

                                                                End If
                                                            Next
                                                        ' The text of cbc:UnitPriceTermValue is stored in
                                                        ' the UnitPriceTermType property.
                                                        Case "cbc:UnitPriceTermValue"
                                                            objInvoice.UnitPriceTermType = xmlNd2.InnerText.Trim
                                                        Case "cac:TotalInvoiceValue"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        ' The amount is parsed with the current culture. The
                                                                        ' currency is found by scanning every attribute for
                                                                        ' currencyID, so its position among the attributes
                                                                        ' does not matter.
                                                                        Case "cbc:Amount"
                                                                            objInvoice.TotalInvoiceAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes
                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.TotalInvoiceCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next

                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.TotalInvoiceExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                        ' Freight, insurance and other taxable charges share
                                                        ' one layout: an amount with a currencyID attribute,
                                                        ' an exchange rate and a percent, each parsed as
                                                        ' Double into fields of that charge.
                                                        Case "cac:FreightCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInvoice.FreightChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes

                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.FreightChargeCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.FreightChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.FreightChargePercent = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select

                                                                End If
                                                            Next

                                                        Case "cac:InsuranceCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInvoice.InsuranceChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes
                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.InsuranceChargeCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.InsuranceChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                        Case "cbc:ChargePercent"

                                                                            objInvoice.InsuranceChargePercent = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select

                                                                End If
                                                            Next
                                                        Case "cac:OtherTaxableCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInvoice.OtherTaxableChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes
                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.OtherTaxableChargeCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.OtherTaxableChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.OtherTaxableChargePercent = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                    End Select
                                                End If

                                            Next
                                            ' The invoice is added after its children are read;
                                            ' this method assigns no invoice number of its own.
                                            objInNonPaymentUpdatePermit.InNonPayment.Invoices.Add(objInvoice)
                                        End If

                                    ' Up to 50 items are kept. Each is appended at index
                                    ' intItemNum, so the list must hold intItemNum entries
                                    ' beforehand; items after the fiftieth are skipped with all
                                    ' their children.
                                    Case "inp:Item" 'XML
                                        'Item 1
                                        If intItemNum < 50 Then
                                            objInNonPaymentUpdatePermit.InNonPayment.Items.Add(New Item)
                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).JobNumber = strJobNumber
                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CRNumber = strCRNumber
                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).UserID = strUserID

                                            ' Item children fill the item at the current index.
                                            ' Repeating children (descriptions, CASC products,
                                            ' shipping marks) go into the item's own lists,
                                            ' numbered by the per-item counters.
                                            For Each xmlNd2 As XmlNode In xmlElem2
                                                xmlElem3 = xmlNd2.ChildNodes

                                                strInfoType = xmlNd2.Name

                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:ItemSequenceNumeric"
                                                            ' The stored sequence number comes from the XML and
                                                            ' is independent of intItemNum; the child records
                                                            ' below use intItemNum + 1 as their ItemNumber.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).SequenceNumber = Convert.ToInt32(xmlNd2.InnerText.Trim)
                                                        Case "cbc:ItemHarmonizedSystemCode"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).HSCode = xmlNd2.InnerText.Trim
                                                        ' Each goods description becomes a new
                                                        ' ItemDescription of type GDS, and its text is split
                                                        ' into 50-character slices across Description1 to
                                                        ' Description11. A slice is written only when the
                                                        ' text is long enough to reach it. Example: a
                                                        ' 120-character text gives Description1 = characters
                                                        ' 1-50, Description2 = 51-100 and Description3 =
                                                        ' 101-120, leaving the rest empty. Text past
                                                        ' character 550 is not stored.
                                                        Case "cbc:GoodsDescription"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions.Add(New ItemDescription)
                                                            ' The new description is addressed at intDescNum, so
                                                            ' that counter must equal the item's description
                                                            ' count before the add.
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).DescriptionType = "GDS"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).JobNumber = strJobNumber
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).CRNumber = strCRNumber
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).UserID = strUserID
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).ItemNumber = intItemNum + 1

                                                            ' These emptiness tests apply to a description
                                                            ' created a few lines above, so each slice is
                                                            ' decided by the text length alone. SequenceNumber
                                                            ' receives the same value, intDescNum + 1, in every
                                                            ' branch.
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description1) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 50 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description1 = Mid(xmlNd2.InnerText.Trim, 1, 50)
                                                                Else
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description1 = xmlNd2.InnerText.Trim
                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description2) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 51 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description2 = Mid(xmlNd2.InnerText.Trim, 51, 50)

                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description3) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 101 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description3 = Mid(xmlNd2.InnerText.Trim, 101, 50)

                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description4) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 151 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description4 = Mid(xmlNd2.InnerText.Trim, 151, 50)

                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description5) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 201 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description5 = Mid(xmlNd2.InnerText.Trim, 201, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description6) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 251 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description6 = Mid(xmlNd2.InnerText.Trim, 251, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description7) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 301 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description7 = Mid(xmlNd2.InnerText.Trim, 301, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description8) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 351 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description8 = Mid(xmlNd2.InnerText.Trim, 351, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description9) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1
                                                                If Len(xmlNd2.InnerText.Trim) > 401 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description9 = Mid(xmlNd2.InnerText.Trim, 401, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description10) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1
                                                                If Len(xmlNd2.InnerText.Trim) > 451 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description10 = Mid(xmlNd2.InnerText.Trim, 451, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description11) <= 0 Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1
                                                                If Len(xmlNd2.InnerText.Trim) > 501 Then
                                                                    objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description11 = Mid(xmlNd2.InnerText.Trim, 501, 50)

                                                                End If
                                                            End If
                                                            ' Moves to the next description slot of this item.
                                                            intDescNum = intDescNum + 1
                                                        Case "cac:ItemQuantity"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        ' Quantities are parsed as Double. The unit of
                                                                        ' measure is read from the first attribute only, and
                                                                        ' only when it is named unitCode.
                                                                        Case "cbc:HarmonizedSystemQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:TotalDutiableQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).TotalDutiableQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).TotalDutiableUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:DutiableQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).DutiableQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).DutiableUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        ' The alcohol percent is stored as a number with no
                                                                        ' unit.
                                                                        Case "cbc:AlcoholPercent"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).AlcoholPercentQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select

                                                                End If
                                                            Next
                                                        Case "cbc:OriginCountry"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CountryOrigin = xmlNd2.InnerText.Trim
                                                        ' CIF/FOB value and last selling price are plain
                                                        ' numbers; the unit price block carries an amount, a
                                                        ' currency and an exchange rate.
                                                        Case "cac:TransactionValue"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                Select Case strInfoType
                                                                    Case "cbc:ItemCIFFOBValue"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CIFFOBAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:LastSellingPriceValue"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).LastSellingPriceAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cac:UnitPriceValue"
                                                                        For Each xmlNd4 As XmlNode In xmlNd3
                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Amount"
                                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).UnitPriceAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                        ' The currency code is taken from the first
                                                                                        ' attribute only when that attribute is named
                                                                                        ' currencyID.
                                                                                        If xmlNd4.Attributes(0).Name = "currencyID" Then
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).UnitPriceCurrencyCode = xmlNd4.Attributes(0).Value
                                                                                        End If
                                                                                    Case "cbc:ExchangeRate"
                                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).UnitPriceExchangeRate = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                End Select

                                                                            End If
                                                                        Next
                                                                End Select
                                                            Next

                                                        Case "cac:OptionalItemCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem5 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OptionalItemChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes(0).Name = "currencyID" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OptionalItemChargeCurrencyCode = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:ExchangeRate"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                        ' At most five CASC products per item, numbered by
                                                        ' the shared intAC counter. That counter was reset
                                                        ' when the header or cargo section ended and is
                                                        ' reset again at the end of each item.
                                                        Case "cac:CASCProduct"
                                                            'XML
                                                            'CASC Product and Additional CASC ID
                                                            If intAC < 5 Then
                                                                ' The product is built fully and added to the item
                                                                ' only after all its children have been read.
                                                                objItemCASCProduct = New ItemCASCProduct
                                                                objItemCASCProduct.JobNumber = strJobNumber
                                                                objItemCASCProduct.CRNumber = strCRNumber
                                                                objItemCASCProduct.UserID = strUserID
                                                                objItemCASCProduct.ItemNumber = intItemNum + 1
                                                                objItemCASCProduct.SequenceNumber = intAC + 1

                                                                For Each xmlNd3 As XmlNode In xmlElem3
                                                                    xmlElem4 = xmlNd3.ChildNodes

                                                                    strInfoType = xmlNd3.Name
                                                                    If Not strInfoType = "#text" Then
                                                                        Select Case strInfoType
                                                                            Case "cbc:CASCProductCode"
                                                                                objItemCASCProduct.CASCProductCode = xmlNd3.InnerText.Trim
                                                                            ' The quantity is parsed as Double, and its unit
                                                                            ' comes from a first attribute named unitCode.
                                                                            Case "cbc:CASCProductQuantity"
                                                                                objItemCASCProduct.CASCProductQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                                If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                    objItemCASCProduct.CASCProductUOM = xmlNd3.Attributes(0).Value
                                                                                End If
                                                                            ' Up to 50 additional identifications per product.
                                                                            ' Each copies the product code already read, so
                                                                            ' cbc:CASCProductCode must come before this block in
                                                                            ' the product; it also copies the product's sequence
                                                                            ' number and gets its own AdditionalSequenceNumber
                                                                            ' from 1.
                                                                            Case "cac:AdditionalCASCIdentification"
                                                                                If intCASCAddNum < 50 Then
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional)
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).JobNumber = strJobNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CRNumber = strCRNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).UserID = strUserID
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).ItemNumber = intItemNum + 1
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).SequenceNumber = intAC + 1
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).AdditionalSequenceNumber = intCASCAddNum + 1
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCProductCode = objItemCASCProduct.CASCProductCode.Trim
                                                                                    For Each xmlNd4 As XmlNode In xmlElem4
                                                                                        xmlElem5 = xmlNd4.ChildNodes

                                                                                        strInfoType = xmlNd4.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:CASCCodeOne"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCCodeOne = xmlNd4.InnerText.Trim
                                                                                                Case "cbc:CASCCodeTwo"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCCodeTwo = xmlNd4.InnerText.Trim
                                                                                                Case "cbc:CASCCodeThree"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCCodeThree = xmlNd4.InnerText.Trim
                                                                                            End Select
                                                                                        End If

                                                                                    Next
                                                                                    intCASCAddNum = intCASCAddNum + 1
                                                                                End If

                                                                            ' End-use lines are attached to the last additional
                                                                            ' identification added, at index intCASCAddNum - 1.
                                                                            ' This block must therefore follow at least one
                                                                            ' cac:AdditionalCASCIdentification in the same
                                                                            ' product, or the index -1 raises an exception. Only
                                                                            ' the first line is kept in EndUseDescription1.
                                                                            Case "cac:EndUseDescription"
                                                                                For Each xmlNd4 As XmlNode In xmlElem4
                                                                                    strInfoType = xmlNd4.Name
                                                                                    If strInfoType.Equals("cbc:EndUseLine") Then

                                                                                        If Len(objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum - 1).EndUseDescription1) <= 0 Then
                                                                                            objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum - 1).EndUseDescription1 = xmlNd4.InnerText.Trim

                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                        End Select

                                                                    End If
                                                                Next
                                                                ' Additional numbering restarts for the next
                                                                ' product, and intAC moves on so the next product
                                                                ' gets the next sequence number.
                                                                intCASCAddNum = 0
                                                                intAC = intAC + 1
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemCASCProducts.Add(objItemCASCProduct)
                                                            End If

                                                        Case "cbc:BrandName"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).BrandName = xmlNd2.InnerText.Trim
                                                        Case "cbc:ModelDescription"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ModelDescription = xmlNd2.InnerText.Trim
                                                        ' Only the exact text "true" sets the indicator to
                                                        ' "Y". Any other value, including "True" or "false",
                                                        ' leaves it unchanged.
                                                        Case "cbc:DangerousGoodsIndicator"
                                                            If xmlNd2.InnerText.Trim = "true" Then
                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).DangerousGoodsIndicator = "Y"

                                                            End If
                                                        ' Pack quantities are whole numbers, so
                                                        ' Convert.ToInt32 rejects decimal text. Each unit
                                                        ' comes from a first attribute named unitCode.
                                                        Case "cac:PackingDescription"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:OuterPackQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OuterPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OuterPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:InPackQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:InnerPackQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InnerPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InnerPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If

                                                                        Case "cbc:InmostPackQuantity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InmostPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InmostPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                    End Select
                                                                End If
                                                            Next

                                                        ' The 31-mark cap is tested once when the block
                                                        ' starts, not for each mark, so a block that begins
                                                        ' below the cap is read in full. Each
                                                        ' cbc:ShippingMarks becomes one entry numbered from
                                                        ' 1 within the item.
                                                        Case "cac:ShippingMarksInformation"
                                                            If intShipMNum < 31 Then
                                                                For Each xmlNd3 As XmlNode In xmlElem3
                                                                    strInfoType = xmlNd3.Name
                                                                    If Not strInfoType = "#text" Then
                                                                        Select Case strInfoType
                                                                            Case "cbc:ShippingMarks"

                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).JobNumber = strJobNumber
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).CRNumber = strCRNumber
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).UserID = strUserID
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).ItemNumber = intItemNum + 1
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).SequenceNumber = intShipMNum + 1
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).MarksAndNumbers = xmlNd3.InnerText.Trim
                                                                                intShipMNum = intShipMNum + 1

                                                                        End Select

                                                                    End If
                                                                Next

                                                            End If

                                                        ' Lot identification reads three single text fields;
                                                        ' a repeated element keeps the last value.
                                                        Case "cac:LotIdentification"
                                                            For Each xmlNd3 As XmlNode In xmlElem3

                                                                strInfoType = xmlNd3.Name
                                                                Select Case strInfoType
                                                                    Case "cbc:CurrentLotNumber"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CurrentLotNumber = xmlNd3.InnerText.Trim
                                                                    Case "cbc:PreviousLotNumber"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).PreviousLotNumber = xmlNd3.InnerText.Trim
                                                                    Case "cbc:Marking"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).Marking = xmlNd3.InnerText.Trim

                                                                End Select

                                                            Next

                                                        ' House bill numbers and the item's invoice number
                                                        ' are stored as trimmed text.
                                                        Case "cbc:InHAWBHUCRHBLNumber"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).InHAWBHUCRHBLNumber = xmlNd2.InnerText.Trim
                                                        Case "cbc:OutHAWBHUCRHBLNumber"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OutHAWBHUCRHBLNumber = xmlNd2.InnerText.Trim
                                                        Case "cbc:ItemInvoiceNumber"
                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ItemInvoiceNumber = xmlNd2.InnerText.Trim

                                                        Case "cac:MotorVehicle"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        ' Engine capacity is a Double with its unit from a
                                                                        ' first attribute named unitCode. The original
                                                                        ' registration date uses the first eight characters
                                                                        ' as year, month and day.
                                                                        Case "cbc:EngineCapacity"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).EngineCapacityValue = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).EngineCapacityCode = xmlNd3.Attributes(0).Value
                                                                            End If

                                                                        Case "cbc:OriginalRegistrationDate"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OriginalRegistrationDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))

                                                                    End Select
                                                                End If
                                                            Next
                                                        ' Tariff children fill the item's preferential code
                                                        ' and its tax and duty fields; each tax kind has its
                                                        ' own block.
                                                        Case "cac:Tariff"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        ' The element name is matched exactly as spelled
                                                                        ' here, and its value goes to PreferentialCode.
                                                                        Case "cbc:PerferentialCode"
                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).PreferentialCode = xmlNd3.InnerText.Trim
                                                                        Case "cac:GoodsAndServicesTax"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        ' The tax percent is parsed as a whole number, so
                                                                                        ' decimal text such as "7.5" raises FormatException.
                                                                                        ' The tax amount is parsed as Double.
                                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).GoodsServicesTaxPercent = Convert.ToInt32(xmlNd4.InnerText.Trim)
                                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).GoodsServicesTaxAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                    End Select

                                                                                End If
                                                                            Next

                                                                        ' Excise duty, customs duty and other tax share one
                                                                        ' layout of rate, rate unit and amount, each stored
                                                                        ' in separate fields for its kind.
                                                                        Case "cac:ExciseDuty"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:DutyRate"

                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ExciseDutyRateValue = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                        Case "cbc:DutyRateUnit"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ExciseDutyRateUOM = xmlNd4.InnerText.Trim

                                                                                        Case "cbc:DutyAmount"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).ExciseDutyRateAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                    End Select

                                                                                End If
                                                                            Next

                                                                        Case "cac:CustomsDuty"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:DutyRate"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CustomsDutyRateValue = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                        Case "cbc:DutyRateUnit"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CustomsDutyRateUOM = xmlNd4.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).CustomsDutyRateAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                    End Select

                                                                                End If
                                                                            Next

                                                                        Case "cac:OtherTax"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:DutyRate"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OtherTaxRateValue = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                        Case "cbc:DutyRateUnit"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OtherTaxRateUOM = xmlNd4.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            objInNonPaymentUpdatePermit.InNonPayment.Items(intItemNum).OtherTaxAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next

                                                                    End Select
                                                                End If
                                                            Next
                                                    End Select
                                                End If
                                            Next
                                            ' All per-item counters go back to 0 before the next
                                            ' item, and intItemNum advances so the next item is
                                            ' appended at the next index.
                                            intAC = 0
                                            intCASCAddNum = 0
                                            intShipMNum = 0
                                            intDescNum = 0
                                            intItemNum = intItemNum + 1
                                        End If

                                    ' Summary fields are single values. Each numeric one is parsed
                                    ' with the current culture, and unit codes come from a first
                                    ' attribute named unitCode.
                                    Case "inp:Summary" 'XML
                                        'Summary
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    ' NumberOfItems is stored as sent; it is not
                                                    ' compared with the number of items actually read.
                                                    Case "cbc:NumberOfItems"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.NumberOfItems = Convert.ToInt32(xmlNd2.InnerText.Trim)
                                                    Case "cbc:TotalCIFFOBValue"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNd2.InnerText.Trim)
                                                    Case "cbc:TotalOuterPack"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNd2.InnerText.Trim)
                                                        If xmlNd2.Attributes.Count > 0 AndAlso xmlNd2.Attributes(0).Name = "unitCode" Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalOuterPackUOM = xmlNd2.Attributes(0).Value

                                                        End If
                                                    Case "cbc:TotalGrossWeight"
                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNd2.InnerText.Trim)
                                                        If xmlNd2.Attributes.Count > 0 AndAlso xmlNd2.Attributes(0).Name = "unitCode" Then
                                                            objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGrossWeightUOM = xmlNd2.Attributes(0).Value
                                                        End If
                                                    ' The tax totals are taken as sent; this method does
                                                    ' not compute them from the item values.
                                                    Case "cac:TotalTariff"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            strInfoType = xmlNd3.Name

                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:TotalGoodsAndServicesTaxAmount"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalGoodsServicesTaxAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalExciseDutyAmount"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalExciseDutyAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalCustomsDutyAmount"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalCustomsDutyAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalOtherTaxAmount"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalOtherTaxAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalAmountPayable"
                                                                        objInNonPaymentUpdatePermit.InNonPayment.Summary.TotalAmountPayable = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                End Select
                                                            End If
                                                        Next
                                                End Select
                                            End If
                                        Next
                                End Select
                            End If
                        Next
                        ' Resets counters after the declaration so that another declaration block
                        ' would index its lists from 0 again.
                        intAC = 0
                        intInvNum = 0
                        intItemNum = 0
                    ' These two timestamps stay in local variables. They are applied to the
                    ' message record only after the permit object has been saved.
                    Case "cac:OriginalDateDetails"
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' Each timestamp needs at least fourteen characters laid out as
                                ' year, month, day, hour, minute and second. CInt raises
                                ' InvalidCastException on non-digit text, and shorter text raises
                                ' ArgumentOutOfRangeException.
                                Case "cbc:DateReceived" : dtmReceive = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:DateSubmitted" : dtmSubmit = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                            End Select
                        Next
                    ' The permit record gets the same three keys as every other child record
                    ' before its fields are read.
                    Case "cac:Permit"
                        objInNonPaymentUpdatePermit.Permit.JobNumber = strJobNumber
                        objInNonPaymentUpdatePermit.Permit.CRNumber = strCRNumber
                        objInNonPaymentUpdatePermit.Permit.UserID = strUserID
                        For Each element1 As XmlNode In xmlname2
                            Dim xmlname3 As XmlNodeList = element1.ChildNodes
                            objValue = Trim(element1.Name)
                            Select Case Trim(element1.Name)
                                ' The permit number is written to both the permit and the update
                                ' part. When cac:Permit is read after cac:Update, it replaces any
                                ' cbc:UpdatePermitNumber read there.
                                Case "cbc:PermitNumber"
                                    objInNonPaymentUpdatePermit.Permit.PermitNumber = Trim(element1.InnerText)
                                    objInNonPaymentUpdatePermit.UpdateInNonPayment.UpdatePermitNumber = Trim(element1.InnerText)
                                Case "cbc:CertificateNumber" : objInNonPaymentUpdatePermit.Permit.CertificateNumber = Trim(element1.InnerText)
                                ' The approval date keeps only year, month and day from the first
                                ' eight characters.
                                Case "cbc:PermitApprovalDate" : objInNonPaymentUpdatePermit.Permit.PermitApprovalDate = New Date(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)))
                                Case "cbc:OriginalApprovalDatetime" : objInNonPaymentUpdatePermit.Permit.OriginalApprovalDate = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                ' The validity period gives start and end dates, each cut from the
                                ' first eight characters.
                                Case "cac:PermitValidityPeriod"
                                    For Each Element2 As XmlNode In xmlname3
                                        objValue = Trim(Element2.Name)
                                        Select Case Trim(Element2.Name)
                                            Case "cbc:StartDate" : objInNonPaymentUpdatePermit.Permit.PermitValidityStartDate = New Date(CInt(Trim(Element2.InnerText).Substring(0, 4)), CInt(Trim(Element2.InnerText).Substring(4, 2)), CInt(Trim(Element2.InnerText).Substring(6, 2)))
                                            Case "cbc:EndDate" : objInNonPaymentUpdatePermit.Permit.PermitValidityEndDate = New Date(CInt(Trim(Element2.InnerText).Substring(0, 4)), CInt(Trim(Element2.InnerText).Substring(4, 2)), CInt(Trim(Element2.InnerText).Substring(6, 2)))
                                        End Select
                                    Next
                                Case "cbc:CAApprovalDatetime" : objInNonPaymentUpdatePermit.Permit.CAApprovalDateTime = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                ' The approval date-time sets both PermitApprovalDateTime and the
                                ' date-only PermitApprovalDate from the same text. Whichever of
                                ' cbc:PermitApprovalDate and this element is read later decides
                                ' the date field.
                                Case "cbc:PermitApprovalDatetime"
                                    objInNonPaymentUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)), CInt(Trim(element1.InnerText).Substring(8, 2)), CInt(Trim(element1.InnerText).Substring(10, 2)), CInt(Trim(element1.InnerText).Substring(12, 2)), DateTimeKind.Local)
                                    objInNonPaymentUpdatePermit.Permit.PermitApprovalDate = New Date(CInt(Trim(element1.InnerText).Substring(0, 4)), CInt(Trim(element1.InnerText).Substring(4, 2)), CInt(Trim(element1.InnerText).Substring(6, 2)))
                                ' Up to 20 CA conditions are kept, each with type CAA and a
                                ' sequence number from 1. Agency, condition code and description
                                ' are read from its children.
                                Case "cac:CAApprovalCondition"
                                    If intHeaderRemarkCount < 20 Then
                                        objInNonPaymentUpdatePermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).JobNumber = strJobNumber
                                        objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).CRNumber = strCRNumber
                                        objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).UserID = strUserID
                                        objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).SequenceNumber = intHeaderRemarkCount + 1
                                        objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionType = "CAA"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                Case "cbc:AgencyCode" : objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionDescription" : objInNonPaymentUpdatePermit.Permit.CAApprovalConditions(intHeaderRemarkCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        intHeaderRemarkCount = intHeaderRemarkCount + 1
                                    End If
                                ' SC conditions are held in their own list with their own counter
                                ' and the same 20-entry cap.
                                Case "cac:SCApprovalCondition"
                                    If intShippingMarkCount < 20 Then
                                        objInNonPaymentUpdatePermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
                                        objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).JobNumber = strJobNumber
                                        objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).CRNumber = strCRNumber
                                        objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).UserID = strUserID
                                        objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).SequenceNumber = intShippingMarkCount + 1
                                        objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionType = "CAA"
                                        For Each Element2 As XmlNode In xmlname3
                                            objValue = Trim(Element2.Name)
                                            Select Case Trim(Element2.Name)
                                                Case "cbc:AgencyCode" : objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).AgencyCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionCode" : objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionCode = Trim(Element2.InnerText)
                                                Case "cbc:ConditionDescription" : objInNonPaymentUpdatePermit.Permit.SCApprovalConditions(intShippingMarkCount).ConditionCodeDescription1 = Trim(Element2.InnerText)
                                            End Select
                                        Next
                                        intShippingMarkCount = intShippingMarkCount + 1
                                    End If

                            End Select
                        Next
                        ' Only the CA condition counter is reset here.
                        intHeaderRemarkCount = 0
                End Select
            End If
        Next
        ' Saves the whole filled permit object in one call after every section has been read.
        ' Nothing earlier in the method writes to storage, so a parse exception leaves nothing
        ' saved.
        objInNonPaymentUpdatePermit.Update()

        ' The message record for this job is reloaded by key with message type INPUPT, so its
        ' stored fields are kept and only those set below change.
        objResultTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objResultTradeNetMessage.MessageType = "INPUPT"
        ' The record must be loaded before the fields below are set; otherwise the update would
        ' save an object that holds only the keys and these values.
        objResultTradeNetMessage.LoadRecord()
        ' Comparing a DateTime with Nothing tests for the default value, which dtmSubmit still
        ' holds when no cbc:DateSubmitted was read. The MinDate constant is stored in that case.
        If dtmSubmit = Nothing Then
            objResultTradeNetMessage.DateSubmitted = CalnoRix.Utilities.CalnoRixConstant.MinDate
        Else
            objResultTradeNetMessage.DateSubmitted = dtmSubmit
        End If
        objResultTradeNetMessage.PermitPrintIndicator = objResultTradeNetMessage.PermitPrintIndicator
        ' The received time is copied as read, including the default DateTime when no
        ' cbc:DateReceived was present.
        objResultTradeNetMessage.DateReceived = dtmReceive
        ' The status is set to "R" before the record is saved.
        objResultTradeNetMessage.MessageStatus = "R"
        objResultTradeNetMessage.Update()

        ' The header record is reloaded under the same keys and message type and saved again.
        objHeader = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "INPUPT"
        objHeader.LoadRecord()
        objHeader.Update()
        ' The audit entry records the archive save, with the job number and message type joined as
        ' job/INPUPT.
        objReports = New CalnoRix.Reports.Reports
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", String.Concat("Save Document References : ", strJobNumber, "/INPUPT"))
        objReports = Nothing

        ' Returns the reloaded and updated message record. The filled permit comes back to the
        ' caller through the ByRef argument.
        Return objResultTradeNetMessage
    End Function
#End Region

End Class
