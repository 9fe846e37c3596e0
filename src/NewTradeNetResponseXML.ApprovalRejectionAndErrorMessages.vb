' Turns the body of an incoming approval, rejection or error response into stored status records,
' then marks the matching outbound message as received. Each of the three functions stamps the
' caller's job, CR and user identifiers onto the message object. It then walks the sibling
' elements in xmlBase2 once, copies recognised values into the header, status header and a list of
' StatusMessage entries, and calls Update on the message object. Next it loads the TradeNetMessage
' record keyed by job, CR, user and message type, sets its received fields, saves it, writes an
' audit trail entry through Reports and returns that record. Elements are matched by exact
' qualified name, so the "cbc:" and "cac:" prefixes in the incoming document must equal the
' literals here.
Imports System.Xml
Imports CalnoRix.Reports

Imports TradEPermit.UC

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Fills objApprovalMessage from the approval body and returns the stored STATUS
    ''' TradeNetMessage after marking it received. Only DeclarantID is stamped on the header up
    ''' front; job, CR and user reach each StatusMessage when its condition element is read.
    ''' </summary>
    Private Shared Function saveApprovalMessage(ByRef objApprovalMessage As TradEPermit.UC.ApprovalMessage, _
                                                ByVal strJobNumber As String, _
                                                ByVal strCRNumber As String, _
                                                ByVal strUserID As String, _
                                                ByVal strRecipientID As String, _
                                                ByVal xmlBase2 As XmlNodeList _
                                                ) As TradEPermit.UC.TradeNetMessage

        ' Zero-based index of the StatusMessage being filled, which also gives that entry its
        ' 1-based SequenceNumber. It assumes StatusMessages is empty on entry, so the item just
        ' added sits at this index.
        Dim lngSector As Integer = 0
        Dim objReportWriter As Reports
        Dim objTradeNetMessage As TradeNetMessage
        Dim strNodeName As String
        Dim xmlCentre2Nodes As XmlNodeList
        Dim xmlNode2 As XmlNode
        Dim xmlNode3 As XmlNode
        Dim dtmReceive As Date

        objApprovalMessage.Header.DeclarantID = strRecipientID

        ' Walks the direct children of the body once, in document order. Whitespace text nodes and
        ' any element not named below are skipped without error, and a repeated single-value
        ' element overwrites the earlier value.
        For Each xmlNode2 In xmlBase2

            xmlCentre2Nodes = xmlNode2.ChildNodes
            strNodeName = xmlNode2.Name
            Select Case strNodeName
                Case "#text"
                    '<<<---------------------end ignore---------------------->>>
                Case "cbc:MessageReference"
                    objApprovalMessage.Header.MessageReference = xmlNode2.InnerText.Trim
                ' The unique reference is split across three child elements; if one is missing,
                ' the matching header field keeps whatever value it already had.
                Case "cac:UniqueReferenceNumber"
                    For Each xmlNode3 In xmlCentre2Nodes
                        strNodeName = xmlNode3.Name
                        Select Case strNodeName
                            Case "#text"
                                '<<<---------------------end ignore---------------------->>>
                            Case "cbc:ID"
                                objApprovalMessage.Header.UCRID = xmlNode3.InnerText.Trim
                            Case "cbc:Date"
                                objApprovalMessage.Header.UCRDate = xmlNode3.InnerText.Trim
                            Case "cbc:SequenceNumeric"
                                objApprovalMessage.Header.UCRSequence = xmlNode3.InnerText.Trim
                            Case Else
                                '<<<---------------------end else/case---------------------->>>
                        End Select
                    Next xmlNode3
                Case "cbc:IssuingAuthorityID"
                    objApprovalMessage.Header.IssuingAuthorityID = xmlNode2.InnerText.Trim
                Case "cbc:CommonAccessReference"
                    ' The same text becomes the message type on both the embedded TradeNetMessage
                    ' and the header.
                    objApprovalMessage.TradeNetMessage.MessageType = xmlNode2.InnerText.Trim
                    objApprovalMessage.Header.MessageType = xmlNode2.InnerText.Trim
                Case "cbc:StatusType"
                    objApprovalMessage.StatusHeader.StatusType = xmlNode2.InnerText.Trim
                Case "cbc:PermitNumber"
                    objApprovalMessage.StatusHeader.PermitNumber = xmlNode2.InnerText.Trim
                ' Each condition element becomes one new StatusMessage carrying the caller's job,
                ' CR and user identifiers; for example, the third condition is written at index 2
                ' with SequenceNumber 3.
                Case "cac:ApprovalCondition"
                    objApprovalMessage.StatusMessages.Add(New StatusMessage)
                    objApprovalMessage.StatusMessages(lngSector).JobNumber = strJobNumber
                    objApprovalMessage.StatusMessages(lngSector).CRNumber = strCRNumber
                    objApprovalMessage.StatusMessages(lngSector).UserID = strUserID
                    objApprovalMessage.StatusMessages(lngSector).SequenceNumber = lngSector + 1
                    For Each xmlNode3 In xmlCentre2Nodes
                        strNodeName = xmlNode3.Name
                        Select Case strNodeName
                            Case "#text"
                                '<<<---------------------end ignore---------------------->>>
                            Case "cbc:ConditionCode"
                                objApprovalMessage.StatusMessages(lngSector).ConditionCode = xmlNode3.InnerText.Trim
                            Case "cbc:FreeText"
                                ' Free text fills the first description slot whose length is still
                                ' zero, and Len treats Nothing as zero. With texts A, B and C,
                                ' Description1 gets A, Description2 gets B and C is dropped. An
                                ' empty first text leaves Description1 free for the next one.
                                If Len(objApprovalMessage.StatusMessages(lngSector).MessageDescription1) = 0 Then
                                    objApprovalMessage.StatusMessages(lngSector).MessageDescription1 = xmlNode3.InnerText.Trim
                                ElseIf Len(objApprovalMessage.StatusMessages(lngSector).MessageDescription2) = 0 Then
                                    objApprovalMessage.StatusMessages(lngSector).MessageDescription2 = xmlNode3.InnerText.Trim
                                End If
                            Case Else
                                '<<<---------------------end else/case---------------------->>>
                        End Select
                    Next xmlNode3
                    ' Advances only after all children are read, so every code and text inside one
                    ' condition element lands on the same entry.
                    lngSector = lngSector + 1
                Case Else
                    '<<<---------------------end else/case---------------------->>>
            End Select

        Next xmlNode2

        lngSector = 0

        ' Saves the parsed message before the TradeNetMessage record is touched; if this throws,
        ' the record stays unchanged and no audit entry is written.
        objApprovalMessage.Update()

        ' Opens the outbound record with message type STATUS for this job, CR and user; after
        ' LoadRecord, only the fields set below are replaced before saving.
        objTradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, "STATUS", True)
        objTradeNetMessage.LoadRecord()
        ' DateSubmitted is read and written back unchanged, so it keeps the loaded value while the
        ' other fields are replaced.
        dtmReceive = objTradeNetMessage.DateSubmitted
        'load from DB and save (activate)
        objTradeNetMessage.DateSubmitted = dtmReceive
        objTradeNetMessage.PermitPrintIndicator = True
        ' DateReceived takes the local clock time at the moment of saving, not any time from the
        ' incoming document.
        objTradeNetMessage.DateReceived = Date.Now
        objTradeNetMessage.MessageStatus = "R"
        objTradeNetMessage.MessageType = "STATUS"
        ' The approval path sets document status A, the rejection path sets R, and the error path
        ' leaves this field as loaded.
        objTradeNetMessage.DocumentStatus = "A"
        objTradeNetMessage.Update()

        objReportWriter = New Reports
        ' The audit text ends in the job number and STATUSA, matching the document status set
        ' above.
        Call objReportWriter.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "STATUSA")
        objReportWriter = Nothing

        ' Returns the updated record, not the approval message object, which the caller already
        ' holds through its own reference.
        saveApprovalMessage = objTradeNetMessage

    End Function

    ''' <summary>
    ''' Follows the same flow as the approval save, but for rejections: each RejectionDetail becomes
    ''' a StatusMessage, and the STATUS record is saved with document status R.
    ''' </summary>
    Private Shared Function saveRejectionMessage(ByRef objRejectionMessage As TradEPermit.UC.RejectionMessage, _
                                                ByVal strJobNumber As String, _
                                                ByVal strCRNumber As String, _
                                                ByVal strUserID As String, _
                                                ByVal strRecipientID As String, _
                                                ByVal xmlBase2 As XmlNodeList _
                                                ) As TradEPermit.UC.TradeNetMessage


        ' Indexes StatusMessage the same way as the approval path, assuming the list starts empty.
        Dim lngSector As Integer = 0
        Dim objReportWriter As CalnoRix.Reports.Reports
        Dim objTradeNetMessage As TradeNetMessage
        Dim strNodeName As String
        Dim xmlCentre2Nodes As XmlNodeList
        Dim xmlNode2 As XmlNode
        Dim xmlNode3 As XmlNode
        Dim dtmReceive As Date

        ' Unlike the approval path, both the header and the status header receive the job, CR and
        ' user identifiers before any XML is read, so these are set even when the body has no
        ' matching elements.
        objRejectionMessage.Header.DeclarantID = strRecipientID
        objRejectionMessage.Header.JobNumber = strJobNumber
        objRejectionMessage.Header.CRNumber = strCRNumber
        objRejectionMessage.Header.UserID = strUserID

        objRejectionMessage.StatusHeader.JobNumber = strJobNumber
        objRejectionMessage.StatusHeader.CRNumber = strCRNumber
        objRejectionMessage.StatusHeader.UserID = strUserID

        For Each xmlNode2 In xmlBase2

            xmlCentre2Nodes = xmlNode2.ChildNodes
            strNodeName = xmlNode2.Name
            Select Case strNodeName
                Case "#text"
                    '<<<---------------------end ignore---------------------->>>
                Case "cbc:MessageReference"
                    objRejectionMessage.Header.MessageReference = xmlNode2.InnerText.Trim
                Case "cac:UniqueReferenceNumber"
                    For Each xmlNode3 In xmlCentre2Nodes
                        strNodeName = xmlNode3.Name
                        Select Case strNodeName
                            Case "#text"
                                '<<<---------------------end ignore---------------------->>>
                            Case "cbc:ID"
                                objRejectionMessage.Header.UCRID = xmlNode3.InnerText.Trim
                            Case "cbc:Date"
                                objRejectionMessage.Header.UCRDate = xmlNode3.InnerText.Trim
                            Case "cbc:SequenceNumeric"
                                objRejectionMessage.Header.UCRSequence = xmlNode3.InnerText.Trim
                            Case Else
                                '<<<---------------------end else/case---------------------->>>
                        End Select
                    Next xmlNode3
                Case "cbc:IssuingAuthorityID"
                    objRejectionMessage.Header.IssuingAuthorityID = xmlNode2.InnerText.Trim
                Case "cbc:CommonAccessReference"
                    objRejectionMessage.TradeNetMessage.MessageType = xmlNode2.InnerText.Trim
                    objRejectionMessage.Header.MessageType = xmlNode2.InnerText.Trim
                Case "cbc:StatusType"
                    objRejectionMessage.StatusHeader.StatusType = xmlNode2.InnerText.Trim
                Case "cbc:PermitNumber"
                    objRejectionMessage.StatusHeader.PermitNumber = xmlNode2.InnerText.Trim
                ' Each rejection detail adds one entry; for instance, the first detail is index 0
                ' with SequenceNumber 1.
                Case "cac:RejectionDetail"
                    objRejectionMessage.StatusMessage.Add(New StatusMessage)
                    objRejectionMessage.StatusMessage(lngSector).JobNumber = strJobNumber
                    objRejectionMessage.StatusMessage(lngSector).CRNumber = strCRNumber
                    objRejectionMessage.StatusMessage(lngSector).UserID = strUserID
                    objRejectionMessage.StatusMessage(lngSector).SequenceNumber = lngSector + 1
                    For Each xmlNode3 In xmlCentre2Nodes
                        strNodeName = xmlNode3.Name
                        Select Case strNodeName
                            Case "#text"
                                '<<<---------------------end ignore---------------------->>>
                            Case "cbc:ErrorID"
                                objRejectionMessage.StatusMessage(lngSector).ErrorID = xmlNode3.InnerText.Trim
                            Case "cbc:ErrorDescription"
                                ' Descriptions follow the same two-slot rule as approval free
                                ' text: the first two texts are kept and any later ones are
                                ' dropped.
                                If Len(objRejectionMessage.StatusMessage(lngSector).MessageDescription1) = 0 Then
                                    objRejectionMessage.StatusMessage(lngSector).MessageDescription1 = xmlNode3.InnerText.Trim
                                ElseIf Len(objRejectionMessage.StatusMessage(lngSector).MessageDescription2) = 0 Then
                                    objRejectionMessage.StatusMessage(lngSector).MessageDescription2 = xmlNode3.InnerText.Trim
                                End If
                            Case "cbc:ErrorSequenceNumeric"
                                ' An empty or whitespace-only sequence leaves ErrorSequence as it
                                ' was, and " 12 " is trimmed and stored as 12. Non-numeric text
                                ' makes Convert.ToInt32 throw, which ends the save before either
                                ' Update call.
                                If xmlNode3.InnerText.Trim.Length <> 0 Then
                                    objRejectionMessage.StatusMessage(lngSector).ErrorSequence = Convert.ToInt32(xmlNode3.InnerText.Trim)
                                End If
                            Case Else
                                '<<<---------------------end else/case---------------------->>>
                        End Select
                    Next xmlNode3
                    lngSector = lngSector + 1
                Case Else
                    '<<<---------------------end else/case---------------------->>>
            End Select

        Next xmlNode2

        lngSector = 0

        objRejectionMessage.Update()

        objTradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, "STATUS", True)
        objTradeNetMessage.LoadRecord()
        dtmReceive = objTradeNetMessage.DateSubmitted
        'load from DB and save (activate)
        objTradeNetMessage.DateSubmitted = dtmReceive
        objTradeNetMessage.PermitPrintIndicator = True
        objTradeNetMessage.DateReceived = Date.Now
        objTradeNetMessage.MessageStatus = "R"
        objTradeNetMessage.MessageType = "STATUS"
        ' Document status R is the one value in this path that differs from the approval record
        ' update, which sets A.
        objTradeNetMessage.DocumentStatus = "R"
        objTradeNetMessage.Update()

        objReportWriter = New Reports
        ' Logged as STATUSR, so the audit entries for approvals and rejections differ only in
        ' their last letter.
        Call objReportWriter.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "STATUSR")
        objReportWriter = Nothing

        saveRejectionMessage = objTradeNetMessage

    End Function

    ''' <summary>
    ''' Parses an error response into objErrorMessage, storing each ErrorDetail as a StatusMessage
    ''' with its trace lines as StatusMessageDetail children, then saves and audits the ERRORM
    ''' record. There are no cases for issuing authority, status type or permit number, so those
    ''' elements are ignored here.
    ''' </summary>
    Private Shared Function saveErrorMessage(ByRef objErrorMessage As TradEPermit.UC.ErrorMessage, _
                                             ByVal strJobNumber As String, _
                                             ByVal strCRNumber As String, _
                                             ByVal strUserID As String, _
                                             ByVal strRecipientID As String, _
                                             ByVal xmlBase2 As XmlNodeList _
                                             ) As TradEPermit.UC.TradeNetMessage

        Dim lngSector As Integer = 0
        ' Zero-based index of the trace detail within the current ErrorDetail, used both to
        ' address the detail just added and to derive its 1-based SequenceNumber.
        Dim lngSector2 As Integer = 0
        Dim objReportWriter As CalnoRix.Reports.Reports
        Dim objTradeNetMessage As TradeNetMessage
        Dim strNodeName As String
        Dim xmlCentre2Nodes As XmlNodeList
        Dim xmlNode2 As XmlNode
        Dim xmlNode3 As XmlNode
        Dim dtmReceive As Date

        ' Only the header is stamped here; no status header is touched on this path.
        objErrorMessage.Header.DeclarantID = strRecipientID
        objErrorMessage.Header.JobNumber = strJobNumber
        objErrorMessage.Header.CRNumber = strCRNumber
        objErrorMessage.Header.UserID = strUserID

        For Each xmlNode2 In xmlBase2

            xmlCentre2Nodes = xmlNode2.ChildNodes
            strNodeName = xmlNode2.Name
            Select Case strNodeName
                Case "#text"
                    '<<<---------------------end ignore---------------------->>>
                Case "cbc:MessageReference"
                    objErrorMessage.Header.MessageReference = xmlNode2.InnerText.Trim
                Case "cac:UniqueReferenceNumber"
                    For Each xmlNode3 In xmlCentre2Nodes
                        strNodeName = xmlNode3.Name
                        Select Case strNodeName
                            Case "#text"
                                '<<<---------------------end ignore---------------------->>>
                            Case "cbc:ID"
                                objErrorMessage.Header.UCRID = xmlNode3.InnerText.Trim
                            Case "cbc:Date"
                                objErrorMessage.Header.UCRDate = xmlNode3.InnerText.Trim
                            Case "cbc:SequenceNumeric"
                                objErrorMessage.Header.UCRSequence = xmlNode3.InnerText.Trim
                            Case Else
                                '<<<---------------------end else/case---------------------->>>
                        End Select
                    Next xmlNode3
                Case "cbc:CommonAccessReference"
                    objErrorMessage.TradeNetMessage.MessageType = xmlNode2.InnerText.Trim
                    objErrorMessage.Header.MessageType = xmlNode2.InnerText.Trim
                Case "cac:ErrorDetail"
                    objErrorMessage.StatusMessage.Add(New StatusMessage)
                    objErrorMessage.StatusMessage(lngSector).JobNumber = strJobNumber
                    objErrorMessage.StatusMessage(lngSector).CRNumber = strCRNumber
                    objErrorMessage.StatusMessage(lngSector).UserID = strUserID
                    objErrorMessage.StatusMessage(lngSector).SequenceNumber = lngSector + 1
                    For Each xmlNode3 In xmlCentre2Nodes
                        strNodeName = xmlNode3.Name
                        Select Case strNodeName
                            Case "#text"
                                '<<<---------------------end ignore---------------------->>>
                            Case "cbc:ErrorCode"
                                objErrorMessage.StatusMessage(lngSector).ErrorID = xmlNode3.InnerText.Trim
                            Case "cbc:ErrorDescription"
                                ' Only the first description is kept, and Description2 is not
                                ' filled on this path, so a second description is dropped.
                                If Len(objErrorMessage.StatusMessage(lngSector).MessageDescription1) = 0 Then
                                    objErrorMessage.StatusMessage(lngSector).MessageDescription1 = xmlNode3.InnerText.Trim
                                End If
                            Case "cbc:ErrorTrace"
                                ' Each trace adds a detail whose ErrorID is the 1-based position
                                ' of its parent ErrorDetail and whose SequenceNumber is its
                                ' position among that parent's traces. For example, a second
                                ' ErrorDetail with two traces gives details with ErrorID 2 and
                                ' sequences 1 and 2. Indexing by lngSector2 assumes the new
                                ' StatusMessage starts with no details.
                                objErrorMessage.StatusMessage(lngSector).StatusMessageDetails.Add(New StatusMessageDetail(strJobNumber, strCRNumber, strUserID, 0, False))
                                objErrorMessage.StatusMessage(lngSector).StatusMessageDetails(lngSector2).ErrorTrace = xmlNode3.InnerText.Trim
                                objErrorMessage.StatusMessage(lngSector).StatusMessageDetails(lngSector2).ErrorID = lngSector + 1
                                objErrorMessage.StatusMessage(lngSector).StatusMessageDetails(lngSector2).SequenceNumber = lngSector2 + 1
                                lngSector2 = lngSector2 + 1
                            Case Else
                                '<<<---------------------end else/case---------------------->>>
                        End Select
                    Next xmlNode3
                    lngSector = lngSector + 1
                Case Else
                    '<<<---------------------end else/case---------------------->>>
            End Select
            ' Runs after every top-level node, including skipped whitespace, so trace numbering
            ' restarts at 1 for each ErrorDetail and never carries over from the previous one.
            lngSector2 = 0

        Next xmlNode2

        lngSector = 0

        objErrorMessage.Update()

        ' The record is opened with message type ERRORM, where the approval and rejection paths
        ' use STATUS.
        objTradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, "ERRORM", True)
        objTradeNetMessage.LoadRecord()
        dtmReceive = objTradeNetMessage.DateSubmitted
        'load from DB and save (activate)
        objTradeNetMessage.DateSubmitted = dtmReceive
        objTradeNetMessage.PermitPrintIndicator = True
        objTradeNetMessage.DateReceived = Date.Now
        objTradeNetMessage.MessageStatus = "R"
        objTradeNetMessage.MessageType = "ERRORM"
        ' No DocumentStatus is set here, so the record keeps the value it was loaded with.
        objTradeNetMessage.Update()

        objReportWriter = New Reports
        Call objReportWriter.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "ERRORM")
        objReportWriter = Nothing

        ' Returns the saved ERRORM record to the caller.
        saveErrorMessage = objTradeNetMessage

    End Function


End Class
