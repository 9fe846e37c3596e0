' Builds the archive XML string for an approval message by appending entity-escaped values to a
' StringBuilder, in the same order they appear in the output. The order is: message reference, the
' two trade-net timestamps, an optional unique reference number group, issuing authority, message
' type, status type, permit number, then condition rows taken from the status descriptions. Each
' free-text value goes through the same five-step entity replacement before it is wrapped in its
' tag. Dates holding either minimum-date sentinel are left out.
Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports System.Text
Imports System.Xml

Public Class ArchieveApprovalMessageXML

    ''' <summary>
    ''' Returns the XML as one string. The argument and its Header, TradeNetMessage and StatusHeader
    ''' must not be Nothing, and the header and status-header text fields must hold strings, because
    ''' Replace is called on them directly.
    ''' </summary>
    Public Shared Function WriteArchieveApprovalMessageXML(ByVal objApprovalMessage As ApprovalMessage) As String

        Dim sb As New StringBuilder
        Dim iLoop As Integer = 0
        Dim CurrStr As String = ""
        Dim CurrKey As String = ""
        Dim xmlDoc As New XmlDocument

        sb.Append("<ApprovalMessage>")
        '------------------------------------------
        '=== Header Information
        '------------------------------------------
        '--- Message Reference ---
        CurrStr = objApprovalMessage.Header.MessageReference
        ' The ampersand has to be replaced first. Otherwise the entities added by the later
        ' replacements would be escaped again, turning "<" into "&amp;lt;".
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:MessageReference>" & CurrStr & "</cbc:MessageReference>")
        '--- Trade Net Information ---
        '--- Date Received
        If (objApprovalMessage.TradeNetMessage.DateReceived = CalnoRixConstant.MinDate) _
        Or (objApprovalMessage.TradeNetMessage.DateReceived = Date.MinValue) Then
            'no action
        Else
            ' A date equal to CalnoRixConstant.MinDate or Date.MinValue counts as unset, and its
            ' element is left out entirely. Any other date is written as 14 digits from year to
            ' second on a 24-hour clock, so a time of 14:07:09 ends the value with "140709".
            sb.Append("<cbc:DateReceived>" & Format(objApprovalMessage.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>")
        End If
        '--- Date Submitted
        If (objApprovalMessage.TradeNetMessage.DateSubmitted = CalnoRixConstant.MinDate) _
        Or (objApprovalMessage.TradeNetMessage.DateSubmitted = Date.MinValue) Then
            'no action
        Else
            sb.Append("<cbc:DateSubmitted>" & Format(objApprovalMessage.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>")
        End If
        '--- Unique Consignment Reference Number ---
        '--- ...Id
        '--- ...Date
        '--- ...Sequence
        If Len(objApprovalMessage.HeaderUCRID) > 0 _
        Or Len(objApprovalMessage.HeaderUCRDate) > 0 _
        Or Len(objApprovalMessage.HeaderUCRSequence) > 0 Then
            ' The wrapper is written only when at least one of the three parts has text. Len
            ' returns 0 for both an empty string and Nothing, so either one leaves a part out.
            ' Each child is also tested on its own, so the group may hold one, two or three
            ' children.
            sb.Append("<cac:UniqueReferenceNumber>")
            If Len(objApprovalMessage.HeaderUCRID) > 0 Then
                CurrStr = objApprovalMessage.HeaderUCRID
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:ID>" & CurrStr & "</cbc:ID>")
            End If
            If Len(objApprovalMessage.HeaderUCRDate) > 0 Then
                CurrStr = objApprovalMessage.HeaderUCRDate
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:Date>" & CurrStr & "</cbc:Date>")
            End If
            If Len(objApprovalMessage.HeaderUCRSequence) > 0 Then
                CurrStr = objApprovalMessage.HeaderUCRSequence
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                ' The sequence is escaped and then parsed with CInt, so it must be numeric text,
                ' or the conversion throws and no XML is returned. The "0000" format pads to at
                ' least four digits: "7" becomes "0007", while "12345" stays "12345".
                sb.Append("<cbc:SequenceNumeric>" & Format(CInt(CurrStr), "0000") & "</cbc:SequenceNumeric>")
            End If
            sb.Append("</cac:UniqueReferenceNumber>")
        End If
        '--- Issuing Authority ID ---
        CurrStr = objApprovalMessage.Header.IssuingAuthorityID
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:IssuingAuthorityID>" & CurrStr & "</cbc:IssuingAuthorityID>")
        '--- Message type ---
        CurrStr = objApprovalMessage.Header.MessageType
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        ' The header's MessageType value is written under the CommonAccessReference element name,
        ' not under an element of its own name.
        sb.Append("<cbc:CommonAccessReference>" & CurrStr & "</cbc:CommonAccessReference>")
        '------------------------------------------
        '=== Status Header Information
        '------------------------------------------
        '--- ... Status Type ---
        CurrStr = objApprovalMessage.StatusHeader.StatusType
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:StatusType>" & CurrStr & "</cbc:StatusType>")
        '--- ... Permit Number ---
        CurrStr = objApprovalMessage.StatusHeader.PermitNumber
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:PermitNumber>" & CurrStr & "</cbc:PermitNumber>")
        '------------------------------------------
        '=== Status Message
        '------------------------------------------
        '== Condition Rows for Status Message [Status Messages]
        For Each objStatusMessage As StatusMessage In objApprovalMessage.StatusMessages
            ' Each status message can add up to two ApprovalCondition elements, one per
            ' description, in collection order. Escaping never shortens text, so testing the
            ' escaped length gives the same answer as testing the raw length: an empty description
            ' is skipped. A Nothing description throws, because Replace runs before Len.
            If Len(objStatusMessage.MessageDescription1.Replace("&", "&amp;").Replace("""", "&quot;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;")) > 0 Then
                sb.Append("<cac:ApprovalCondition>" & "<cbc:FreeText>" & objStatusMessage.MessageDescription1.Replace("&", "&amp;").Replace("""", "&quot;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;") & "</cbc:FreeText></cac:ApprovalCondition>")
            End If
            If Len(objStatusMessage.MessageDescription2.Replace("&", "&amp;").Replace("""", "&quot;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;")) > 0 Then
                sb.Append("<cac:ApprovalCondition>" & "<cbc:FreeText>" & objStatusMessage.MessageDescription2.Replace("&", "&amp;").Replace("""", "&quot;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;") & "</cbc:FreeText></cac:ApprovalCondition>")
            End If
        Next
        ' The closing root tag is appended after every condition row, so all the appended elements
        ' sit inside ApprovalMessage.
        sb.Append("</ApprovalMessage>")

        Return sb.ToString

    End Function

End Class
