Option Explicit On
Option Strict Off
Imports TradEPermit.UC

Public Class CancellationXML

    ''' <summary>
    ''' Reads the header and one party; neither object may be Nothing, since their properties are
    ''' read without a check.
    ''' </summary>
    Public Shared Function WriteCancellation(ByVal objHeader As Header, ByVal objParty As Party) As String

        Dim strXML As New System.Text.StringBuilder

        ' The outer test is exactly the union of the two inner tests, so an all-empty header and
        ' party give an empty string. Example: with only TelephoneNumber set, the result is a
        ' Cancellation holding a DeclarantParty with only a Telephone element and no
        ' CancellationHeader.
        If Len(objHeader.MessageReference) > 0 Or Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Or Len(objHeader.DeclarantID) > 0 Or Len(objHeader.MessageType) > 0 Or Len(objHeader.DeclarationType) > 0 Or Len(objHeader.CancellationReasonCode) > 0 Or Len(objParty.TelephoneNumber) > 0 Or Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then

            strXML.Append("<cac:Cancellation>")

            ' DeclarationIndicator is not part of this test, so a header holding only that value
            ' produces no CancellationHeader.
            If Len(objHeader.MessageReference) > 0 Or Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Or Len(objHeader.DeclarantID) > 0 Or Len(objHeader.MessageType) > 0 Or Len(objHeader.DeclarationType) > 0 Or Len(objHeader.CancellationReasonCode) > 0 Then
                strXML.Append("<cac:CancellationHeader>")
                If Len(objHeader.MessageReference) > 0 Then
                    strXML.Append("<cbc:MessageReference>" & EscapeXmlText(objHeader.MessageReference) & "</cbc:MessageReference>")
                End If
                ' The UCR parts follow the same rule as the header: the UniqueReferenceNumber
                ' wrapper appears only when one of them is set. Here the sequence is escaped as
                ' text rather than reformatted.
                If Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Then
                    strXML.Append("<cac:UniqueReferenceNumber>")
                    If Len(objHeader.UCRID) > 0 Then
                        strXML.Append("<cbc:ID>" & EscapeXmlText(objHeader.UCRID) & "</cbc:ID>")
                    End If
                    If Len(objHeader.UCRDate) > 0 Then
                        strXML.Append("<cbc:Date>" & EscapeXmlText(objHeader.UCRDate) & "</cbc:Date>")
                    End If
                    If Len(objHeader.UCRSequence) > 0 Then
                        strXML.Append("<cbc:SequenceNumeric>" & EscapeXmlText(objHeader.UCRSequence) & "</cbc:SequenceNumeric>")
                    End If
                    strXML.Append("</cac:UniqueReferenceNumber>")
                End If
                If Len(objHeader.DeclarantID) > 0 Then
                    strXML.Append("<cbc:DeclarantID>" & EscapeXmlText(objHeader.DeclarantID) & "</cbc:DeclarantID>")
                End If
                If Len(objHeader.MessageType) > 0 Then
                    strXML.Append("<cbc:CommonAccessReference>" & EscapeXmlText(objHeader.MessageType) & "</cbc:CommonAccessReference>")
                End If
                If Len(objHeader.DeclarationType) > 0 Then
                    strXML.Append("<cbc:DeclarationType>" & EscapeXmlText(objHeader.DeclarationType) & "</cbc:DeclarationType>")
                End If
                ' Written whenever the header block is, even if unset. The text from CStr is
                ' lowered, so a Boolean True becomes "true".
                strXML.Append("<cbc:DeclarationIndicator>" & CStr(objHeader.DeclarationIndicator).ToLower & "</cbc:DeclarationIndicator>")
                If Len(objHeader.CancellationReasonCode) > 0 Then
					strXML.Append("<cbc:CancellationReasonCode>" & EscapeXmlText(objHeader.CancellationReasonCode) & "</cbc:CancellationReasonCode>")
                End If
                strXML.Append("</cac:CancellationHeader>")
            End If

            If Len(objParty.TelephoneNumber) > 0 Or Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then
                strXML.Append("<cac:DeclarantParty>")
                ' PersonInformation holds the IC number and names, while Telephone sits beside it
                ' directly in DeclarantParty. Each non-empty name becomes its own Name element in
                ' the order 1, 2, 3, so a party with only Name2 gets a single Name.
                If Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then
                    strXML.Append("<cac:PersonInformation>")
                    If Len(objParty.ICNumber) > 0 Then
                        strXML.Append("<cbc:CodeValue>" & EscapeXmlText(objParty.ICNumber) & "</cbc:CodeValue>")
                    End If
                    If Len(objParty.Name1) > 0 Then
                        strXML.Append("<cbc:Name>" & EscapeXmlText(objParty.Name1) & "</cbc:Name>")
                    End If
                    If Len(objParty.Name2) > 0 Then
                        strXML.Append("<cbc:Name>" & EscapeXmlText(objParty.Name2) & "</cbc:Name>")
                    End If
                    If Len(objParty.Name3) > 0 Then
                        strXML.Append("<cbc:Name>" & EscapeXmlText(objParty.Name3) & "</cbc:Name>")
                    End If
                    strXML.Append("</cac:PersonInformation>")
                End If
                If Len(objParty.TelephoneNumber) > 0 Then
                    strXML.Append("<cbc:Telephone>" & EscapeXmlText(objParty.TelephoneNumber) & "</cbc:Telephone>")
                End If
                strXML.Append("</cac:DeclarantParty>")
            End If
            strXML.Append("</cac:Cancellation>")
        End If

        Return strXML.ToString()
    End Function
    ''' <summary>
    ''' This report form writes the full element tree unconditionally, so every element appears even
    ''' with no data, and EscapeXmlText turns Nothing fields into empty elements. Here
    ''' DeclarationIndicator is written as CStr returns it, without lowering its case.
    ''' </summary>
    Public Shared Function WriteCancellationReport(ByVal objHeader As Header, ByVal objParty As Party) As String
        Dim strXML As New System.Text.StringBuilder
        strXML.Append("<cac:Cancellation>")
        strXML.Append("<cac:CancellationHeader>")
        strXML.Append("<cbc:MessageReference>" & EscapeXmlText(objHeader.MessageReference) & "</cbc:MessageReference>")
        strXML.Append("<cac:UniqueReferenceNumber>")
        strXML.Append("<cbc:ID>" & EscapeXmlText(objHeader.UCRID) & "</cbc:ID>")
        strXML.Append("<cbc:Date>" & EscapeXmlText(objHeader.UCRDate) & "</cbc:Date>")
        strXML.Append("<cbc:SequenceNumeric>" & EscapeXmlText(objHeader.UCRSequence) & "</cbc:SequenceNumeric>")
        strXML.Append("</cac:UniqueReferenceNumber>")
        strXML.Append("<cbc:DeclarantID>" & EscapeXmlText(objHeader.DeclarantID) & "</cbc:DeclarantID>")
        strXML.Append("<cbc:CommonAccessReference>" & EscapeXmlText(objHeader.MessageType) & "</cbc:CommonAccessReference>")
        strXML.Append("<cbc:DeclarationType>" & EscapeXmlText(objHeader.DeclarationType) & "</cbc:DeclarationType>")
        strXML.Append("<cbc:DeclarationIndicator>" & CStr(objHeader.DeclarationIndicator) & "</cbc:DeclarationIndicator>")
        strXML.Append("<cbc:CancellationReasonCode>" & EscapeXmlText(objHeader.CancellationReasonCode) & "</cbc:CancellationReasonCode>")
        strXML.Append("</cac:CancellationHeader>")
        strXML.Append("<cac:DeclarantParty>")
        strXML.Append("<cac:PersonInformation>")
        strXML.Append("<cbc:CodeValue>" & EscapeXmlText(objParty.ICNumber) & "</cbc:CodeValue>")
        strXML.Append("<cbc:Name>" & EscapeXmlText(objParty.Name1) & "</cbc:Name>")
        strXML.Append("<cbc:Name>" & EscapeXmlText(objParty.Name2) & "</cbc:Name>")
        strXML.Append("<cbc:Name>" & EscapeXmlText(objParty.Name3) & "</cbc:Name>")
        strXML.Append("</cac:PersonInformation>")
        strXML.Append("<cbc:Telephone>" & EscapeXmlText(objParty.TelephoneNumber) & "</cbc:Telephone>")
        strXML.Append("</cac:DeclarantParty>")
        strXML.Append("</cac:Cancellation>")
        Return strXML.ToString()
    End Function
    ''' <summary>
    ''' Writes the update and cancellation codes with their descriptions. Each description is looked
    ''' up through NewTradeNetResponseXML using a file in the directory returned by getXMLDirectory:
    ''' UpdateIndicator.xml for the update code and ReasonForCancellation.xml for the reason code.
    ''' </summary>
    Public Shared Function WriteCancellationReport(ByVal strUpdatecode As String, ByVal strUpdatePermitNo As String, ByVal strReplacementPermitNo As String, ByVal strCNLReasonCode As String) As String
        Dim strXML As New System.Text.StringBuilder
        Dim strFilename As String
        Dim strUpdateCode1 As String
        strUpdateCode1 = CalnoRix.Utilities.CalnoRixRegReader.getXMLDirectory() & "UpdateIndicator.xml"
        strFilename = CalnoRix.Utilities.CalnoRixRegReader.getXMLDirectory() & "ReasonForCancellation.xml"
        strXML.Append("<cac:Cancellation>")
        strXML.Append("<cbc:UpdateConditionCode>" & EscapeXmlText(strUpdatecode) & "</cbc:UpdateConditionCode>")
        strXML.Append("<cbc:UpdateCondition>" & NewTradeNetResponseXML.CLNConditionCode(strUpdateCode1, strUpdatecode) & "</cbc:UpdateCondition>")
        strXML.Append("<cbc:CancellationReasonCode>" & EscapeXmlText(strCNLReasonCode) & "</cbc:CancellationReasonCode>")
        strXML.Append("<cbc:CancellationReason>" & NewTradeNetResponseXML.CLNReason(strFilename, strCNLReasonCode) & "</cbc:CancellationReason>")
        ' The permit numbers are escaped and written even when empty, giving empty elements.
        strXML.Append("<cbc:UpdatePermitNo>" & EscapeXmlText(strUpdatePermitNo) & "</cbc:UpdatePermitNo>")
        strXML.Append("<cbc:ReplacementPermitNo>" & EscapeXmlText(strReplacementPermitNo) & "</cbc:ReplacementPermitNo>")
        strXML.Append("</cac:Cancellation>")
        Return strXML.ToString
    End Function
    ''' <summary>
    ''' Produces the same six elements, in the same order, as the code-based WriteCancellationReport
    ''' but with every value empty, so the fragment keeps its shape when there is no cancellation
    ''' data.
    ''' </summary>
    Public Shared Function WriteCancellationNullReport1() As String
        Dim strXML As New System.Text.StringBuilder
        strXML.Append("<cac:Cancellation>")
        strXML.Append("<cbc:UpdateConditionCode></cbc:UpdateConditionCode>")
        strXML.Append("<cbc:UpdateCondition></cbc:UpdateCondition>")
        strXML.Append("<cbc:CancellationReasonCode></cbc:CancellationReasonCode>")
        strXML.Append("<cbc:CancellationReason></cbc:CancellationReason>")
        strXML.Append("<cbc:UpdatePermitNo></cbc:UpdatePermitNo>")
        strXML.Append("<cbc:ReplacementPermitNo></cbc:ReplacementPermitNo>")
        strXML.Append("</cac:Cancellation>")

        Return strXML.ToString
    End Function
    ''' <summary>
    ''' Shared by every writer here; an input such as a&lt;b &amp; 'c' comes back as a&amp;lt;b
    ''' &amp;amp; &amp;apos;c&amp;apos;.
    ''' </summary>
    Private Shared Function EscapeXmlText(ByVal strValue As String) As String
        ' A Nothing value yields an empty string, which is how the report writers turn unset
        ' fields into empty elements.
        If strValue Is Nothing Then
            Return ""
        End If
        ' The & must go first, or the entities added below would be escaped again, so "<" would
        ' end up as "&amp;lt;".
        Dim strTempData As String = strValue.Replace("&", "&amp;")
        ' Quotes are escaped too, so the result can also be used inside a quoted attribute value.
        strTempData = strTempData.Replace("""", "&quot;")
        strTempData = strTempData.Replace("'", "&apos;")
        strTempData = strTempData.Replace("<", "&lt;")
        strTempData = strTempData.Replace(">", "&gt;")
        Return strTempData
    End Function
End Class
