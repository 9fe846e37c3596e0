' Builds two XML text fragments from a FeeMessage by appending strings, not through a DOM.
' WriteFeeXML writes the prefixed fee message with header, permit, licence and fee-detail
' sections, and WriteReportXML writes a flat report with unprefixed elements. Text values are
' entity-escaped before they are inserted, either inline with Replace calls or through
' EscapeXmlText. Optional values are detected by length, and absent dates by comparison with
' CalnoRixConstant.MinDate. Dates are written as compact digit strings. Neither method keeps
' state, and both return the fragment without an XML declaration.
Imports TradEPermit.UC
Public Class FeeMessageXML
    Public Shared Function WriteFeeXML(ByVal objFeeMessage As FeeMessage) As String
        Dim XML As Text.StringBuilder
        Dim nCount As Integer
        Dim strTempInfo As String
        Dim strPermitNumber As String = ""
        Dim XMLDoc As Xml.XmlDocument

        ' Elements are appended in a fixed order, so the order of the blocks below sets the order
        ' of the elements in the output.
        XML = New Text.StringBuilder
        nCount = 0
        XMLDoc = New Xml.XmlDocument

        ' The fee, cbc and cac prefixes are not declared anywhere in this string, so the fragment
        ' only resolves its names inside a parent element that declares them.
        XML.Append("<fee:FeeMessage>")

        'XMLを書式設定する
        'A.一般
        If Len(objFeeMessage.Header.MessageReference) > 0 Then
            strTempInfo = objFeeMessage.Header.MessageReference
            ' Ampersands must be replaced first. Otherwise the entities added by later
            ' replacements would be escaped again, e.g. "<" would become "&lt;" and then
            ' "&amp;lt;".
            strTempInfo = strTempInfo.Replace("&", "&amp;")
            strTempInfo = strTempInfo.Replace("""", "&quot;")
            strTempInfo = strTempInfo.Replace("'", "&apos;")
            strTempInfo = strTempInfo.Replace("<", "&lt;")
            strTempInfo = strTempInfo.Replace(">", "&gt;")

            XML.Append("<cbc:MessageReference>" & strTempInfo & "</cbc:MessageReference>")
        End If

        ' Len returns 0 for Nothing, so a missing part counts as empty. The wrapper element is
        ' written only if at least one of the three parts has a value, which avoids an empty
        ' UniqueReferenceNumber.
        If Len(objFeeMessage.Header.UCRID) > 0 Or Len(objFeeMessage.Header.UCRDate) > 0 Or Len(objFeeMessage.Header.UCRSequence) > 0 Then
            XML.Append("<cac:UniqueReferenceNumber>")
            If Len(objFeeMessage.Header.UCRID) > 0 Then
                strTempInfo = objFeeMessage.Header.UCRID
                strTempInfo = strTempInfo.Replace("&", "&amp;")
                strTempInfo = strTempInfo.Replace("""", "&quot;")
                strTempInfo = strTempInfo.Replace("'", "&apos;")
                strTempInfo = strTempInfo.Replace("<", "&lt;")
                strTempInfo = strTempInfo.Replace(">", "&gt;")
                XML.Append("<cbc:ID>" & strTempInfo & "</cbc:ID>")
            End If
            If Len(objFeeMessage.Header.UCRDate) > 0 Then
                strTempInfo = objFeeMessage.Header.UCRDate
                strTempInfo = strTempInfo.Replace("&", "&amp;")
                strTempInfo = strTempInfo.Replace("""", "&quot;")
                strTempInfo = strTempInfo.Replace("'", "&apos;")
                strTempInfo = strTempInfo.Replace("<", "&lt;")
                strTempInfo = strTempInfo.Replace(">", "&gt;")
                XML.Append("<cbc:Date>" & strTempInfo & "</cbc:Date>")
            End If
            If Len(objFeeMessage.Header.UCRSequence) > 0 Then
                strTempInfo = objFeeMessage.Header.UCRSequence
                strTempInfo = strTempInfo.Replace("&", "&amp;")
                strTempInfo = strTempInfo.Replace("""", "&quot;")
                strTempInfo = strTempInfo.Replace("'", "&apos;")
                strTempInfo = strTempInfo.Replace("<", "&lt;")
                strTempInfo = strTempInfo.Replace(">", "&gt;")
                ' The escaped text goes through CInt and is zero-padded to four digits, so "7"
                ' becomes "0007" and "12345" stays "12345". Text that does not convert to an
                ' Integer makes CInt throw, which aborts the whole message.
                XML.Append("<cbc:SequenceNumeric>" & Format(CInt(strTempInfo), "0000") & "</cbc:SequenceNumeric>")
            End If
            XML.Append("</cac:UniqueReferenceNumber>")
        End If

        If Len(objFeeMessage.Header.IssuingAuthorityID) > 0 Then
            strTempInfo = objFeeMessage.Header.IssuingAuthorityID
            strTempInfo = strTempInfo.Replace("&", "&amp;")
            strTempInfo = strTempInfo.Replace("""", "&quot;")
            strTempInfo = strTempInfo.Replace("'", "&apos;")
            strTempInfo = strTempInfo.Replace("<", "&lt;")
            strTempInfo = strTempInfo.Replace(">", "&gt;")
            XML.Append("<cbc:IssuingAuthorityID>" & strTempInfo & "</cbc:IssuingAuthorityID>")
        Else
            ' Unlike MessageReference, IssuingAuthorityID and DeclarantID are always present in
            ' the output, as empty elements when there is no value.
            XML.Append("<cbc:IssuingAuthorityID></cbc:IssuingAuthorityID>")
        End If

        If Len(objFeeMessage.Header.DeclarantID) > 0 Then
            strTempInfo = objFeeMessage.Header.DeclarantID
            strTempInfo = strTempInfo.Replace("&", "&amp;")
            strTempInfo = strTempInfo.Replace("""", "&quot;")
            strTempInfo = strTempInfo.Replace("'", "&apos;")
            strTempInfo = strTempInfo.Replace("<", "&lt;")
            strTempInfo = strTempInfo.Replace(">", "&gt;")
            XML.Append("<cbc:DeclarantID>" & strTempInfo & "</cbc:DeclarantID>")
        Else
            XML.Append("<cbc:DeclarantID></cbc:DeclarantID>")
        End If

        ' The MessageType value is written into the CommonAccessReference element.
        If Len(objFeeMessage.Header.MessageType) > 0 Then
            strTempInfo = objFeeMessage.Header.MessageType
            strTempInfo = strTempInfo.Replace("&", "&amp;")
            strTempInfo = strTempInfo.Replace("""", "&quot;")
            strTempInfo = strTempInfo.Replace("'", "&apos;")
            strTempInfo = strTempInfo.Replace("<", "&lt;")
            strTempInfo = strTempInfo.Replace(">", "&gt;")
            XML.Append("<cbc:CommonAccessReference>" & strTempInfo & "</cbc:CommonAccessReference>")
        End If

        'B.許可
        If objFeeMessage.Permit.CAApprovalDateTime <> CalnoRix.Utilities.CalnoRixConstant.MinDate Then
            ' strPermitNumber is used here only as a buffer for the year text.
            strPermitNumber = ""
            strPermitNumber = objFeeMessage.Permit.CAApprovalDateTime.Year.ToString
            ' Years of one or two digits are padded to four with a "200" or "20" prefix, so year 5
            ' gives "2005" and year 12 gives "2012". Three- and four-digit years are left
            ' unchanged.
            Select Case Len(strPermitNumber)
                Case 1
                    strPermitNumber = "200" & strPermitNumber
                Case 2
                    strPermitNumber = "20" & strPermitNumber
            End Select

            ' Written as yyyyMMddHHmm with no separators and no seconds. For example, 4 March 2021
            ' 09:05 gives "202103040905".
            XML.Append("<cbc:IssueDateTime>" & strPermitNumber & Format(objFeeMessage.Permit.CAApprovalDateTime.Month, "00") & Format(objFeeMessage.Permit.CAApprovalDateTime.Day, "00") & Format(objFeeMessage.Permit.CAApprovalDateTime.Hour, "00") & Format(objFeeMessage.Permit.CAApprovalDateTime.Minute, "00") & "</cbc:IssueDateTime>")
            strPermitNumber = Nothing
        End If
        ' PermitNumber is written even when it is empty. Calling Replace on it requires it not to
        ' be Nothing, or a NullReferenceException is raised.
        strTempInfo = objFeeMessage.Permit.PermitNumber
        strTempInfo = strTempInfo.Replace("&", "&amp;")
        strTempInfo = strTempInfo.Replace("""", "&quot;")
        strTempInfo = strTempInfo.Replace("'", "&apos;")
        strTempInfo = strTempInfo.Replace("<", "&lt;")
        strTempInfo = strTempInfo.Replace(">", "&gt;")
        XML.Append("<cbc:PermitNumber>" & strTempInfo & "</cbc:PermitNumber>")

        'C.ライセンス
        If objFeeMessage.Licence.Count > 0 Then
            XML.Append("<cac:Licence>")
            ' Each licence adds one ReferenceID inside a single Licence wrapper. The wrapper is
            ' skipped when the collection is empty.
            For Each objLicence As Licence In objFeeMessage.Licence
                XML.Append("<cbc:ReferenceID>" & EscapeXmlText(objLicence.IDNumber) & "</cbc:ReferenceID>")
            Next
            XML.Append("</cac:Licence>")
        End If

        ' FeeDetail is written only when the amount is positive and a currency code is present.
        ' Because of this, the two length checks inside it both pass whenever this block runs.
        If (objFeeMessage.FeeMessageDetail.FeeAmount > 0 And Len(objFeeMessage.FeeMessageDetail.FeeCurrencyCode) > 0) Then
            XML.Append("<cac:FeeDetail>")
            If Len(objFeeMessage.FeeMessageDetail.FeeAmount) > 0 Then
                XML.Append("<cbc:FeeAmount")
                If Len(objFeeMessage.FeeMessageDetail.FeeCurrencyCode) > 0 Then
                    XML.Append(" currencyID=""" & EscapeXmlText(objFeeMessage.FeeMessageDetail.FeeCurrencyCode) & """")
                End If
                ' The format pads decimals to two places but has no required integer digit. For
                ' example, 1234.5 gives "1234.50" and 0.5 gives ".50".
                XML.Append(">" & Format(CDbl(objFeeMessage.FeeMessageDetail.FeeAmount), "#############.00") & "</cbc:FeeAmount>")
            End If

            If objFeeMessage.FeeMessageDetail.FeeDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate Then
                strPermitNumber = ""
                strPermitNumber = objFeeMessage.FeeMessageDetail.FeeDate.Year.ToString
                Select Case Len(strPermitNumber)
                    Case 1
                        strPermitNumber = "200" & strPermitNumber
                    Case 2
                        strPermitNumber = "20" & strPermitNumber
                End Select

                ' FeeDateTime carries only the date, as yyyyMMdd (for example "20210304"), and
                ' uses the same year padding as IssueDateTime.
                XML.Append("<cbc:FeeDateTime>" & strPermitNumber & Format(objFeeMessage.FeeMessageDetail.FeeDate.Month, "00") & Format(objFeeMessage.FeeMessageDetail.FeeDate.Day, "00") & "</cbc:FeeDateTime>")
            End If
            XML.Append("</cac:FeeDetail>")
        End If

        XML.Append("</fee:FeeMessage>")

        Return XML.ToString
    End Function

    ''' <summary>
    ''' Every report element is always written, and empty values give empty elements. All text
    ''' passes through EscapeXmlText.
    ''' </summary>
    Public Shared Function WriteReportXML(ByVal objFeeMessage As FeeMessage) As String
        Dim XML As New Text.StringBuilder

        XML.Append("<FeeMessage>")
        XML.Append("<CRNumber>" & EscapeXmlText(objFeeMessage.HeaderCRNumber) & "</CRNumber>")
        XML.Append("<JobNumber>" & EscapeXmlText(objFeeMessage.HeaderJobNumber) & "</JobNumber>")
        XML.Append("<UserID>" & EscapeXmlText(objFeeMessage.HeaderUserID) & "</UserID>")
        XML.Append("<PermitNumber>" & EscapeXmlText(objFeeMessage.HeaderPermitNumber) & "</PermitNumber>")
        XML.Append("<IssuingAuthorityID>" & EscapeXmlText(objFeeMessage.HeaderIssuingAuthorityID) & "</IssuingAuthorityID>")
        XML.Append("<FeeCurrency>" & EscapeXmlText(objFeeMessage.HeaderFeeCurrency) & "</FeeCurrency>")
        ' The amount uses the same two-decimal format as FeeAmount above, with no escaping,
        ' because the result contains only digits and a point.
        XML.Append("<FeeAmount>" & Format(objFeeMessage.HeaderFeeAmount, "###########.00") & "</FeeAmount>")
        XML.Append("<FeeDate>" & EscapeXmlText(objFeeMessage.HeaderFeeDate) & "</FeeDate>")

        ' A remark with length 0, including Nothing, gives an explicit empty element rather than
        ' no element, so both remark elements are always present.
        If Len(objFeeMessage.FeeMessageDetail.FeeRemarks1) <> 0 Then
            XML.Append("<FeeRemarks1>" & EscapeXmlText(objFeeMessage.FeeMessageDetail.FeeRemarks1) & "</FeeRemarks1>")
        Else
            XML.Append("<FeeRemarks1></FeeRemarks1>")
        End If

        If Len(objFeeMessage.FeeMessageDetail.FeeRemarks2) <> 0 Then
            XML.Append("<FeeRemarks2>" & EscapeXmlText(objFeeMessage.FeeMessageDetail.FeeRemarks2) & "</FeeRemarks2>")
        Else
            XML.Append("<FeeRemarks2></FeeRemarks2>")
        End If

        XML.Append("</FeeMessage>")

        Return XML.ToString
    End Function

    ''' <summary>
    ''' CStr converts the value to text first. SecurityElement.Escape then replaces the same five
    ''' characters (&amp;, &lt;, &gt;, ", ') that the inline Replace sequences handle.
    ''' </summary>
    Private Shared Function EscapeXmlText(ByVal value As Object) As String
        Return System.Security.SecurityElement.Escape(CStr(value))
    End Function

End Class
