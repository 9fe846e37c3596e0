' Builds a report XML string from an error message: one ErrorMessage element holding escaped
' header fields, followed by ErrorMessageDetail elements. Each status message contributes one
' detail element per entry in its detail list. Empty placeholders keep at least one detail element
' present when a status message, or the whole message, has no details.
Imports TradEPermit.UC
Imports System.Text
Imports System.Xml

Public Class ErrorMessageXML

    Public Shared Function WriteReportXML(ByVal objErrorMessage As TradEPermit.UC.ErrorMessage) As String
        Dim output As New StringBuilder
        Dim strEnter As String
        Dim x As Integer = 0
        Dim strTempEnter As String = ""
        Dim xmDoc As New XmlDocument
        output.Append("<ErrorMessage>")
        strEnter = objErrorMessage.Header.MessageReference.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        output.Append("<MessageReference>" & strEnter & "</MessageReference>")

        strEnter = objErrorMessage.Header.UCRID.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        output.Append("<UCRID>" & strEnter & "</UCRID>")

        strEnter = objErrorMessage.Header.UCRDate.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        output.Append("<UCRDate>" & strEnter & "</UCRDate>")

        strEnter = objErrorMessage.Header.UCRSequence.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        ' The escaped sequence is converted with CInt and formatted to at least four digits, so
        ' "7" becomes "0007" and "12345" stays "12345". A value CInt cannot convert throws.
        output.Append("<UCRSequence>" & Format(CInt(strEnter), "0000") & "</UCRSequence>")

        strEnter = objErrorMessage.Header.MessageType.Replace("&", "&amp;")
        strEnter = strEnter.Replace("""", "&quot;")
        strEnter = strEnter.Replace("'", "&apos;")
        strEnter = strEnter.Replace("<", "&lt;")
        strEnter = strEnter.Replace(">", "&gt;")
        ' MessageType is written under the CommonAccessReference tag.
        output.Append("<CommonAccessReference>" & strEnter & "</CommonAccessReference>")

        ' ErrorMessage is closed here, so the detail elements that follow are its siblings, not
        ' its children, and the result has several top-level elements.
        output.Append("</ErrorMessage>")

        For Each ErrorMsg As StatusMessage In objErrorMessage.StatusMessage
            For Each ErrorMsgDetail As StatusMessageDetail In ErrorMsg.StatusMessageDetails
                ' Each detail element repeats its parent's ErrorID and MessageDescription1; only
                ' ErrorTrace comes from the detail itself. A status message with three details
                ' therefore yields three elements with the same code and description.
                output.Append("<ErrorMessageDetail>")
                strEnter = ErrorMsg.ErrorID.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                output.Append("<ErrorCode>" & strEnter & "</ErrorCode>")

                strEnter = ErrorMsg.MessageDescription1.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                output.Append("<ErrorDescription>" & strEnter & "</ErrorDescription>")

                strEnter = ErrorMsgDetail.ErrorTrace.Replace("&", "&amp;")
                strEnter = strEnter.Replace("""", "&quot;")
                strEnter = strEnter.Replace("'", "&apos;")
                strEnter = strEnter.Replace("<", "&lt;")
                strEnter = strEnter.Replace(">", "&gt;")
                output.Append("<ErrorTrace>" & strEnter & "</ErrorTrace>")

                output.Append("</ErrorMessageDetail>")
            Next

            ' A status message with an empty detail list still yields one empty detail element.
            If ErrorMsg.StatusMessageDetails.Count < 1 Then
                output.Append("<ErrorMessageDetail>")
                output.Append("<ErrorCode></ErrorCode>")
                output.Append("<ErrorDescription></ErrorDescription>")
                output.Append("<ErrorTrace></ErrorTrace>")
                output.Append("</ErrorMessageDetail>")
            End If
        Next

        ' With no status messages at all, the loop writes nothing, so one empty detail is added
        ' here. Together with the per-message placeholder, this means the output always has at
        ' least one ErrorMessageDetail.
        If objErrorMessage.StatusMessage.Count < 1 Then
            output.Append("<ErrorMessageDetail>")
            output.Append("<ErrorCode></ErrorCode>")
            output.Append("<ErrorDescription></ErrorDescription>")
            output.Append("<ErrorTrace></ErrorTrace>")
            output.Append("</ErrorMessageDetail>")
        End If

        Return output.ToString
    End Function

End Class
