' Builds the archive XML string for a fee message. It writes the header fields, trade-net
' timestamps, an optional unique reference number group, issuing authority, declarant, message
' type, and the permit issue time and number, then optional licence and fee-detail sections. The
' trade-net timestamps are not read from the message object. Instead, a TradeNetMessage is
' constructed from the message's job number, CR number and user ID with the type "FEEMSG", and it
' is loaded before its dates are read. Text values are entity-escaped in the same five steps as
' elsewhere, and dates equal to either minimum sentinel are skipped.
Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports System.Text
Imports System.Xml

Public Class ArchieveFeeMessageXML

    ''' <summary>
    ''' The argument's Header, Permit, Licence and FeeMessageDetail must not be Nothing. The header
    ''' and permit text fields must hold strings, because Replace is called on them directly.
    ''' </summary>
    Public Shared Function WriteArchieveFeeMessageXML(ByVal objFeeMessage As FeeMessage) As String

        Dim sb As New StringBuilder
        Dim iLoop As Integer = 0
        Dim CurrStr As String = ""
        Dim CurrKey As String = ""
        Dim xmlDoc As New XmlDocument
        Dim objTradeNetMessage As TradeNetMessage

        sb.Append("<FeeMessage>")
        '------------------------------------------
        '=== Header Information
        '------------------------------------------
        '--- Message Reference ---
        CurrStr = objFeeMessage.Header.MessageReference
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:MessageReference>" & CurrStr & "</cbc:MessageReference>")
        '--- Trade Net Information ---
        objTradeNetMessage = New TradeNetMessage(objFeeMessage.HeaderJobNumber, objFeeMessage.HeaderCRNumber, objFeeMessage.HeaderUserID, "FEEMSG", True)
        ' The date checks below read this object, so LoadRecord has to run before them. If the
        ' loaded record leaves a date at either minimum sentinel, that element is omitted.
        objTradeNetMessage.LoadRecord()
        '--- Date Received
        If (objTradeNetMessage.DateReceived = CalnoRixConstant.MinDate) _
        Or (objTradeNetMessage.DateReceived = Date.MinValue) Then
            'no action
        Else
            sb.Append("<cbc:DateReceived>" & Format(objTradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>")
        End If
        '--- Date Submitted
        If (objTradeNetMessage.DateSubmitted = CalnoRixConstant.MinDate) _
        Or (objTradeNetMessage.DateSubmitted = Date.MinValue) Then
            'no action
        Else
            sb.Append("<cbc:DateSubmitted>" & Format(objTradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>")
        End If
        '--- Unique Consignment Reference Number ---
        '--- ...Id
        '--- ...Date
        '--- ...Sequence
        If Len(objFeeMessage.HeaderUCRID) > 0 _
        Or Len(objFeeMessage.HeaderUCRDate) > 0 _
        Or Len(objFeeMessage.HeaderUCRSequence) > 0 Then
            ' The wrapper appears only if at least one of the ID, date or sequence has text.
            ' Inside it, each part is written only when it is non-empty.
            sb.Append("<cac:UniqueReferenceNumber>")
            If Len(objFeeMessage.HeaderUCRID) > 0 Then
                CurrStr = objFeeMessage.HeaderUCRID
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:ID>" & CurrStr & "</cbc:ID>")
            End If
            If Len(objFeeMessage.HeaderUCRDate) > 0 Then
                CurrStr = objFeeMessage.HeaderUCRDate
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                sb.Append("<cbc:Date>" & CurrStr & "</cbc:Date>")
            End If
            If Len(objFeeMessage.HeaderUCRSequence) > 0 Then
                CurrStr = objFeeMessage.HeaderUCRSequence
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                ' The sequence must be numeric text for CInt. For example, "9" is padded to
                ' "0009", and anything non-numeric throws before the method returns.
                sb.Append("<cbc:SequenceNumeric>" & Format(CInt(CurrStr), "0000") & "</cbc:SequenceNumeric>")
            End If
            sb.Append("</cac:UniqueReferenceNumber>")
        End If
        '--- Issuing Authority ID ---
        CurrStr = objFeeMessage.Header.IssuingAuthorityID
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:IssuingAuthorityID>" & CurrStr & "</cbc:IssuingAuthorityID>")
        '--- Declarant ID ---
        CurrStr = objFeeMessage.Header.DeclarantID
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:DeclarantID>" & CurrStr & "</cbc:DeclarantID>")
        '--- Message type ---
        CurrStr = objFeeMessage.Header.MessageType
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        ' The header's MessageType goes into the CommonAccessReference element.
        sb.Append("<cbc:CommonAccessReference>" & CurrStr & "</cbc:CommonAccessReference>")
        '--- Issue Date/Time ---
        If (objFeeMessage.Permit.CAApprovalDateTime = CalnoRixConstant.MinDate) _
        Or (objFeeMessage.Permit.CAApprovalDateTime = Date.MinValue) Then
            'no action
        Else
            ' The issue time comes from the permit's CA approval time, not from the fee detail,
            ' and it is omitted when it holds a minimum sentinel.
            sb.Append("<cbc:IssueDateTime>" & Format(objFeeMessage.Permit.CAApprovalDateTime, "yyyyMMddHHmmss") & "</cbc:IssueDateTime>")
        End If
        '--- Permit Numuber
        CurrStr = objFeeMessage.Permit.PermitNumber
        CurrStr = CurrStr.Replace("&", "&amp;")
        CurrStr = CurrStr.Replace("""", "&quot;")
        CurrStr = CurrStr.Replace("'", "&apos;")
        CurrStr = CurrStr.Replace("<", "&lt;")
        CurrStr = CurrStr.Replace(">", "&gt;")
        sb.Append("<cbc:PermitNumber>" & CurrStr & "</cbc:PermitNumber>")
        '------------------------------------------
        '=== Licence Details
        '------------------------------------------
        If objFeeMessage.Licence.Count > 0 Then
            ' The Licence wrapper appears only when there is at least one licence. It holds one
            ' ReferenceID per licence, in collection order.
            sb.Append("<cac:Licence>")
            For Each objLicence As Licence In objFeeMessage.Licence
                sb.Append("<cbc:ReferenceID>" & objLicence.IDNumber & "</cbc:ReferenceID>")
            Next
            sb.Append("</cac:Licence>")
        End If
        '------------------------------------------
        '=== Fee Detail (Tab)
        '------------------------------------------
        If (objFeeMessage.FeeMessageDetail.FeeAmount > 0) And (Len(objFeeMessage.FeeMessageDetail.FeeCurrencyCode) > 0) Then
            ' The whole FeeDetail block requires both a positive amount and a non-empty currency
            ' code. A zero or negative fee, or a missing currency, also leaves out the fee date
            ' and remarks. The currency check inside repeats the outer one, so whenever the amount
            ' element is written it carries the currencyID attribute.
            sb.Append("<cac:FeeDetail>")
            '--- Fee Amount ---
            If Len(objFeeMessage.FeeMessageDetail.FeeAmount) > 0 Then
                sb.Append("<cbc:FeeAmount")
                If Len(objFeeMessage.FeeMessageDetail.FeeCurrencyCode) > 0 Then
                    sb.Append(" currencyID=""" & objFeeMessage.FeeMessageDetail.FeeCurrencyCode & """")
                End If
                ' The amount is converted to Double and formatted with exactly two decimals and no
                ' thousands separators, so 1234.5 becomes "1234.50". The # digits add no leading
                ' zero, so 0.5 becomes ".50".
                sb.Append(">" & Format(Convert.ToDouble(objFeeMessage.FeeMessageDetail.FeeAmount), "###########.00") & "</cbc:FeeAmount>")
            End If
            '--- Fee Date ---
            If (objFeeMessage.FeeMessageDetail.FeeDate = CalnoRixConstant.MinDate) _
            Or (objFeeMessage.FeeMessageDetail.FeeDate = Date.MinValue) Then
                'no action
            Else
                ' The fee date uses the same 14-digit year-to-second layout as the other
                ' timestamps, and it is skipped at either minimum sentinel.
                sb.Append("<cbc:FeeDate>" & Format(objFeeMessage.FeeMessageDetail.FeeDate, "yyyyMMddHHmmss") & "</cbc:FeeDate>")
            End If
            '--- Fee Remark 1 ---
            If Len(objFeeMessage.FeeMessageDetail.FeeRemarks1) > 0 Then
                CurrStr = objFeeMessage.FeeMessageDetail.FeeRemarks1
                CurrStr = CurrStr.Replace("&", "&amp;")
                CurrStr = CurrStr.Replace("""", "&quot;")
                CurrStr = CurrStr.Replace("'", "&apos;")
                CurrStr = CurrStr.Replace("<", "&lt;")
                CurrStr = CurrStr.Replace(">", "&gt;")
                ' At most one FeeRemarks element is written. FeeRemarks1 is used whenever it has
                ' text, and FeeRemarks2 is used only when FeeRemarks1 is empty or Nothing.
                sb.Append("<cac:FeeRemarks><cbc:FreeText>" & CurrStr & "</cbc:FreeText></cac:FeeRemarks>")
            Else
                '--- Fee Remark 2 ---
                If Len(objFeeMessage.FeeMessageDetail.FeeRemarks2) > 0 Then
                    CurrStr = objFeeMessage.FeeMessageDetail.FeeRemarks2
                    CurrStr = CurrStr.Replace("&", "&amp;")
                    CurrStr = CurrStr.Replace("""", "&quot;")
                    CurrStr = CurrStr.Replace("'", "&apos;")
                    CurrStr = CurrStr.Replace("<", "&lt;")
                    CurrStr = CurrStr.Replace(">", "&gt;")
                    sb.Append("<cac:FeeRemarks><cbc:FreeText>" & CurrStr & "</cbc:FreeText></cac:FeeRemarks>")
                End If
            End If
            sb.Append("</cac:FeeDetail>")
        End If
        ' The root closes here whether or not the licence and fee sections were written. A fee
        ' message with no licences and no qualifying fee still yields all the header fields.
        sb.Append("</FeeMessage>")

        Return sb.ToString

    End Function

End Class
