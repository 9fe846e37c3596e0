Option Explicit On
Option Strict Off
Imports TradEPermit.UC
Imports System.Xml

Public Class ArchieveRejectionMessageXML

    ''' <summary>
    ''' Header.MessageReference, IssuingAuthorityID, MessageType, StatusHeader.StatusType,
    ''' PermitNumber and each status message's ErrorID and MessageDescription1 have Replace called
    ''' on them directly, so they must not be Nothing. The UCR fields are guarded by Len, which
    ''' gives 0 for Nothing.
    ''' </summary>
    Public Shared Function WriteArchieveRejectionMessageXML(ByVal objRejectionMessage As RejectionMessage) As String

        Dim iCount As Integer
        Dim strXML As New System.Text.StringBuilder
        iCount = 0
        Dim strTempData As String = ""
        Dim strTempRepData As String = ""
        Dim xml As New XmlDocument

        'Start Writing the XML - Header - Start

        strXML.Append("<RejectionMessage>")

        ' Ampersands are replaced first. Done later, the & in "&lt;" would become "&amp;lt;".
        strTempData = objRejectionMessage.Header.MessageReference.Replace("&", "&amp;")
        strTempData = strTempData.Replace("""", "&quot;")
        strTempData = strTempData.Replace("'", "&apos;")
        strTempData = strTempData.Replace("<", "&lt;")
        strTempData = strTempData.Replace(">", "&gt;")
        ' MessageReference is written even when it is empty, producing an empty element, unlike
        ' the date and UCR parts.
        strXML.Append("<cbc:MessageReference>" & strTempData & "</cbc:MessageReference>")

        ' A date equal to either the MinDate constant or the literal #12:00:00 AM#, which is the
        ' default Date value, is treated as unset and its element is left out. The Or evaluates
        ' both comparisons.
        If DateTime.Compare(objRejectionMessage.TradeNetMessage.DateReceived, CalnoRix.Utilities.CalnoRixConstant.MinDate()) = 0 Or DateTime.Compare(objRejectionMessage.TradeNetMessage.DateReceived, #12:00:00 AM#) = 0 Then
        Else
            ' The 14-digit format has no separators: four digits of year, then two digits each of
            ' month, day, 24-hour hour, minute and second.
            strXML.Append("<cbc:DateReceived>" & Format(objRejectionMessage.TradeNetMessage.DateReceived, "yyyyMMddHHmmss") & "</cbc:DateReceived>")
        End If

        If DateTime.Compare(objRejectionMessage.TradeNetMessage.DateSubmitted, CalnoRix.Utilities.CalnoRixConstant.MinDate()) = 0 Or DateTime.Compare(objRejectionMessage.TradeNetMessage.DateSubmitted, #12:00:00 AM#) = 0 Then
        Else
            strXML.Append("<cbc:DateSubmitted>" & Format(objRejectionMessage.TradeNetMessage.DateSubmitted, "yyyyMMddHHmmss") & "</cbc:DateSubmitted>")
        End If

        ' The UniqueReferenceNumber wrapper is written only if at least one of the three UCR parts
        ' is non-empty, and inside it each part appears only when it has a value.
        If Len(objRejectionMessage.HeaderUCRID) > 0 Or Len(objRejectionMessage.HeaderUCRDate) > 0 Or Len(objRejectionMessage.HeaderUCRSequence) > 0 Then
            strXML.Append("<cac:UniqueReferenceNumber>")
            If Len(objRejectionMessage.HeaderUCRID) > 0 Then
                strTempData = objRejectionMessage.HeaderUCRID.Replace("&", "&amp;")
                strTempData = strTempData.Replace("""", "&quot;")
                strTempData = strTempData.Replace("'", "&apos;")
                strTempData = strTempData.Replace("<", "&lt;")
                strTempData = strTempData.Replace(">", "&gt;")
                strXML.Append("<cbc:ID>" & strTempData & "</cbc:ID>")
            End If
            If Len(objRejectionMessage.HeaderUCRDate) > 0 Then
                strTempData = objRejectionMessage.HeaderUCRDate.Replace("&", "&amp;")
                strTempData = strTempData.Replace("""", "&quot;")
                strTempData = strTempData.Replace("'", "&apos;")
                strTempData = strTempData.Replace("<", "&lt;")
                strTempData = strTempData.Replace(">", "&gt;")
                strXML.Append("<cbc:Date>" & strTempData & "</cbc:Date>")
            End If
            If Len(objRejectionMessage.HeaderUCRSequence) > 0 Then
                strTempData = objRejectionMessage.HeaderUCRSequence.Replace("&", "&amp;")
                strTempData = strTempData.Replace("""", "&quot;")
                strTempData = strTempData.Replace("'", "&apos;")
                strTempData = strTempData.Replace("<", "&lt;")
                strTempData = strTempData.Replace(">", "&gt;")
                ' The sequence is parsed with CInt and padded to four digits, so "7" becomes 0007
                ' and "123" becomes 0123. A non-numeric value makes CInt throw, and the whole
                ' method fails.
                strXML.Append("<cbc:SequenceNumeric>" & Format(CInt(strTempData), "0000") & "</cbc:SequenceNumeric>")
            End If
            strXML.Append("</cac:UniqueReferenceNumber>")
        End If

        strTempData = objRejectionMessage.Header.IssuingAuthorityID.Replace("&", "&amp;")
        strTempData = strTempData.Replace("""", "&quot;")
        strTempData = strTempData.Replace("'", "&apos;")
        strTempData = strTempData.Replace("<", "&lt;")
        strTempData = strTempData.Replace(">", "&gt;")
        strXML.Append("<cbc:IssuingAuthorityID>" & strTempData & "</cbc:IssuingAuthorityID>")

        strTempData = objRejectionMessage.Header.MessageType.Replace("&", "&amp;")
        strTempData = strTempData.Replace("""", "&quot;")
        strTempData = strTempData.Replace("'", "&apos;")
        strTempData = strTempData.Replace("<", "&lt;")
        strTempData = strTempData.Replace(">", "&gt;")
        ' The header's MessageType is what gets written under the CommonAccessReference element
        ' name.
        strXML.Append("<cbc:CommonAccessReference>" & strTempData & "</cbc:CommonAccessReference>")

        strTempData = objRejectionMessage.StatusHeader.StatusType.Replace("&", "&amp;")
        strTempData = strTempData.Replace("""", "&quot;")
        strTempData = strTempData.Replace("'", "&apos;")
        strTempData = strTempData.Replace("<", "&lt;")
        strTempData = strTempData.Replace(">", "&gt;")
        strXML.Append("<cbc:StatusType>" & strTempData & "</cbc:StatusType>")

        strTempData = objRejectionMessage.StatusHeader.PermitNumber.Replace("&", "&amp;")
        strTempData = strTempData.Replace("""", "&quot;")
        strTempData = strTempData.Replace("'", "&apos;")
        strTempData = strTempData.Replace("<", "&lt;")
        strTempData = strTempData.Replace(">", "&gt;")
        strXML.Append("<cbc:PermitNumber>" & strTempData & "</cbc:PermitNumber>")
        ' Each status message yields one complete RejectionDetail element, so an empty collection
        ' gives a message with no detail elements at all.
        For Each objStatusMessage As StatusMessage In objRejectionMessage.StatusMessage

            strTempData = objStatusMessage.ErrorID.Replace("&", "&amp;")
            strTempData = strTempData.Replace("""", "&quot;")
            strTempData = strTempData.Replace("'", "&apos;")
            strTempData = strTempData.Replace("<", "&lt;")
            strTempData = strTempData.Replace(">", "&gt;")

            strXML.Append("<cac:RejectionDetail><cbc:ErrorID>" & strTempData & "</cbc:ErrorID>")

            strTempData = (objStatusMessage.MessageDescription1).Replace("&", "&amp;")
            strTempData = strTempData.Replace("""", "&quot;")
            strTempData = strTempData.Replace("'", "&apos;")
            strTempData = strTempData.Replace("<", "&lt;")
            strTempData = strTempData.Replace(">", "&gt;")

            strXML.Append("<cbc:ErrorDescription>" & strTempData & "</cbc:ErrorDescription>")
            ' ErrorSequence is concatenated directly, relying on Option Strict Off to turn it into
            ' text.
            strXML.Append("<cbc:ErrorSequenceNumeric>" & objStatusMessage.ErrorSequence & "</cbc:ErrorSequenceNumeric></cac:RejectionDetail>")

        Next
        strXML.Append("</RejectionMessage>")
        Return strXML.ToString()

    End Function

End Class
