Imports TradEPermit.UC
Imports System.Text

Public Class RejectionMessageXML

    ''' <summary>
    ''' Returns a fragment for the rejection report: the RejectionMessage element (header and
    ''' status header) followed by one sibling RejectionMessageDetail element per rejection line,
    ''' or one empty detail when there is none.
    ''' </summary>
    Public Shared Function WriteReportXML(ByVal objRejectionMessage As TradEPermit.UC.RejectionMessage) As String
        Dim output As New StringBuilder
        output.Append("<RejectionMessage>")
        output.Append("<MessageReference>" & escapeText(objRejectionMessage.Header.MessageReference) & "</MessageReference>")
        output.Append("<UCRID>" & escapeText(objRejectionMessage.Header.UCRID) & "</UCRID>")
        output.Append("<UCRDate>" & escapeText(objRejectionMessage.Header.UCRDate) & "</UCRDate>")
        output.Append("<UCRSequence>" & escapeText(objRejectionMessage.Header.UCRSequence) & "</UCRSequence>")
        output.Append("<CommonAccessReference>" & escapeText(objRejectionMessage.Header.MessageType) & "</CommonAccessReference>")
        output.Append("<StatusType>" & escapeText(objRejectionMessage.StatusHeader.StatusType) & "</StatusType>")
        output.Append("<PermitNumber>" & escapeText(objRejectionMessage.StatusHeader.PermitNumber) & "</PermitNumber>")
        output.Append("</RejectionMessage>")

        For Each objRejection As StatusMessage In objRejectionMessage.StatusMessage
            output.Append("<RejectionMessageDetail>")
            output.Append("<ErrorCode>" & escapeText(objRejection.ErrorID) & "</ErrorCode>")
            output.Append("<ErrorDescription1>" & escapeText(objRejection.MessageDescription1) & "</ErrorDescription1>")
            output.Append("<ErrorDescription2>" & escapeText(objRejection.MessageDescription2) & "</ErrorDescription2>")
            output.Append("<ErrorSequence>" & objRejection.ErrorSequence & "</ErrorSequence>")
            output.Append("</RejectionMessageDetail>")
        Next

        If objRejectionMessage.StatusMessage.Count < 1 Then
            output.Append("<RejectionMessageDetail><ErrorCode></ErrorCode><ErrorDescription1></ErrorDescription1><ErrorDescription2></ErrorDescription2><ErrorSequence></ErrorSequence></RejectionMessageDetail>")
        End If

        Return output.ToString
    End Function

    ''' <summary>
    ''' Escapes the five XML special characters.
    ''' </summary>
    Private Shared Function escapeText(ByVal strText As String) As String
        Return System.Security.SecurityElement.Escape(strText)
    End Function

End Class
