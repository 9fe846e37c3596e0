' Serialises one header, party, transport, permit and trade message record into a single
' MessageStatus XML fragment returned as a string. WriteMessageStatus appends each section to one
' StringBuilder only when the fields that gate it are non-empty, and passes every free-text value
' except the two dates through XmlText for escaping. The whole fragment hinges on the outer test:
' if none of the listed header or party fields is set, the result is an empty string even when
' transport, permit or message fields are filled.
Imports System.Text
Imports TradEPermit.UC

Public Class MessageStatusXML
    Public Shared Function WriteMessageStatus(ByVal objHeader As Header, objParty As Party, objTransport As Transport, objPermit As Permit, objTradeNetMessage As TradeNetMessage) As String
        Dim objStringBuilder As New StringBuilder

        ' Len treats Nothing as length 0, so unset and empty fields behave the same here and in
        ' every test below; JobNumber is not in this list, so a header with only a JobNumber
        ' produces nothing.
        If Len(objHeader.MessageReference) > 0 Or Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Or Len(objHeader.DeclarantID) > 0 Or Len(objHeader.MessageType) > 0 Or Len(objHeader.DeclarationType) > 0 Or Len(objHeader.CancellationReasonCode) > 0 Or Len(objParty.TelephoneNumber) > 0 Or Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then
            objStringBuilder.Append("<cac:MessageStatus>")

            'JobNumber
            If Len(objHeader.JobNumber) > 0 Or Len(objHeader.MessageType) > 0 Or Len(objHeader.DeclarationType) > 0 Then
                objStringBuilder.Append("<cac:MessageStatusHeader>")
                If Len(objHeader.JobNumber) > 0 Then
                    objStringBuilder.Append("<cbc:JobNumber>" + XmlText(objHeader.JobNumber) + "</cbc:JobNumber>")
                End If
                If Len(objHeader.MessageType) > 0 Then
                    objStringBuilder.Append("<cbc:MessageType>" + XmlText(objHeader.MessageType) + "</cbc:MessageType>")
                End If
                If Len(objHeader.DeclarationType) > 0 Then
                    objStringBuilder.Append("<cbc:DeclarationType>" + XmlText(objHeader.DeclarationType) + "</cbc:DeclarationType>")
                End If
                objStringBuilder.Append("</cac:MessageStatusHeader>")
            End If


            ' If only TelephoneNumber is set, the inner test below fails, so DeclarantParty is
            ' written empty and the number is dropped.
            If Len(objParty.TelephoneNumber) > 0 Or Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then
                'DeclarantParty
                objStringBuilder.Append("<cac:DeclarantParty>")
                If Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then

                    ' CodeValue comes first, then up to three Name elements, one per non-empty
                    ' name field, then the telephone.
                    If Len(objParty.ICNumber) > 0 Then
                        objStringBuilder.Append("<cbc:CodeValue>" + XmlText(objParty.ICNumber) + "</cbc:CodeValue>")
                    End If
                    If Len(objParty.Name1) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name1) + "</cbc:Name>")
                    End If

                    If Len(objParty.Name2) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name2) + "</cbc:Name>")
                    End If

                    If Len(objParty.Name3) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name3) + "</cbc:Name>")
                    End If

                    If Len(objParty.TelephoneNumber) > 0 Then
                        objStringBuilder.Append("<cbc:Telephone>" + XmlText(objParty.TelephoneNumber) + "</cbc:Telephone>")
                    End If

                End If
                objStringBuilder.Append("</cac:DeclarantParty>")

                ' Type selects at most one of ImporterParty or ExporterParty, repeating the names
                ' already written under DeclarantParty; any other Type, including Nothing, adds
                ' neither.
                If objParty.Type = "IM" Then
                    objStringBuilder.Append("<cac:ImporterParty>")
                    If Len(objParty.Name1) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name1) + "</cbc:Name>")
                    End If
                    If Len(objParty.Name2) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name2) + "</cbc:Name>")
                    End If
                    If Len(objParty.Name3) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name3) + "</cbc:Name>")
                    End If
                    objStringBuilder.Append("</cac:ImporterParty>")

                End If

                If objParty.Type = "EX" Then
                    objStringBuilder.Append("<cac:ExporterParty>")
                    If Len(objParty.Name1) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name1) + "</cbc:Name>")
                    End If
                    If Len(objParty.Name2) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name2) + "</cbc:Name>")
                    End If
                    If Len(objParty.Name3) > 0 Then
                        objStringBuilder.Append("<cbc:Name>" + XmlText(objParty.Name3) + "</cbc:Name>")
                    End If
                    objStringBuilder.Append("</cac:ExporterParty>")

                End If
            End If

            ' TransportModeCode only gates the section and is never written; a Direction other
            ' than "IN" or "OU" leaves an empty Transport element.
            If Len(objTransport.TransportModeCode) > 0 Or Len(objTransport.Direction) > 0 Then
                objStringBuilder.Append("<cac:Transport>")
                If objTransport.Direction = "IN" Then
                    objStringBuilder.Append("<cac:InwardTransport>")
                    If Len(objTransport.VesselName) > 0 Then
                        objStringBuilder.Append("<cac:VesselName>" + XmlText(objTransport.VesselName) + "</cac:VesselName>")
                    End If
                    objStringBuilder.Append("</cac:InwardTransport>")
                End If

                If objTransport.Direction = "OU" Then
                    objStringBuilder.Append("<cac:OutwardTransport>")
                    If Len(objTransport.VesselName) > 0 Then
                        objStringBuilder.Append("<cac:VesselName>" + XmlText(objTransport.VesselName) + "</cac:VesselName>")
                    End If
                    objStringBuilder.Append("</cac:OutwardTransport>")
                End If
                objStringBuilder.Append("</cac:Transport>")
            End If

            ' The permit's JobNumber only gates the element; only PermitNumber is written inside
            ' it.
            If Len(objPermit.JobNumber) > 0 Or Len(objPermit.PermitNumber) > 0 Then
                'Permit 
                objStringBuilder.Append("<cac:Permit>")
                If Len(objPermit.PermitNumber) > 0 Then
                    objStringBuilder.Append("<cac:PermitNumber>" + XmlText(objPermit.PermitNumber) + "</cac:PermitNumber>")
                End If
                objStringBuilder.Append("</cac:Permit>")
            End If

            ' The inner MessageStatus below reuses the outer wrapper's element name one level
            ' deeper; a message that has only dates, with no JobNumber or MessageStatus, is
            ' omitted entirely.
            If Len(objTradeNetMessage.JobNumber) > 0 Or Len(objTradeNetMessage.MessageStatus) > 0 Then
                'TradeNetMessage
                objStringBuilder.Append("<cac:TradenetMessage>")
                If Len(objTradeNetMessage.DateSubmitted) > 0 Then
                    ' The dates are concatenated as they are, without XmlText.
                    objStringBuilder.Append("<cac:DateSubmitted>" & objTradeNetMessage.DateSubmitted & "</cac:DateSubmitted>")
                End If
                If Len(objTradeNetMessage.DateReceived) > 0 Then
                    objStringBuilder.Append("<cac:DateReceived>" & objTradeNetMessage.DateReceived & "</cac:DateReceived>")
                End If
                If Len(objTradeNetMessage.MessageStatus) > 0 Then
                    objStringBuilder.Append("<cac:MessageStatus>" + XmlText(objTradeNetMessage.MessageStatus) + "</cac:MessageStatus>")
                End If
                objStringBuilder.Append("</cac:TradenetMessage>")
            End If
            objStringBuilder.Append("</cac:MessageStatus>")
        End If

        Return objStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Escapes the five XML special characters, ampersand first so the entities added afterwards
    ''' keep their own ampersands; "Tom &amp; 'Jo'" becomes "Tom &amp;amp; &amp;apos;Jo&amp;apos;".
    ''' Nothing is returned unchanged, though every caller checks Len first and so never passes it.
    ''' </summary>
    Private Shared Function XmlText(value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Dim strTemp As String = value.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        Return strTemp
    End Function


End Class
