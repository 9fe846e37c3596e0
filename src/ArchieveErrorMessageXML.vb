' Builds the archive XML string for an error message the same way the approval writer does:
' message reference, optional trade-net timestamps, the optional unique reference number group,
' then message type, each value entity-escaped and appended in output order. Error details follow,
' produced by a nested loop over status messages and their detail rows, so one error message can
' yield many ErrorDetail elements. No issuing authority, status type or permit number is written
' here.
Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports System.Text
Imports System.Xml

Public Class ArchieveErrorMessageXML
    ''' <summary>
    ''' The argument, its Header and its TradeNetMessage must not be Nothing. Each status message's
    ''' ErrorID and MessageDescription1, and each detail's ErrorTrace, must be strings wherever
    ''' Replace is called on them, or the method ends with an exception instead of returning XML.
    ''' </summary>
    Public Shared Function WriteArchieveErrorMessageXML(ByVal objErrorMessage As ErrorMessage) As String
        Dim sb As New StringBuilder
        Dim iLoop As Integer = 0
        Dim CurrStr As String
        Dim CurrKey As String = ""
        Dim xmlDoc As New XmlDocument
        sb.Append("<ErrorMessage>")
        '------------------------------------------
        '=== Header Information
        '------------------------------------------
        '--- Message Reference ---
        CurrStr = objErrorMessage.Header.MessageReference
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:MessageReference>" & CurrStr & "</cbc:MessageReference>")
        '--- Trade Net Information ---
        '--- Date Received
        If (objErrorMessage.TradeNetMessage.DateReceived = CalnoRixConstant.MinDate) _
        Or (objErrorMessage.TradeNetMessage.DateReceived = Date.MinValue) Then
            'no action
        Else
            ' A date equal to either minimum-date sentinel is treated as unset and omitted. Any
            ' other date is formatted as 14 digits from year to second.
            sb.Append("<cbc:DateReceived>" & Format(objErrorMessage.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>")
        End If
        '--- Date Submitted
        If (objErrorMessage.TradeNetMessage.DateSubmitted = CalnoRixConstant.MinDate) _
        Or (objErrorMessage.TradeNetMessage.DateSubmitted = Date.MinValue) Then
            'no action
        Else
            sb.Append("<cbc:DateSubmitted>" & Format(objErrorMessage.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>")
        End If
        '--- Unique Consignment Reference Number ---
        '--- ...Id
        '--- ...Date
        '--- ...Sequence
        If Len(objErrorMessage.HeaderUCRID) > 0 _
        Or Len(objErrorMessage.HeaderUCRDate) > 0 _
        Or Len(objErrorMessage.HeaderUCRSequence) > 0 Then
            ' The group is written only if the ID, date or sequence has text, and each child
            ' inside is added only when its own part is non-empty.
            sb.Append("<cac:UniqueReferenceNumber>")
            If Len(objErrorMessage.HeaderUCRID) > 0 Then
                CurrStr = objErrorMessage.HeaderUCRID
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:ID>" & CurrStr & "</cbc:ID>")
            End If
            If Len(objErrorMessage.HeaderUCRDate) > 0 Then
                CurrStr = objErrorMessage.HeaderUCRDate
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:Date>" & CurrStr & "</cbc:Date>")
            End If
            If Len(objErrorMessage.HeaderUCRSequence) > 0 Then
                CurrStr = objErrorMessage.HeaderUCRSequence
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                ' CInt needs numeric sequence text: "42" becomes "0042" after padding to four
                ' digits, and non-numeric text throws.
                sb.Append("<cbc:SequenceNumeric>" & Format(CInt(CurrStr), "0000") & "</cbc:SequenceNumeric>")
            End If
            sb.Append("</cac:UniqueReferenceNumber>")
        End If
        '--- Message type ---
        CurrStr = objErrorMessage.Header.MessageType
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        ' MessageType is stored in the CommonAccessReference element, as in the approval and fee
        ' writers.
        sb.Append("<cbc:CommonAccessReference>" & CurrStr & "</cbc:CommonAccessReference>")
        '------------------------------------------
        '=== Error Detail Information
        '------------------------------------------
        For Each objStatusMessage As StatusMessage In objErrorMessage.StatusMessage
            For Each objStatusMessageDetail As StatusMessageDetail In objStatusMessage.StatusMessageDetails
                ' One ErrorDetail is written per detail row, and the parent's ErrorID and
                ' MessageDescription1 are repeated in each one; only ErrorTrace differs. A status
                ' message with three details therefore yields three ErrorDetail elements with the
                ' same code and description.
                sb.Append("<cac:ErrorDetail>")
                '--- Error Code 
                CurrStr = objStatusMessage.ErrorID
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:ErrorCode>" & CurrStr & "</cbc:ErrorCode>")
                '--- Error Description
                CurrStr = objStatusMessage.MessageDescription1
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:ErrorDescription>" & CurrStr & "</cbc:ErrorDescription>")
                '--- Error Trace
                CurrStr = objStatusMessageDetail.ErrorTrace
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:ErrorTrace>" & CurrStr & "</cbc:ErrorTrace>")
                sb.Append("</cac:ErrorDetail>")
            Next
            ' Without this block, a status message with no detail rows would add nothing to the
            ' output. Instead, a single ErrorDetail with empty code, description and trace is
            ' written for it. The message's own ErrorID and description are not written in this
            ' case.
            If objStatusMessage.StatusMessageDetails.Count < 1 Then
                sb.Append("<cac:ErrorDetail>")
                sb.Append("<cbc:ErrorCode></cbc:ErrorCode>")
                sb.Append("<cbc:ErrorDescription></cbc:ErrorDescription>")
                sb.Append("<cbc:ErrorTrace></cbc:ErrorTrace>")
                sb.Append("</cac:ErrorDetail>")
            End If
        Next
        ' If the StatusMessage collection is empty, no ErrorDetail is written at all, and the root
        ' closes right after CommonAccessReference.
        sb.Append("</ErrorMessage>")
        Return sb.ToString
    End Function
End Class
