' Turns a parsed response into stored records. Each of the three functions walks a flat list of
' XML nodes, copies header values and repeated detail elements into the message object the caller
' passes in, and saves it with Update. It then loads the job's TradeNetMessage row, keyed by job
' number, CR number, user ID and a fixed type, and writes the parsed dates and fixed status codes
' to it. Finally it saves that row and records an audit-trail entry. Approval and rejection use a
' "STATUS" row and differ only in the DocumentStatus they write; error responses use an "ERRORM"
' row, which is what the caller gets back.
Imports System.Xml
Imports CalnoRix.Reports
Imports CalnoRix.Utilities

Imports TradEConnectShared

Imports TradEConnectDC
Imports TradEPermit.UC

Imports System.Data.SQLite

Partial Public Class NewTradeNetResponseXML
    ''' <summary>
    ''' Fills the approval message from xmlBase2 by matching each node's prefixed name, such as
    ''' "cbc:PermitNumber", so the same element under another prefix is not recognised. Unknown
    ''' names, and non-text nodes other than "#text" such as comments, fall through every Case
    ''' unchanged. A repeated single-value element overwrites the earlier one, so the last
    ''' occurrence wins. Only DeclarantID is stamped from the arguments here; job, CR and user IDs
    ''' reach the record only through each StatusMessage added below.
    ''' </summary>
    Private Shared Function saveArchiveApprovalMessage(ByRef objApprovalMessage As TradEPermit.UC.ApprovalMessage, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, _
                                                       ByVal strRecipientID As String, _
                                                       ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        Dim xmlParent As XmlNode
        Dim xmlFirstChild As XmlNode
        Dim strName As String
        Dim dteDateReceived As Date
        Dim dteDateSubmitted As Date
        Dim xmlChildNode As XmlNodeList
        ' intCount serves as the index of the StatusMessage being filled, and intCount plus one
        ' becomes its SequenceNumber; it only rises, once per ApprovalCondition element.
        Dim intCount As Integer = 0
        Dim objReports As Reports
        Dim objApprovalMsg As TradEPermit.UC.TradeNetMessage

        objApprovalMessage.Header.DeclarantID = strRecipientID

        For Each xmlParent In xmlBase2
            xmlChildNode = xmlParent.ChildNodes
            strName = xmlParent.Name

            ' Whitespace between elements arrives as "#text" nodes, and skipping them keeps them
            ' out of the Select and out of the child loops.
            If Not strName = "#text" Then
                Select Case strName
                    Case "cbc:MessageReference"
                        objApprovalMessage.Header.MessageReference = xmlParent.InnerText.Trim
                    Case "cac:UniqueReferenceNumber"
                        ' The reference block is read one level deep: its ID, Date and
                        ' SequenceNumeric children are copied as trimmed text with no date or
                        ' number conversion, and any other child is ignored.
                        For Each xmlFirstChild In xmlChildNode
                            strName = xmlFirstChild.Name

                            If Not strName = "#text" Then
                                Select Case strName
                                    Case "cbc:ID"
                                        objApprovalMessage.Header.UCRID = xmlFirstChild.InnerText.Trim
                                    Case "cbc:Date"
                                        objApprovalMessage.Header.UCRDate = xmlFirstChild.InnerText.Trim
                                    Case "cbc:SequenceNumeric"
                                        objApprovalMessage.Header.UCRSequence = xmlFirstChild.InnerText.Trim
                                End Select
                            End If
                        Next
                    Case "cbc:IssuingAuthorityID"
                        objApprovalMessage.Header.IssuingAuthorityID = xmlParent.InnerText.Trim
                    Case "cbc:CommonAccessReference"
                        ' The CommonAccessReference text goes to both the embedded TradeNetMessage
                        ' and the header; the separate row object built after the loop does not
                        ' take this value but the literal "STATUS".
                        objApprovalMessage.TradeNetMessage.MessageType = xmlParent.InnerText.Trim
                        objApprovalMessage.Header.MessageType = xmlParent.InnerText.Trim
                    Case "cbc:StatusType"
                        objApprovalMessage.StatusHeader.StatusType = xmlParent.InnerText.Trim
                    Case "cbc:PermitNumber"
                        objApprovalMessage.StatusHeader.PermitNumber = xmlParent.InnerText.Trim
                    Case "cbc:DateReceived"
                        ' The first 14 characters of the trimmed text are read as fixed fields
                        ' yyyyMMddHHmmss: positions 0-3 year, 4-5 month, 6-7 day, 8-9 hour, 10-11
                        ' minute and 12-13 second, taken as local time, with anything past 14
                        ' ignored. Shorter text makes Substring throw ArgumentOutOfRangeException,
                        ' and non-digit text makes Convert.ToInt32 throw FormatException. An
                        ' impossible field such as month 13 makes the Date constructor throw. None
                        ' of these is caught here.
                        dteDateReceived = New Date(Convert.ToInt32(xmlParent.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                    Case "cbc:DateSubmitted"
                        ' Parsed exactly as DateReceived; the value is only used after the loop,
                        ' so the element may appear anywhere in the list.
                        dteDateSubmitted = New Date(Convert.ToInt32(xmlParent.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                    Case "cac:ApprovalCondition"
                        ' Item(intCount) addresses the entry just added only while StatusMessages
                        ' held no entries when this call began. Conditions are numbered intCount +
                        ' 1, so three ApprovalCondition elements become SequenceNumber 1, 2 and 3.
                        objApprovalMessage.StatusMessages.Add(New StatusMessage)
                        objApprovalMessage.StatusMessages.Item(intCount).JobNumber = strJobNumber
                        objApprovalMessage.StatusMessages.Item(intCount).CRNumber = strCRNumber
                        objApprovalMessage.StatusMessages.Item(intCount).UserID = strUserID
                        objApprovalMessage.StatusMessages.Item(intCount).SequenceNumber = intCount + 1

                        For Each xmlFirstChild In xmlChildNode
                            strName = xmlFirstChild.Name

                            If Not strName = "#text" Then
                                Select Case xmlFirstChild.Name
                                    Case "cbc:ConditionCode"
                                        objApprovalMessage.StatusMessages.Item(intCount).ConditionCode = xmlFirstChild.InnerText.Trim
                                    Case "cbc:FreeText"
                                        ' Len treats Nothing as length 0. The first FreeText
                                        ' therefore fills MessageDescription1 and the second fills
                                        ' MessageDescription2; a third or later FreeText in the
                                        ' same condition is dropped.
                                        If Len(objApprovalMessage.StatusMessages.Item(intCount).MessageDescription1) = 0 Then
                                            objApprovalMessage.StatusMessages.Item(intCount).MessageDescription1 = xmlFirstChild.InnerText.Trim
                                        ElseIf Len(objApprovalMessage.StatusMessages.Item(intCount).MessageDescription2) = 0 Then
                                            objApprovalMessage.StatusMessages.Item(intCount).MessageDescription2 = xmlFirstChild.InnerText.Trim
                                        End If
                                End Select
                            End If
                        Next

                        ' Advanced once per ApprovalCondition, after its children are read, so the
                        ' next Add lines up with index intCount.
                        intCount = intCount + 1
                End Select
            End If
        Next

        ' Called only after the whole node list is read, so every header field and every condition
        ' collected above is present when the message object is saved.
        objApprovalMessage.Update()

        'start to updated Tradenet Status Table 
        objApprovalMsg = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, "STATUS", True)

        'If not exist will insert a newone
        objApprovalMsg.LoadRecord()
        ' Date.MinValue here means no DateSubmitted element was read, since the variable is
        ' assigned nowhere else; it is stored as CalnoRixConstant.MinDate instead. DateReceived gets
        ' no such substitution below.
        If dteDateSubmitted = Date.MinValue Then
            objApprovalMsg.DateSubmitted = CalnoRixConstant.MinDate
        Else
            objApprovalMsg.DateSubmitted = dteDateSubmitted
        End If
        objApprovalMsg.PermitPrintIndicator = objApprovalMsg.PermitPrintIndicator
        objApprovalMsg.DateReceived = dteDateReceived
        ' Approval writes DocumentStatus "A" where the rejection path writes "R"; MessageStatus
        ' and MessageType get the same literals in both.
        objApprovalMsg.MessageStatus = "R"
        objApprovalMsg.MessageType = "STATUS"
        objApprovalMsg.DocumentStatus = "A"
        objApprovalMsg.Update()

        objReports = New Reports
        ' The audit text reads MessageType back from the row just saved, so for job "J1" it ends
        ' "Save Document References : J1/STATUS".
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive/Restore - Permit", "Save Document References : " & strJobNumber & "/" & objApprovalMsg.MessageType.ToString)
        objReports = Nothing

        ' The caller receives the status row rather than the approval message, which it already
        ' holds through the ByRef argument.
        Return objApprovalMsg
    End Function

    ''' <summary>
    ''' Same walk as the approval function, but it first stamps job, CR and user IDs on both Header
    ''' and StatusHeader, and it builds one StatusMessage per RejectionDetail.
    ''' </summary>
    Private Shared Function saveArchiveRejectionMessage(ByRef objRejectionMessage As TradEPermit.UC.RejectionMessage, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, _
                                                       ByVal strRecipientID As String, _
                                                       ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        Dim xmlParent As XmlNode
        Dim xmlFirstChild As XmlNode
        Dim strName As String
        Dim dteDateReceived As Date
        Dim dteDateSubmitted As Date
        Dim xmlChildNode As XmlNodeList
        Dim intCount As Integer = 0
        Dim objReports As Reports
        Dim objRejectionMsg As TradEPermit.UC.TradeNetMessage

        objRejectionMessage.Header.DeclarantID = strRecipientID
        objRejectionMessage.Header.JobNumber = strJobNumber
        objRejectionMessage.Header.CRNumber = strCRNumber
        objRejectionMessage.Header.UserID = strUserID

        objRejectionMessage.StatusHeader.JobNumber = strJobNumber
        objRejectionMessage.StatusHeader.CRNumber = strCRNumber
        objRejectionMessage.StatusHeader.UserID = strUserID

        For Each xmlParent In xmlBase2
            xmlChildNode = xmlParent.ChildNodes
            strName = xmlParent.Name

            If Not strName = "#text" Then
                Select Case strName
                    Case "cbc:MessageReference"
                        objRejectionMessage.Header.MessageReference = xmlParent.InnerText.Trim
                    Case "cac:UniqueReferenceNumber"
                        For Each xmlFirstChild In xmlChildNode
                            strName = xmlFirstChild.Name

                            If Not strName = "#text" Then
                                Select Case strName
                                    Case "cbc:ID"
                                        objRejectionMessage.Header.UCRID = xmlFirstChild.InnerText.Trim
                                    Case "cbc:Date"
                                        objRejectionMessage.Header.UCRDate = xmlFirstChild.InnerText.Trim
                                    Case "cbc:SequenceNumeric"
                                        objRejectionMessage.Header.UCRSequence = xmlFirstChild.InnerText.Trim
                                End Select
                            End If
                        Next
                    Case "cbc:IssuingAuthorityID"
                        objRejectionMessage.Header.IssuingAuthorityID = xmlParent.InnerText.Trim
                    Case "cbc:CommonAccessReference"
                        objRejectionMessage.TradeNetMessage.MessageType = xmlParent.InnerText.Trim
                        objRejectionMessage.Header.MessageType = xmlParent.InnerText.Trim
                    Case "cbc:StatusType"
                        objRejectionMessage.StatusHeader.StatusType = xmlParent.InnerText.Trim
                    Case "cbc:PermitNumber"
                        objRejectionMessage.StatusHeader.PermitNumber = xmlParent.InnerText.Trim
                    Case "cbc:DateReceived"
                        dteDateReceived = New Date(Convert.ToInt32(xmlParent.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                    Case "cbc:DateSubmitted"
                        dteDateSubmitted = New Date(Convert.ToInt32(xmlParent.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                    Case "cac:RejectionDetail"
                        objRejectionMessage.StatusMessage.Add(New StatusMessage)
                        objRejectionMessage.StatusMessage.Item(intCount).JobNumber = strJobNumber
                        objRejectionMessage.StatusMessage.Item(intCount).CRNumber = strCRNumber
                        objRejectionMessage.StatusMessage.Item(intCount).UserID = strUserID
                        ' Item(intCount) refers to the entry just added only when StatusMessage
                        ' was empty at entry; details are numbered 1, 2, 3 in document order.
                        objRejectionMessage.StatusMessage.Item(intCount).SequenceNumber = intCount + 1

                        For Each xmlFirstChild In xmlChildNode
                            strName = xmlFirstChild.Name

                            If Not strName = "#text" Then
                                Select Case strName
                                    Case "cbc:ErrorID"
                                        objRejectionMessage.StatusMessage.Item(intCount).ErrorID = xmlFirstChild.InnerText.Trim
                                    Case "cbc:ErrorDescription"
                                        ' Unlike Len, String.Length requires MessageDescription1
                                        ' and MessageDescription2 to be non-Nothing strings. The
                                        ' first two ErrorDescription texts are kept in order and
                                        ' later ones are dropped.
                                        If objRejectionMessage.StatusMessage.Item(intCount).MessageDescription1.Length = 0 Then
                                            objRejectionMessage.StatusMessage.Item(intCount).MessageDescription1 = xmlFirstChild.InnerText.Trim
                                        ElseIf objRejectionMessage.StatusMessage.Item(intCount).MessageDescription2.Length = 0 Then
                                            objRejectionMessage.StatusMessage.Item(intCount).MessageDescription2 = xmlFirstChild.InnerText.Trim
                                        End If
                                    Case "cbc:ErrorSequenceNumeric"
                                        ' Convert.ToInt32 turns "007" into 7 but throws
                                        ' FormatException on empty or non-numeric text and
                                        ' OverflowException beyond the Int32 range.
                                        objRejectionMessage.StatusMessage.Item(intCount).ErrorSequence = Convert.ToInt32(xmlFirstChild.InnerText.Trim)
                                End Select
                            End If
                        Next

                        ' Moves to the next index only after all children of this RejectionDetail
                        ' are stored, keeping Add and Item(intCount) aligned.
                        intCount = intCount + 1
                End Select
            End If
        Next
        intCount = 0

        ' Saved after parsing completes and before the "STATUS" row is loaded, so the rejection
        ' details are written first.
        objRejectionMessage.Update()

        'start to updated Tradenet Status Table 
        objRejectionMsg = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, "STATUS", True)

        'If not exist will insert a newone
        objRejectionMsg.LoadRecord()
        If dteDateSubmitted = Date.MinValue Then
            objRejectionMsg.DateSubmitted = CalnoRixConstant.MinDate
        Else
            objRejectionMsg.DateSubmitted = dteDateSubmitted
        End If
        objRejectionMsg.PermitPrintIndicator = objRejectionMsg.PermitPrintIndicator
        objRejectionMsg.DateReceived = dteDateReceived
        objRejectionMsg.MessageStatus = "R"
        objRejectionMsg.MessageType = "STATUS"
        objRejectionMsg.DocumentStatus = "R"
        objRejectionMsg.Update()

        objReports = New Reports
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive/Restore - Permit", "Save Document References : " & strJobNumber & "/" & objRejectionMsg.MessageType.ToString)
        objReports = Nothing

        Return objRejectionMsg
    End Function

    ''' <summary>
    ''' Error variant: it stamps job, CR and user IDs on the header only. It has no Case for
    ''' IssuingAuthorityID, StatusType or PermitNumber, so those elements are ignored. It builds one
    ''' StatusMessage per ErrorDetail, each holding a list of trace details.
    ''' </summary>
    Private Shared Function saveArchiveErrorMessage(ByRef objErrorMessage As TradEPermit.UC.ErrorMessage, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, _
                                                  ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage
        Dim xmlParent As XmlNode
        Dim xmlFirstChild As XmlNode
        Dim strName As String
        Dim dteDateReceived As Date
        Dim dteDateSubmitted As Date
        Dim xmlChildNode As XmlNodeList
        Dim intCount As Integer = 0
        ' intCountStatusMessageDetail indexes the StatusMessageDetails of the current ErrorDetail
        ' and is reset to 0 after each top-level element, so trace numbering restarts under each
        ' ErrorDetail.
        Dim intCountStatusMessageDetail As Integer = 0
        Dim objReports As Reports
        Dim objErrorMsg As TradEPermit.UC.TradeNetMessage

        objErrorMessage.Header.DeclarantID = strRecipientID
        objErrorMessage.Header.JobNumber = strJobNumber
        objErrorMessage.Header.CRNumber = strCRNumber
        objErrorMessage.Header.UserID = strUserID

        For Each xmlParent In xmlBase2
            xmlChildNode = xmlParent.ChildNodes
            strName = xmlParent.Name

            If Not strName = "#text" Then
                Select Case strName
                    Case "cbc:MessageReference"
                        objErrorMessage.Header.MessageReference = xmlParent.InnerText.Trim
                    Case "cac:UniqueReferenceNumber"
                        For Each xmlFirstChild In xmlChildNode
                            strName = xmlFirstChild.Name

                            If Not strName = "#text" Then
                                Select Case strName
                                    Case "cbc:ID"
                                        objErrorMessage.Header.UCRID = xmlFirstChild.InnerText.Trim
                                    Case "cbc:Date"
                                        objErrorMessage.Header.UCRDate = xmlFirstChild.InnerText.Trim
                                    Case "cbc:SequenceNumeric"
                                        objErrorMessage.Header.UCRSequence = xmlFirstChild.InnerText.Trim
                                End Select
                            End If
                        Next
                    Case "cbc:CommonAccessReference"
                        objErrorMessage.TradeNetMessage.MessageType = xmlParent.InnerText.Trim
                        objErrorMessage.Header.MessageType = xmlParent.InnerText.Trim
                    Case "cbc:DateReceived"
                        dteDateReceived = New Date(Convert.ToInt32(xmlParent.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                    Case "cbc:DateSubmitted"
                        dteDateSubmitted = New Date(Convert.ToInt32(xmlParent.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlParent.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                    Case "cac:ErrorDetail"
                        objErrorMessage.StatusMessage.Add(New StatusMessage)
                        objErrorMessage.StatusMessage.Item(intCount).JobNumber = strJobNumber
                        objErrorMessage.StatusMessage.Item(intCount).CRNumber = strCRNumber
                        objErrorMessage.StatusMessage.Item(intCount).UserID = strUserID
                        objErrorMessage.StatusMessage.Item(intCount).SequenceNumber = intCount + 1
                        For Each xmlFirstChild In xmlChildNode
                            strName = xmlFirstChild.Name
                            If Not strName = "#text" Then
                                Select Case strName
                                    Case "cbc:ErrorCode"
                                        ' The child here is named ErrorCode but is stored in
                                        ' ErrorID, the same field the rejection path fills from
                                        ' its ErrorID element.
                                        objErrorMessage.StatusMessage.Item(intCount).ErrorID = xmlFirstChild.InnerText.Trim
                                    Case "cbc:ErrorDescription"
                                        ' Only the first ErrorDescription is kept; there is no
                                        ' fallback to MessageDescription2 here, so a second one is
                                        ' dropped.
                                        If Len(objErrorMessage.StatusMessage.Item(intCount).MessageDescription1) = 0 Then
                                            objErrorMessage.StatusMessage.Item(intCount).MessageDescription1 = xmlFirstChild.InnerText.Trim
                                        End If
                                    Case "cbc:ErrorTrace"
                                        ' Each ErrorTrace adds one detail whose ErrorID is the
                                        ' parent's SequenceNumber (intCount + 1) and whose own
                                        ' SequenceNumber counts from 1 within that parent. Two
                                        ' ErrorDetail elements holding 2 and 1 traces give details
                                        ' (1,1), (1,2) and (2,1).
                                        ' Item(intCountStatusMessageDetail) addresses the new
                                        ' detail only while the parent's list was empty when it
                                        ' was created.
                                        objErrorMessage.StatusMessage.Item(intCount).StatusMessageDetails.Add(New StatusMessageDetail(strJobNumber, strCRNumber, strUserID, 0, False))
                                        objErrorMessage.StatusMessage.Item(intCount).StatusMessageDetails.Item(intCountStatusMessageDetail).ErrorTrace = xmlFirstChild.InnerText.Trim
                                        objErrorMessage.StatusMessage.Item(intCount).StatusMessageDetails.Item(intCountStatusMessageDetail).ErrorID = intCount + 1
                                        objErrorMessage.StatusMessage.Item(intCount).StatusMessageDetails.Item(intCountStatusMessageDetail).SequenceNumber = intCountStatusMessageDetail + 1
                                        intCountStatusMessageDetail = intCountStatusMessageDetail + 1
                                End Select
                            End If
                        Next
                        ' Advanced after all traces of this ErrorDetail are stored, so the next
                        ' parent's traces get ErrorID one higher.
                        intCount = intCount + 1
                End Select
                ' The reset sits after the Select for every non-text element, not just
                ' ErrorDetail, so each ErrorDetail starts from 0. Without it, the second parent's
                ' first trace would be looked up at index 2 of a one-entry list.
                intCountStatusMessageDetail = 0
            End If
        Next
        intCount = 0

        ' Saved once parsing is finished, so all error details and their traces are present before
        ' the "ERRORM" row is updated.
        objErrorMessage.Update()

        'start to updated Tradenet Status Table 
        objErrorMsg = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, "ERRORM", True)

        'If not exist will insert a newone
        objErrorMsg.LoadRecord()
        If dteDateSubmitted = Date.MinValue Then
            objErrorMsg.DateSubmitted = CalnoRixConstant.MinDate
        Else
            objErrorMsg.DateSubmitted = dteDateSubmitted
        End If
        objErrorMsg.PermitPrintIndicator = objErrorMsg.PermitPrintIndicator
        objErrorMsg.DateReceived = dteDateReceived
        objErrorMsg.MessageStatus = "R"
        ' The row is typed "ERRORM" rather than "STATUS". No DocumentStatus is written, so the row
        ' keeps whatever value it held after LoadRecord.
        objErrorMsg.MessageType = "ERRORM"
        objErrorMsg.Update()

        objReports = New Reports
        ' Reads MessageType back as in the other two functions, so for job "J1" the audit text
        ' ends "J1/ERRORM".
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive/Restore - Permit", "Save Document References : " & strJobNumber & "/" & objErrorMsg.MessageType.ToString)
        objReports = Nothing

        Return objErrorMsg
    End Function
End Class
