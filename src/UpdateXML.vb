' Serializes an Update object into a cac:Update XML fragment, built as a string with open and
' close tags rather than through an XML writer. WriteUpdate writes only the parts that hold data.
' WriteUpdateReport writes the full element tree and keeps empty values. Both run the same
' five-step text escape on string values and both cap extension and amendment reasons at four
' each. WriteUpdate sets each reason item's Qualifier and calls LoadRecord on it, and
' WriteUpdateReport picks reasons by that Qualifier, so the report sees whatever qualifiers were
' already set on the same objects.
Imports TradEPermit.UC
''' <summary>
''' Holds only Shared functions and no fields, so callers use it without creating an instance and
''' share no state between calls.
''' </summary>
Public Class UpdateXML
    ''' <summary>
    ''' Appends each element to one StringBuilder in a fixed order: indicator code, request number,
    ''' permit numbers, then Refund, then Amendment. Len returns 0 for Nothing, so a Nothing string
    ''' field is treated like an empty one and skipped, and Replace is never called on it. The cac
    ''' and cbc prefixes are not declared here, so the result only parses inside a document that
    ''' declares them.
    ''' </summary>
    Public Shared Function WriteUpdate(ByVal objUpdate As Update) As String
        ' Counts reason items examined in each reason loop, and is reset between the loops so each
        ' gets its own limit of four.
        Dim k As Integer = 0
        Dim tmpLines As String
        Dim sbDetails As New System.Text.StringBuilder()
        ' Refund fields, the indicator code, a positive amended-field count and amendment or
        ' extension reasons open the element. UpdateRequestNumber or the permit numbers on their
        ' own produce an empty string.
        If Len(objUpdate.Refund.RefundReferenceNumber) > 0 Or Len(objUpdate.Refund.ReasonCode) > 0 Or Len(objUpdate.Refund.Reason1) > 0 _
            Or Len(objUpdate.Refund.Reason2) > 0 Or Len(objUpdate.Refund.Reason3) > 0 Or Len(objUpdate.Refund.Reason4) > 0 Or _
            Len(objUpdate.UpdateIndicatorCode) > 0 Or objUpdate.Amendment.NumberOfAmendedFields > 0 _
            Or objUpdate.Amendment.AmendmentReasonsS.Count <> 0 Or objUpdate.Amendment.ExtensionReasonsS.Count <> 0 Then
            ' The opening tag is appended here and the closing tag at the end of this same block,
            ' so the tags stay balanced whatever subset of fields follows.
            sbDetails.Append("<cac:Update>")
            If Len(objUpdate.UpdateIndicatorCode) > 0 Then
                ' Ampersand must be replaced first; run after the other replacements, it would
                ' turn "&lt;" into "&amp;lt;". Every escape chain in this file keeps that order.
                tmpLines = objUpdate.UpdateIndicatorCode.Replace("&", "&amp;")
                tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                tmpLines = tmpLines.Replace("<", "&lt;")
                tmpLines = tmpLines.Replace(">", "&gt;")
                ' For example, the value R&D 'X' is wrapped as R&amp;D &apos;X&apos;, so quotes
                ' and markup characters in the data cannot end the element early.
                sbDetails.Append("<cbc:UpdateIndicatorCode>" + tmpLines + "</cbc:UpdateIndicatorCode>")
            End If
            If Len(objUpdate.UpdateRequestNumber) > 0 Then
                ' ToString is applied before the escape chain so that Replace runs on a String
                ' value.
                tmpLines = objUpdate.UpdateRequestNumber.ToString.Replace("&", "&amp;")
                tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                tmpLines = tmpLines.Replace("<", "&lt;")
                tmpLines = tmpLines.Replace(">", "&gt;")
                sbDetails.Append("<cbc:UpdateRequestNumber>" + tmpLines + "</cbc:UpdateRequestNumber>")
            End If
            If Len(objUpdate.UpdatePermitNumber) > 0 Then
                tmpLines = objUpdate.UpdatePermitNumber.Replace("&", "&amp;")
                tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                tmpLines = tmpLines.Replace("<", "&lt;")
                tmpLines = tmpLines.Replace(">", "&gt;")
                sbDetails.Append("<cbc:UpdatePermitNumber>" + tmpLines + "</cbc:UpdatePermitNumber>")
            End If
            If Len(objUpdate.ReplacementPermitNumber) > 0 Then
                tmpLines = objUpdate.ReplacementPermitNumber.Replace("&", "&amp;")
                tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                tmpLines = tmpLines.Replace("<", "&lt;")
                tmpLines = tmpLines.Replace(">", "&gt;")
                sbDetails.Append("<cbc:ReplacementPermitNumber>" + tmpLines + "</cbc:ReplacementPermitNumber>")
            End If
            ' Refund is opened only when at least one of its six fields is non-empty, so an update
            ' with only permit numbers or an indicator code gets no empty Refund element.
            If Len(objUpdate.Refund.RefundReferenceNumber) > 0 Or Len(objUpdate.Refund.ReasonCode) > 0 Or _
                Len(objUpdate.Refund.Reason1) > 0 Or Len(objUpdate.Refund.Reason2) > 0 Or Len(objUpdate.Refund.Reason3) > 0 _
                    Or Len(objUpdate.Refund.Reason4) > 0 Then
                sbDetails.Append("<cac:Refund>")
                If Len(objUpdate.Refund.RefundReferenceNumber) > 0 Then
                    tmpLines = objUpdate.Refund.RefundReferenceNumber.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:RefundNumber>" + tmpLines + "</cbc:RefundNumber>")
                End If
                If Len(objUpdate.Refund.ReasonCode) > 0 Then
                    tmpLines = objUpdate.Refund.ReasonCode.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:ReasonCode>" + tmpLines + "</cbc:ReasonCode>")
                End If
                ' Reason1 to Reason4 all map to the same repeated cbc:Reason element, in numbered
                ' order, and an empty one is skipped without a gap: with Reason1 and Reason3 set,
                ' two Reason elements are written.
                If Len(objUpdate.Refund.Reason1) > 0 Then
                    tmpLines = objUpdate.Refund.Reason1.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")
                End If
                If Len(objUpdate.Refund.Reason2) > 0 Then
                    tmpLines = objUpdate.Refund.Reason2.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")
                End If
                If Len(objUpdate.Refund.Reason3) > 0 Then
                    tmpLines = objUpdate.Refund.Reason3.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")
                End If
                If Len(objUpdate.Refund.Reason4) > 0 Then
                    tmpLines = objUpdate.Refund.Reason4.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")
                End If
                sbDetails.Append("</cac:Refund>")
            End If
            ' Amendment opens only on a positive count or a non-empty reason collection.
            ' SCUpdateInformations entries and the extension indicator are written only inside it
            ' and do not open it on their own, so with a zero count and both reason lists empty
            ' they are left out.
            If objUpdate.Amendment.NumberOfAmendedFields > 0 Or objUpdate.Amendment.AmendmentReasonsS.Count <> 0 _
            Or objUpdate.Amendment.ExtensionReasonsS.Count <> 0 Then
                sbDetails.Append("<cac:Amendment>")
                ' Zero and negative counts are omitted.
                If objUpdate.Amendment.NumberOfAmendedFields > 0 Then
                    sbDetails.Append("<cbc:NumberOfAmended>" + CStr(objUpdate.Amendment.NumberOfAmendedFields) + "</cbc:NumberOfAmended>")
                End If
                For Each objSCIn As UpdatePermitSCInformation In objUpdate.Amendment.SCUpdateInformations
                    ' An entry is written only when its first summary code or its update type is
                    ' set, so an entry holding only codes 2 to 5 is skipped entirely.
                    If Len(objSCIn.UpdateSummaryCode1) > 0 Or Len(objSCIn.UpdateType) > 0 Then
                        sbDetails.Append("<cac:SCUpdateInformation>")
                        ' Set codes become repeated UpdateSummaryCode elements in order 1 to 5,
                        ' with empty ones dropped, followed by UpdateType.
                        If Len(objSCIn.UpdateSummaryCode1) > 0 Then
                            tmpLines = objSCIn.UpdateSummaryCode1.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")
                        End If
                        If Len(objSCIn.UpdateSummaryCode2) > 0 Then
                            tmpLines = objSCIn.UpdateSummaryCode2.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")
                        End If
                        If Len(objSCIn.UpdateSummaryCode3) > 0 Then
                            tmpLines = objSCIn.UpdateSummaryCode3.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")
                        End If
                        If Len(objSCIn.UpdateSummaryCode4) > 0 Then
                            tmpLines = objSCIn.UpdateSummaryCode4.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")
                        End If
                        If Len(objSCIn.UpdateSummaryCode5) > 0 Then
                            tmpLines = objSCIn.UpdateSummaryCode5.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")
                        End If
                        If Len(objSCIn.UpdateType) > 0 Then
                            tmpLines = objSCIn.UpdateType.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:UpdateType>" + tmpLines + "</cbc:UpdateType>")
                        End If
                        sbDetails.Append("</cac:SCUpdateInformation>")
                    End If
                Next
                ' Written only when True; CStr gives True, which is lowered to the XML boolean
                ' form true, so false never appears in this output.
                If objUpdate.Amendment.PermitValidityExtensionIndicator Then
                    sbDetails.Append("<cbc:PermitValidityExtensionIndicator>" + CStr(objUpdate.Amendment.PermitValidityExtensionIndicator).ToLower + "</cbc:PermitValidityExtensionIndicator>")
                End If
                ' Qualifier is set to EXT and LoadRecord is called before the limit check, so
                ' every item in the collection gets both, including items past the fourth.
                For Each objReason As AmendmentReasons In objUpdate.Amendment.ExtensionReasonsS
                    objReason.Qualifier = "EXT"
                    objReason.LoadRecord()
                    ' k counts items examined, not elements written. With six items where the
                    ' second has an empty Reason, items 1, 3 and 4 are written and items 5 and 6
                    ' are not, giving three elements.
                    If k < 4 Then
                        ' Reason is read after LoadRecord, so the text tested and written is the
                        ' value present once that call returns.
                        If Len(objReason.Reason) > 0 Then
                            tmpLines = objReason.Reason.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:ExtensionReason>" + tmpLines + "</cbc:ExtensionReason>")
                        End If
                        k = k + 1
                    End If
                Next
                ' Resetting k gives the amendment reasons their own limit of four; without it,
                ' four extension items would leave no room for any amendment reason.
                k = 0
                For Each objReason As AmendmentReasons In objUpdate.Amendment.AmendmentReasonsS
                    ' Same stamping and limit as the extension loop but with AME, and amendment
                    ' reasons always follow extension reasons in the output.
                    objReason.Qualifier = "AME"
                    objReason.LoadRecord()
                    If k < 4 Then
                        If Len(objReason.Reason) > 0 Then
                            tmpLines = objReason.Reason.Replace("&", "&amp;")
                            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                            tmpLines = tmpLines.Replace("<", "&lt;")
                            tmpLines = tmpLines.Replace(">", "&gt;")
                            sbDetails.Append("<cbc:AmendmentReason>" + tmpLines + "</cbc:AmendmentReason>")
                        End If
                        k = k + 1
                    End If
                Next
                k = 0
                sbDetails.Append("</cac:Amendment>")
            End If
            ' The result is either this complete Update fragment or an empty string when the
            ' opening condition failed.
            sbDetails.Append("</cac:Update>")
        End If
        Return sbDetails.ToString()
    End Function
    ''' <summary>
    ''' Builds the same element tree as WriteUpdate but writes every scalar element without a length
    ''' check, so empty values give elements with no content and Refund and Amendment always appear.
    ''' Each string property read here must hold a value, because Replace is called on it directly
    ''' and a Nothing value raises NullReferenceException.
    ''' </summary>
    Public Shared Function WriteUpdateReport(ByVal objUpdate As Update) As String
        Dim k As Integer = 0
        Dim tmpLines As String
        Dim sbDetails As New System.Text.StringBuilder()
        sbDetails.Append("<cac:Update>")
        tmpLines = objUpdate.UpdateIndicatorCode.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:UpdateIndicatorCode>" + tmpLines + "</cbc:UpdateIndicatorCode>")
        ' Converted with CStr and appended without the escape chain used for the other values.
        sbDetails.Append("<cbc:UpdateRequestNumber>" + CStr(objUpdate.UpdateRequestNumber) + "</cbc:UpdateRequestNumber>")

        tmpLines = objUpdate.UpdatePermitNumber.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:UpdatePermitNumber>" + tmpLines + "</cbc:UpdatePermitNumber>")

        tmpLines = objUpdate.ReplacementPermitNumber.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:ReplacementPermitNumber>" + tmpLines + "</cbc:ReplacementPermitNumber>")

        ' Refund is always written with RefundNumber, ReasonCode and exactly four Reason elements,
        ' so a refund with no data still produces the full block.
        sbDetails.Append("<cac:Refund>")
        tmpLines = objUpdate.Refund.RefundReferenceNumber.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:RefundNumber>" + tmpLines + "</cbc:RefundNumber>")

        tmpLines = objUpdate.Refund.ReasonCode.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:ReasonCode>" + tmpLines + "</cbc:ReasonCode>")

        tmpLines = objUpdate.Refund.Reason1.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")

        tmpLines = objUpdate.Refund.Reason2.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")

        tmpLines = objUpdate.Refund.Reason3.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")

        tmpLines = objUpdate.Refund.Reason4.Replace("&", "&amp;")
        tmpLines = tmpLines.Replace(Chr(34), "&quot;")
        tmpLines = tmpLines.Replace(Chr(39), "&apos;")
        tmpLines = tmpLines.Replace("<", "&lt;")
        tmpLines = tmpLines.Replace(">", "&gt;")
        sbDetails.Append("<cbc:Reason>" + tmpLines + "</cbc:Reason>")

        sbDetails.Append("</cac:Refund>")

        ' Amendment and its count are always written, so a count of zero appears as 0, where
        ' WriteUpdate would omit it.
        sbDetails.Append("<cac:Amendment><cbc:NumberOfAmended>" + CStr(objUpdate.Amendment.NumberOfAmendedFields) + "</cbc:NumberOfAmended>")
        ' Every entry produces a block with all five UpdateSummaryCode elements and UpdateType,
        ' even when all of them are empty.
        For Each objSCIn As UpdatePermitSCInformation In objUpdate.Amendment.SCUpdateInformations
            sbDetails.Append("<cac:SCUpdateInformation>")

            tmpLines = objSCIn.UpdateSummaryCode1.Replace("&", "&amp;")
            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
            tmpLines = tmpLines.Replace("<", "&lt;")
            tmpLines = tmpLines.Replace(">", "&gt;")
            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")

            tmpLines = objSCIn.UpdateSummaryCode2.Replace("&", "&amp;")
            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
            tmpLines = tmpLines.Replace("<", "&lt;")
            tmpLines = tmpLines.Replace(">", "&gt;")
            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")

            tmpLines = objSCIn.UpdateSummaryCode3.Replace("&", "&amp;")
            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
            tmpLines = tmpLines.Replace("<", "&lt;")
            tmpLines = tmpLines.Replace(">", "&gt;")
            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")

            tmpLines = objSCIn.UpdateSummaryCode4.Replace("&", "&amp;")
            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
            tmpLines = tmpLines.Replace("<", "&lt;")
            tmpLines = tmpLines.Replace(">", "&gt;")
            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")

            tmpLines = objSCIn.UpdateSummaryCode5.Replace("&", "&amp;")
            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
            tmpLines = tmpLines.Replace("<", "&lt;")
            tmpLines = tmpLines.Replace(">", "&gt;")
            sbDetails.Append("<cbc:UpdateSummaryCode>" + tmpLines + "</cbc:UpdateSummaryCode>")

            tmpLines = objSCIn.UpdateType.Replace("&", "&amp;")
            tmpLines = tmpLines.Replace(Chr(34), "&quot;")
            tmpLines = tmpLines.Replace(Chr(39), "&apos;")
            tmpLines = tmpLines.Replace("<", "&lt;")
            tmpLines = tmpLines.Replace(">", "&gt;")
            sbDetails.Append("<cbc:UpdateType>" + tmpLines + "</cbc:UpdateType>")

            sbDetails.Append("</cac:SCUpdateInformation>")
        Next
        ' This indicator is the one scalar element the report still omits, which happens when it
        ' is False.
        If objUpdate.Amendment.PermitValidityExtensionIndicator Then
            sbDetails.Append("<cbc:PermitValidityExtensionIndicator>" + CStr(objUpdate.Amendment.PermitValidityExtensionIndicator).ToLower + "</cbc:PermitValidityExtensionIndicator>")
        End If
        ' This loop neither sets Qualifier nor calls LoadRecord. It writes only items whose
        ' Qualifier already equals EXT, as WriteUpdate leaves them, and skips items that were
        ' never given that value.
        For Each objReason As AmendmentReasons In objUpdate.Amendment.ExtensionReasonsS
            If objReason.Qualifier = "EXT" Then
                ' Here k counts elements written, and an empty Reason is still written. For items
                ' tagged EXT, AME, EXT, EXT, EXT, EXT, the four extension reasons come from items
                ' 1, 3, 4 and 5.
                If k < 4 Then
                    tmpLines = objReason.Reason.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:ExtensionReason>" + tmpLines + "</cbc:ExtensionReason>")
                    k = k + 1
                End If
            End If
        Next
        ' Resetting k gives the AME loop its own limit of four.
        k = 0
        For Each objReason As AmendmentReasons In objUpdate.Amendment.AmendmentReasonsS
            ' Same selection with AME; any item in this collection carrying another qualifier is
            ' skipped.
            If objReason.Qualifier = "AME" Then
                If k < 4 Then
                    tmpLines = objReason.Reason.Replace("&", "&amp;")
                    tmpLines = tmpLines.Replace(Chr(34), "&quot;")
                    tmpLines = tmpLines.Replace(Chr(39), "&apos;")
                    tmpLines = tmpLines.Replace("<", "&lt;")
                    tmpLines = tmpLines.Replace(">", "&gt;")
                    sbDetails.Append("<cbc:AmendmentReason>" + tmpLines + "</cbc:AmendmentReason>")
                    k = k + 1
                End If
            End If
        Next
        k = 0
        sbDetails.Append("</cac:Amendment>")

        sbDetails.Append("</cac:Update>")

        ' Unlike WriteUpdate, the returned fragment is never empty; it always holds at least the
        ' Update, Refund and Amendment elements.
        Return sbDetails.ToString()
    End Function
End Class
