Imports TradEPermit.UC
Imports System.Text

''' <summary>
''' Writes the approval part of a report as a plain string. Every text value passes through
''' WriterText.Escape before it goes between tags, as in AmendmentXML.
''' </summary>
Public Class ApprovalMessageXML

    ''' <summary>
    ''' Returns a fragment for the approval report: the ApprovalMessage element (header and status
    ''' header) followed by one sibling ApprovalMessageDetail element per approval condition, or
    ''' one empty detail when there is none.
    ''' </summary>
    Public Shared Function WriteReportXML(ByVal objApprovalMessage As TradEPermit.UC.ApprovalMessage) As String
        ' The result has no single enclosing element, because ApprovalMessage and the detail
        ' elements are siblings. The caller must put it inside a parent element to get a
        ' well-formed document.
        Dim output As New StringBuilder
        output.Append("<ApprovalMessage>")
        output.Append("<MessageReference>" & WriterText.Escape(objApprovalMessage.Header.MessageReference) & "</MessageReference>")
        output.Append("<UCRID>" & WriterText.Escape(objApprovalMessage.Header.UCRID) & "</UCRID>")
        output.Append("<UCRDate>" & WriterText.Escape(objApprovalMessage.Header.UCRDate) & "</UCRDate>")
        output.Append("<UCRSequence>" & WriterText.Escape(objApprovalMessage.Header.UCRSequence) & "</UCRSequence>")
        ' The CommonAccessReference element takes the header's MessageType value, so here the
        ' element name and the property name differ.
        output.Append("<CommonAccessReference>" & WriterText.Escape(objApprovalMessage.Header.MessageType) & "</CommonAccessReference>")
        output.Append("<StatusType>" & WriterText.Escape(objApprovalMessage.StatusHeader.StatusType) & "</StatusType>")
        output.Append("<PermitNumber>" & WriterText.Escape(objApprovalMessage.StatusHeader.PermitNumber) & "</PermitNumber>")
        output.Append("</ApprovalMessage>")

        ' Details follow the order in which the collection enumerates its conditions, so two
        ' conditions give two ApprovalMessageDetail elements in that order.
        For Each objCondition As StatusMessage In objApprovalMessage.StatusMessages
            output.Append("<ApprovalMessageDetail>")
            output.Append("<ConditionCode>" & WriterText.Escape(objCondition.ConditionCode) & "</ConditionCode>")
            output.Append("<MessageDescription1>" & WriterText.Escape(objCondition.MessageDescription1) & "</MessageDescription1>")
            output.Append("<MessageDescription2>" & WriterText.Escape(objCondition.MessageDescription2) & "</MessageDescription2>")
            output.Append("</ApprovalMessageDetail>")
        Next

        ' The check comes after the loop. When there are conditions it adds nothing, and when
        ' there are none it writes the only detail. A collection that is Nothing would already
        ' have thrown in the For Each.
        If objApprovalMessage.StatusMessages.Count < 1 Then
            output.Append("<ApprovalMessageDetail><ConditionCode></ConditionCode><MessageDescription1></MessageDescription1><MessageDescription2></MessageDescription2></ApprovalMessageDetail>")
        End If

        Return output.ToString
    End Function
End Class
