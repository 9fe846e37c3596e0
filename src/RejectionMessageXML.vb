Imports TradEPermit.UC
Imports System.Text

''' <summary>
''' Serializes a rejection message into report XML by building a string: the header and status
''' header fields go into one element, and each status message goes into a detail element written
''' after it. Every text value passes through WriterText.Escape, so markup characters in the data
''' cannot break the output.
''' </summary>
Public Class RejectionMessageXML

    ''' <summary>
    ''' Returns a fragment for the rejection report: the RejectionMessage element (header and
    ''' status header) followed by one sibling RejectionMessageDetail element per rejection line,
    ''' or one empty detail when there is none.
    ''' </summary>
    Public Shared Function WriteReportXML(ByVal objRejectionMessage As TradEPermit.UC.RejectionMessage) As String
        Dim output As New StringBuilder
        output.Append("<RejectionMessage>")
        output.Append("<MessageReference>" & WriterText.Escape(objRejectionMessage.Header.MessageReference) & "</MessageReference>")
        output.Append("<UCRID>" & WriterText.Escape(objRejectionMessage.Header.UCRID) & "</UCRID>")
        output.Append("<UCRDate>" & WriterText.Escape(objRejectionMessage.Header.UCRDate) & "</UCRDate>")
        output.Append("<UCRSequence>" & WriterText.Escape(objRejectionMessage.Header.UCRSequence) & "</UCRSequence>")
        output.Append("<CommonAccessReference>" & WriterText.Escape(objRejectionMessage.Header.MessageType) & "</CommonAccessReference>")
        output.Append("<StatusType>" & WriterText.Escape(objRejectionMessage.StatusHeader.StatusType) & "</StatusType>")
        output.Append("<PermitNumber>" & WriterText.Escape(objRejectionMessage.StatusHeader.PermitNumber) & "</PermitNumber>")
        output.Append("</RejectionMessage>")

        ' Details follow the closed RejectionMessage element in the collection's order. The result
        ' therefore has several top-level elements and needs a wrapping root before it can be
        ' parsed as a document.
        For Each objRejection As StatusMessage In objRejectionMessage.StatusMessage
            output.Append("<RejectionMessageDetail>")
            output.Append("<ErrorCode>" & WriterText.Escape(objRejection.ErrorID) & "</ErrorCode>")
            output.Append("<ErrorDescription1>" & WriterText.Escape(objRejection.MessageDescription1) & "</ErrorDescription1>")
            output.Append("<ErrorDescription2>" & WriterText.Escape(objRejection.MessageDescription2) & "</ErrorDescription2>")
            output.Append("<ErrorSequence>" & objRejection.ErrorSequence & "</ErrorSequence>")
            output.Append("</RejectionMessageDetail>")
        Next

        ' With zero messages the loop writes nothing, so this placeholder still supplies the four
        ' detail child elements. With two messages, two details are written and this step is
        ' skipped.
        If objRejectionMessage.StatusMessage.Count < 1 Then
            output.Append("<RejectionMessageDetail><ErrorCode></ErrorCode><ErrorDescription1></ErrorDescription1><ErrorDescription2></ErrorDescription2><ErrorSequence></ErrorSequence></RejectionMessageDetail>")
        End If

        Return output.ToString
    End Function
End Class
