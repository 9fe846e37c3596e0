' Builds XML fragments for a refund declaration by appending tags to a StringBuilder and returning
' the text, with no XML declaration or root element, so callers embed the result in a larger
' document. WriteRefundOnly writes only the elements whose source values are non-empty or
' positive, and writes a group's wrapper only when something inside it will be written.
' WriteRefundOnlyReport writes every element whatever its value, and uses different names for some
' wrappers. WriteRefundReport builds a separate RefundInformation block from an Update object and
' looks up a reason description in an XML file. The methods share no state and can be called in
' any order.
Option Explicit On
Option Strict On
Imports System.Text
Imports TradEPermit.UC
''' <summary>
''' Holds only Shared functions and no fields, so each call builds its output from its arguments
''' alone.
''' </summary>
Public Class RefundOnlyXML
    ''' <summary>
    ''' Returns a RefundOnly element, or an empty string when the tested header fields and the party
    ''' fields are blank and Summary.NumberOfItems is 0. Supporting documents, items and summary
    ''' totals don't count toward that test. For example, a call with three items, a blank header, a
    ''' blank party and NumberOfItems of 0 returns "" and the items are dropped.
    ''' </summary>
    Public Shared Function WriteRefundOnly(ByVal objHeader As Header, ByVal objParty As Party, ByVal objSupportDocRefs As SupportingDocRefs, ByVal objItems As Items, ByVal objSummary As Summary) As String
        ' Counts the entries visited in the current loop, not the entries written. It is reset to
        ' 0 after each loop, so the document cap of 10 and the item cap of 50 are applied
        ' separately.
        Dim itemno As Integer = 0
        Dim strXML As New StringBuilder
        ' Scratch value reused for each escaped field; every block overwrites it before reading
        ' it, so nothing carries over between fields.
        Dim strTemp As String = ""

        ' Len returns 0 for Nothing, so these tests treat a missing string as empty. A string of
        ' only spaces has a length above 0 here and still opens the wrapper.
        If Len(objHeader.MessageReference) > 0 Or Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 _
            Or Len(objHeader.UCRSequence) > 0 Or Len(objHeader.MessageType) > 0 Or Len(objHeader.DeclarantID) > 0 _
        Or Len(objParty.TelephoneNumber) > 0 Or Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 _
        Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Or objSummary.NumberOfItems > 0 Then

            strXML.Append("<cac:RefundOnly>")

            '<cac:RefundHeader>
            If Len(objHeader.MessageReference) > 0 Or Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 _
                Or Len(objHeader.UCRSequence) > 0 Or Len(objHeader.MessageType) > 0 Or Len(objHeader.DeclarantID) > 0 Then

                ' IssuingAuthorityID, DeclarationIndicator and the three recipient IDs take no
                ' part in the test above, so a header holding only those values is not written at
                ' all.
                strXML.Append("<cac:RefundHeader>")
                If Len(objHeader.MessageReference) > 0 Then
                    ' Header values are appended as they stand, without escaping, so they must not
                    ' contain characters such as < or & if the result is to stay well-formed.
                    strXML.Append("<cbc:MessageReference>" & objHeader.MessageReference & "</cbc:MessageReference>")
                End If
                ' The wrapper appears when at least one of the three parts is present, and each
                ' part is then written on its own; a UCRDate alone gives a wrapper holding just a
                ' Date element.
                If Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Then

                    strXML.Append("<cac:UniqueReferenceNumber>")
                    If Len(objHeader.UCRID) > 0 Then
                        strXML.Append("<cbc:ID>" & objHeader.UCRID & "</cbc:ID>")
                    End If
                    If Len(objHeader.UCRDate) > 0 Then
                        strXML.Append("<cbc:Date>" & objHeader.UCRDate & "</cbc:Date>")
                    End If
                    If Len(objHeader.UCRSequence) > 0 Then
                        strXML.Append("<cbc:SequenceNumeric>" & objHeader.UCRSequence & "</cbc:SequenceNumeric>")
                    End If
                    strXML.Append("</cac:UniqueReferenceNumber>")
                End If

                If Len(objHeader.IssuingAuthorityID) > 0 Then
                    strXML.Append("<cbc:IssuingAuthorityID>" & objHeader.IssuingAuthorityID & "</cbc:IssuingAuthorityID>")
                End If
                If Len(objHeader.DeclarantID) > 0 Then
                    strXML.Append("<cbc:DeclarantID>" & objHeader.DeclarantID & "</cbc:DeclarantID>")
                End If
                If Len(objHeader.MessageType) > 0 Then
                    ' MessageType is written under the CommonAccessReference tag here, while the
                    ' report method writes it under a MessageType tag.
                    strXML.Append("<cbc:CommonAccessReference>" & objHeader.MessageType & "</cbc:CommonAccessReference>")
                End If

                ' Written whenever the header is, whatever its value; ToString.ToLower turns a
                ' value whose text is "True" into "true". The report method writes the same value
                ' without lowercasing it.
                strXML.Append("<cbc:DeclarationIndicator>" & objHeader.DeclarationIndicator.ToString.ToLower _
                              & "</cbc:DeclarationIndicator>")
                ' Each recipient ID becomes its own repeated AdditionalRecipientID element, in
                ' slot order. An empty slot is skipped without leaving a gap, so filling slots 1
                ' and 3 gives two elements.
                If Len(objHeader.AdditionalRecipientID1) > 0 Then
                    strXML.Append("<cbc:AdditionalRecipientID>" & objHeader.AdditionalRecipientID1 _
                                  & "</cbc:AdditionalRecipientID>")
                End If
                If Len(objHeader.AdditionalRecipientID2) > 0 Then
                    strXML.Append("<cbc:AdditionalRecipientID>" & objHeader.AdditionalRecipientID2 _
                                  & "</cbc:AdditionalRecipientID>")
                End If
                If Len(objHeader.AdditionalRecipientID3) > 0 Then
                    strXML.Append("<cbc:AdditionalRecipientID>" & objHeader.AdditionalRecipientID3 _
                                  & "</cbc:AdditionalRecipientID>")
                End If
                strXML.Append("</cac:RefundHeader>")
            End If
            '</cac:RefundHeader>

            '<cac:DeclarantParty>
            If Len(objParty.TelephoneNumber) > 0 Or Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 _
                Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then
                ' A telephone number alone is enough to open DeclarantParty; PersonInformation is
                ' then left out, and only the Telephone element is written inside.
                strXML.Append("<cac:DeclarantParty>")

                If Len(objParty.ICNumber) > 0 Or Len(objParty.Name1) > 0 _
                    Or Len(objParty.Name2) > 0 Or Len(objParty.Name3) > 0 Then
                    strXML.Append("<cac:PersonInformation>")
                    If Len(objParty.ICNumber) > 0 Then
                        ' The IC number goes in unescaped, unlike the names below.
                        strXML.Append("<cbc:CodeValue>" & objParty.ICNumber & "</cbc:CodeValue>")
                    End If

                    ' The test trims before measuring, so a name of only spaces is skipped here
                    ' even though it passed the outer test; if all three names are like that and
                    ' ICNumber is blank, PersonInformation is written empty. Name1 must not be
                    ' Nothing, because Trim is called on it. Trimming after escaping gives the
                    ' same text as trimming first, because none of the replacements add or remove
                    ' spaces.
                    If Len(objParty.Name1.Trim) > 0 Then
                        ' The ampersand must be replaced first. Done after the others, it would
                        ' turn the entities they produce into text, so "<" would end up as
                        ' "&amp;lt;" instead of "&lt;". Every escaping block below keeps the same
                        ' order.
                        strTemp = objParty.Name1.Replace("&", "&amp;")
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        strTemp = strTemp.Trim
                        strXML.Append("<cbc:Name>" & strTemp & "</cbc:Name>")
                    End If
                    ' Uses the same escape-then-trim sequence as Name1. Up to three Name elements
                    ' are written in slot order, all with the same tag.
                    If Len(objParty.Name2.Trim) > 0 Then
                        strTemp = objParty.Name2.Replace("&", "&amp;")
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        strTemp = strTemp.Trim
                        strXML.Append("<cbc:Name>" & strTemp & "</cbc:Name>")
                    End If
                    If Len(objParty.Name3.Trim) > 0 Then
                        strTemp = objParty.Name3.Replace("&", "&amp;")
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        strTemp = strTemp.Trim
                        strXML.Append("<cbc:Name>" & strTemp & "</cbc:Name>")
                    End If
                    strXML.Append("</cac:PersonInformation>")
                End If
                ' The check trims the number, but the appended value is the untrimmed
                ' TelephoneNumber, so any surrounding spaces reach the output.
                If Len(objParty.TelephoneNumber.Trim) > 0 Then
                    strXML.Append("<cbc:Telephone>" & objParty.TelephoneNumber & "</cbc:Telephone>")
                End If

                strXML.Append("</cac:DeclarantParty>")
            End If

            '</cac:DeclarantParty>
            'SupportingDocumentReference
            For Each suppDoc As SupportingDocRef In objSupportDocRefs
                ' The cap counts every entry visited, including the empty ones skipped below. With
                ' 12 entries of which the first 2 are blank, only entries 3 to 10 are written, 8
                ' in all. The loop still runs past the cap but writes nothing more.
                If itemno < 10 Then
                    ' A document is written if its ID or its file name has non-space text;
                    ' whichever child is blank is then omitted.
                    If Len(suppDoc.DocumentID.Trim) > 0 Or Len(suppDoc.FileName.Trim) > 0 Then
                        strXML.Append("<cac:SupportingDocumentReference>")

                        If Len(suppDoc.DocumentID.Trim) > 0 Then
                            strTemp = suppDoc.DocumentID.Replace("&", "&amp;")
                            strTemp = strTemp.Replace("""", "&quot;")
                            strTemp = strTemp.Replace("'", "&apos;")
                            strTemp = strTemp.Replace("<", "&lt;")
                            strTemp = strTemp.Replace(">", "&gt;")
                            strTemp = strTemp.Trim
                            strXML.Append("<cbc:DocumentID>" & strTemp & "</cbc:DocumentID>")
                        End If
                        If Len(suppDoc.FileName.Trim) > 0 Then
                            strTemp = suppDoc.FileName.Replace("&", "&amp;")
                            strTemp = strTemp.Replace("""", "&quot;")
                            strTemp = strTemp.Replace("'", "&apos;")
                            strTemp = strTemp.Replace("<", "&lt;")
                            strTemp = strTemp.Replace(">", "&gt;")
                            strTemp = strTemp.Trim
                            strXML.Append("<cbc:FileName>" & strTemp & "</cbc:FileName>")
                        End If
                        strXML.Append("</cac:SupportingDocumentReference>")
                    End If
                    itemno += 1
                End If
            Next
            itemno = 0

            'Refund Items
            For Each objItem As Item In objItems
                ' Follows the same counting rule with a cap of 50: the first 50 entries are used
                ' up whether or not they are written.
                If itemno < 50 Then
                    ' An item needs a positive SequenceNumber or a non-empty HSCode to be written;
                    ' refund amounts alone are not enough.
                    If objItem.SequenceNumber > 0 Or Len(objItem.HSCode) > 0 Then
                        strXML.Append("<cac:RefundItem>")

                        If objItem.SequenceNumber > 0 Then
                            ' SequenceNumber is concatenated as its default text, and HSCode is
                            ' appended without escaping.
                            strXML.Append("<cbc:ItemSequenceNumeric>" & objItem.SequenceNumber & "</cbc:ItemSequenceNumeric>")
                        End If
                        If Len(objItem.HSCode) > 0 Then
                            strXML.Append("<cbc:ItemHarmonizedSystemCode>" & objItem.HSCode & "</cbc:ItemHarmonizedSystemCode>")
                        End If

                        ' OtherTaxRefundAmount is not part of this test, so an item whose only
                        ' refund is the other tax gets no TariffRefund element, and that amount is
                        ' lost. When any of the three tested amounts is positive, the other tax is
                        ' also written if it is positive.
                        If objItem.GoodsServicesTaxRefundAmount > 0 Or objItem.ExciseDutyRefundAmount > 0 Or objItem.CustomsDutyRefundAmount > 0 Then
                            strXML.Append("<cac:TariffRefund>")

                            If objItem.GoodsServicesTaxRefundAmount > 0 Then
                                ' Format with "#############.00" always gives two decimals and no
                                ' group separators, and the leading # placeholders drop a zero
                                ' integer part: 1234.5 becomes "1234.50" and 0.5 becomes ".50".
                                ' The decimal separator follows the current culture.
                                strXML.Append("<cbc:GoodsAndServicesTaxRefundAmount>" & Format(objItem.GoodsServicesTaxRefundAmount, "#############.00") & "</cbc:GoodsAndServicesTaxRefundAmount>")
                            End If
                            If objItem.ExciseDutyRefundAmount > 0 Then
                                strXML.Append("<cbc:ExciseDutyRefundAmount>" & Format(objItem.ExciseDutyRefundAmount, "#############.00") & "</cbc:ExciseDutyRefundAmount>")
                            End If
                            If objItem.CustomsDutyRefundAmount > 0 Then
                                strXML.Append("<cbc:CustomsDutyRefundAmount>" & Format(objItem.CustomsDutyRefundAmount, "#############.00") & "</cbc:CustomsDutyRefundAmount>")
                            End If
                            If objItem.OtherTaxRefundAmount > 0 Then
                                strXML.Append("<cbc:OtherTaxRefundAmount>" & Format(objItem.OtherTaxRefundAmount, "#############.00") & "</cbc:OtherTaxRefundAmount>")
                            End If

                            strXML.Append("</cac:TariffRefund>")
                        End If
                        strXML.Append("</cac:RefundItem>")
                    End If
                    itemno += 1
                End If
            Next
            itemno = 0
            'Refund Items

            'Refund Summary
            If objSummary.NumberOfItems > 0 Or objSummary.TotalGoodsServicesTaxRefundAmount > 0 Or objSummary.TotalExciseDutyRefundAmount > 0 Or objSummary.TotalCustomsDutyRefundAmount > 0 Then
                strXML.Append("<cac:RefundSummary>")

                If objSummary.NumberOfItems > 0 Then
                    ' NumberOfItems is taken from the summary as supplied, not counted from the
                    ' items written above, so after the caps and skips it can differ from the
                    ' number of RefundItem elements.
                    strXML.Append("<cbc:NumberOfItems>" & objSummary.NumberOfItems & "</cbc:NumberOfItems>")
                End If
                If objSummary.TotalGoodsServicesTaxRefundAmount > 0 Or objSummary.TotalExciseDutyRefundAmount > 0 Or objSummary.TotalCustomsDutyRefundAmount > 0 Then
                    strXML.Append("<cac:TotalTariffRefund>")

                    If objSummary.TotalGoodsServicesTaxRefundAmount > 0 Then
                        strXML.Append("<cbc:TotalGoodsAndServicesTaxRefundAmount>" & Format(objSummary.TotalGoodsServicesTaxRefundAmount, "#############.00") & "</cbc:TotalGoodsAndServicesTaxRefundAmount>")
                    End If

                    If objSummary.TotalExciseDutyRefundAmount > 0 Then
                        strXML.Append("<cbc:TotalExciseDutyRefundAmount>" & Format(objSummary.TotalExciseDutyRefundAmount, "#############.00") & "</cbc:TotalExciseDutyRefundAmount>")
                    End If

                    If objSummary.TotalCustomsDutyRefundAmount > 0 Then
                        strXML.Append("<cbc:TotalCustomsDutyRefundAmount>" & Format(objSummary.TotalCustomsDutyRefundAmount, "#############.00") & "</cbc:TotalCustomsDutyRefundAmount>")
                    End If

                    If objSummary.TotalOtherTaxRefundAmount > 0 Then
                        strXML.Append("<cbc:TotalOtherTaxRefundAmount>" & Format(objSummary.TotalOtherTaxRefundAmount, "#############.00") & "</cbc:TotalOtherTaxRefundAmount>")
                    End If

                    strXML.Append("</cac:TotalTariffRefund>")
                End If
                strXML.Append("</cac:RefundSummary>")
            End If
            'Refund Summary

            strXML.Append("</cac:RefundOnly>")
        End If
        ' When the opening test fails the builder is still empty, so the method returns "".
        Return strXML.ToString
    End Function

    ''' <summary>
    ''' Writes the same sections as WriteRefundOnly, but every element is present whatever its
    ''' value: blank values show as empty elements and zero amounts as ".00". Header values,
    ''' ICNumber and TelephoneNumber go in unescaped, while names and document fields pass through
    ''' WriterText.Escape.
    ''' </summary>
    Public Shared Function WriteRefundOnlyReport(ByVal objHeader As Header, ByVal objParty As Party, ByVal objSupportDocRefs As SupportingDocRefs, ByVal objItems As Items, ByVal objSummary As Summary) As String
        Dim itemno As Integer = 0
        Dim strXML As New StringBuilder

        'Body
        strXML.Append("<cac:RefundOnly>")

        'Header
        strXML.Append("<cac:RefundHeader>")
        strXML.Append("<cbc:MessageReference>" & objHeader.MessageReference & "</cbc:MessageReference>")
        ' The reference wrapper is named UniqueConsignmentReference here but UniqueReferenceNumber
        ' in WriteRefundOnly. Likewise the person wrapper below is PersonalInformation, not
        ' PersonInformation, so a consumer must expect each method's own names.
        strXML.Append("<cac:UniqueConsignmentReference>")
        strXML.Append("<cbc:ID>" & objHeader.UCRID & "</cbc:ID>")
        strXML.Append("<cbc:Date>" & objHeader.UCRDate & "</cbc:Date>")
        strXML.Append("<cbc:SequenceNumeric>" & objHeader.UCRSequence & "</cbc:SequenceNumeric>")
        strXML.Append("</cac:UniqueConsignmentReference>")
        strXML.Append("<cbc:IssuingAuthorityID>" & objHeader.IssuingAuthorityID & "</cbc:IssuingAuthorityID>")
        strXML.Append("<cbc:DeclarantID>" & objHeader.DeclarantID & "</cbc:DeclarantID>")
        strXML.Append("<cbc:MessageType>" & objHeader.MessageType & "</cbc:MessageType>")
        strXML.Append("<cbc:DeclarationIndicator>" & objHeader.DeclarationIndicator & "</cbc:DeclarationIndicator>")
        ' All three recipient slots are written, empty ones included, so the output always has
        ' exactly three AdditionalRecipientID elements.
        strXML.Append("<cbc:AdditionalRecipientID>" & objHeader.AdditionalRecipientID1 & "</cbc:AdditionalRecipientID>")
        strXML.Append("<cbc:AdditionalRecipientID>" & objHeader.AdditionalRecipientID2 & "</cbc:AdditionalRecipientID>")
        strXML.Append("<cbc:AdditionalRecipientID>" & objHeader.AdditionalRecipientID3 & "</cbc:AdditionalRecipientID>")
        strXML.Append("</cac:RefundHeader>")
        'Header

        'Declarant Party
        strXML.Append("<cac:DeclarantParty>")
        strXML.Append("<cac:PersonalInformation>")
        strXML.Append("<cbc:CodeValue>" & objParty.ICNumber & "</cbc:CodeValue>")
        strXML.Append("<cbc:Name>" & WriterText.Escape(objParty.Name1) & "</cbc:Name>")
        strXML.Append("<cbc:Name>" & WriterText.Escape(objParty.Name2) & "</cbc:Name>")
        strXML.Append("<cbc:Name>" & WriterText.Escape(objParty.Name3) & "</cbc:Name>")
        strXML.Append("</cac:PersonalInformation>")
        strXML.Append("<cbc:Telephone>" & objParty.TelephoneNumber & "</cbc:Telephone>")

        strXML.Append("</cac:DeclarantParty>")

        'SupportingDocumentReference
        For Each suppDoc As SupportingDocRef In objSupportDocRefs
            ' The first 10 entries are written whatever they hold. The counter advances only
            ' inside the cap, unlike in WriteRefundOnly, but the limit is still 10 entries.
            If itemno < 10 Then
                strXML.Append("<cac:SupportingDocumentReference>")
                strXML.Append("<cbc:DocumentID>" & WriterText.Escape(suppDoc.DocumentID) & "</cbc:DocumentID>")
                strXML.Append("<cbc:FileName>" & WriterText.Escape(suppDoc.FileName) & "</cbc:FileName>")
                strXML.Append("</cac:SupportingDocumentReference>")
                itemno += 1
            End If
        Next
        itemno = 0

        'Items
        For Each objItem As Item In objItems
            ' Items follow the same rule with a cap of 50. Every item gets all four amount
            ' elements, so an item with no refunds still shows four ".00" values.
            If itemno < 50 Then
                strXML.Append("<cac:RefundItem>")
                strXML.Append("<cbc:ItemSequenceNumeric>" & objItem.SequenceNumber & "</cbc:ItemSequenceNumeric>")
                strXML.Append("<cbc:ItemHarmonizedSystemCode>" & objItem.HSCode & "</cbc:ItemHarmonizedSystemCode>")

                strXML.Append("<cac:TariffRefund>")
                strXML.Append("<cbc:GoodsAndServicesTaxRefundAmount>" & Format(objItem.GoodsServicesTaxRefundAmount, "#############.00") & "</cbc:GoodsAndServicesTaxRefundAmount>")
                strXML.Append("<cbc:ExciseDutyRefundAmount>" & Format(objItem.ExciseDutyRefundAmount, "#############.00") & "</cbc:ExciseDutyRefundAmount>")
                strXML.Append("<cbc:CustomsDutyRefundAmount>" & Format(objItem.CustomsDutyRefundAmount, "#############.00") & "</cbc:CustomsDutyRefundAmount>")
                strXML.Append("<cbc:OtherTaxRefundAmount>" & Format(objItem.OtherTaxRefundAmount, "#############.00") & "</cbc:OtherTaxRefundAmount>")
                strXML.Append("</cac:TariffRefund>")
                strXML.Append("</cac:RefundItem>")
                itemno += 1
            End If
        Next
        itemno = 0

        'Summary
        strXML.Append("<cac:RefundSummary>")
        ' Written as supplied, 0 included, and not checked against the number of RefundItem
        ' elements above.
        strXML.Append("<cbc:NumberOfItems>" & objSummary.NumberOfItems & "</cbc:NumberOfItems>")
        strXML.Append("<cac:TotalTariffRefund>")
        strXML.Append("<cbc:TotalGoodsAndServicesTaxRefundAmount>" & Format(objSummary.TotalGoodsServicesTaxRefundAmount, "#############.00") & "</cbc:TotalGoodsAndServicesTaxRefundAmount>")
        strXML.Append("<cbc:TotalExciseDutyRefundAmount>" & Format(objSummary.TotalExciseDutyRefundAmount, "#############.00") & "</cbc:TotalExciseDutyRefundAmount>")
        strXML.Append("<cbc:TotalCustomsDutyRefundAmount>" & Format(objSummary.TotalCustomsDutyRefundAmount, "#############.00") & "</cbc:TotalCustomsDutyRefundAmount>")
        strXML.Append("<cbc:TotalOtherTaxRefundAmount>" & Format(objSummary.TotalOtherTaxRefundAmount, "#############.00") & "</cbc:TotalOtherTaxRefundAmount>")
        strXML.Append("</cac:TotalTariffRefund>")
        strXML.Append("</cac:RefundSummary>")

        strXML.Append("</cac:RefundOnly>")
        Return strXML.ToString
    End Function
    ''' <summary>
    ''' Builds a RefundInformation fragment from the Update. RefundNumber, ReplacementPermitNumber
    ''' and ReasonCode are always present and are written empty when their source is blank.
    ''' ReasonDesc and the joined reason text appear only when the ReasonForRefund.xml lookup file
    ''' exists.
    ''' </summary>
    Public Shared Function WriteRefundReport(ByVal objUpdate As Update) As String
        Dim strEnhanced As Boolean
        Dim strTemp As String = ""
        Dim strXML As New StringBuilder

        strXML.Append("<cac:RefundInformation>")
        strTemp = ""
        strEnhanced = False
        ' Refund.RefundReferenceNumber is written under the RefundNumber tag. Because the test
        ' trims, a value of only spaces gives the empty element.
        If Len(objUpdate.Refund.RefundReferenceNumber.Trim) > 0 Then
            strTemp = objUpdate.Refund.RefundReferenceNumber.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strTemp = strTemp.Trim
            strXML.Append("<cbc:RefundNumber>" & strTemp & "</cbc:RefundNumber>")
        Else
            strXML.Append("<cbc:RefundNumber></cbc:RefundNumber>")
        End If

        ' ReplacementPermitNumber is read from the Update itself, while the other values in this
        ' block come from its Refund object.
        If Len(objUpdate.ReplacementPermitNumber.Trim) > 0 Then

            strTemp = objUpdate.ReplacementPermitNumber.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strTemp = strTemp.Trim
            strXML.Append("<cbc:ReplacementPermitNumber>" & strTemp & "</cbc:ReplacementPermitNumber>")
        Else
            strXML.Append("<cbc:ReplacementPermitNumber></cbc:ReplacementPermitNumber>")
        End If

        If Len(objUpdate.Refund.ReasonCode.Trim) > 0 Then

            strTemp = objUpdate.Refund.ReasonCode.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strTemp = strTemp.Trim
            strXML.Append("<cbc:ReasonCode>" & strTemp & "</cbc:ReasonCode>")
        Else
            strXML.Append("<cbc:ReasonCode></cbc:ReasonCode>")
        End If

        Try
            ' The code is trimmed for the lookup, matching the trimmed ReasonCode written above; a
            ' blank code still goes to the lookup as an empty string.
            Dim strSearchReason As String = objUpdate.Refund.ReasonCode.Trim
            Dim strReasonDesc As String = ""
            Dim strReason1 As String = ""
            Dim strReason2 As String = ""
            Dim strReason3 As String = ""
            Dim strReason4 As String = ""

            ' The text from getXMLDirectory is joined directly to the file name, so it must end
            ' with a path separator for the path to resolve. When the file is absent, no
            ' ReasonDesc element is written and ReasonForRefund stays empty even if reason texts
            ' are present.
            If System.IO.File.Exists(CalnoRix.Utilities.CalnoRixRegReader.getXMLDirectory & "ReasonForRefund.xml") Then
                Dim objData As New CalnoRix.Utilities.CalnoRixData
                Dim strResult As String = objData.GetDescription(strSearchReason, CalnoRix.Utilities.CalnoRixRegReader.getXMLDirectory & "ReasonForRefund.xml", Nothing, 1)
                ' Only the length of the returned text decides between an empty ReasonDesc element
                ' and the escaped description.
                If strResult.Length = 0 Then
                    strXML.Append("<cbc:ReasonDesc></cbc:ReasonDesc>")
                Else
                    ' Here the description is trimmed before it is escaped, the reverse of the
                    ' other blocks; the result is the same because escaping adds no spaces.
                    strReasonDesc = strResult.Trim
                    strReasonDesc = strReasonDesc.Replace("&", "&amp;")
                    strReasonDesc = strReasonDesc.Replace("""", "&quot;")
                    strReasonDesc = strReasonDesc.Replace("'", "&apos;")
                    strReasonDesc = strReasonDesc.Replace("<", "&lt;")
                    strReasonDesc = strReasonDesc.Replace(">", "&gt;")
                    strXML.Append("<cbc:ReasonDesc>" & strReasonDesc & "</cbc:ReasonDesc>")
                End If

                ' The four reason parts are escaped but not trimmed, and they are joined with no
                ' separator. Spacing between them must come from the parts themselves: "Late " and
                ' "filing" give "Late filing", while "A&B" and "C" give "A&amp;BC".
                If Len(objUpdate.Refund.Reason1.Trim) > 0 Then
                    strReason1 = objUpdate.Refund.Reason1.Replace("&", "&amp;")
                    strReason1 = strReason1.Replace("""", "&quot;")
                    strReason1 = strReason1.Replace("'", "&apos;")
                    strReason1 = strReason1.Replace("<", "&lt;")
                    strReason1 = strReason1.Replace(">", "&gt;")
                End If
                If Len(objUpdate.Refund.Reason2.Trim) > 0 Then
                    strReason2 = objUpdate.Refund.Reason2.Replace("&", "&amp;")
                    strReason2 = strReason2.Replace("""", "&quot;")
                    strReason2 = strReason2.Replace("'", "&apos;")
                    strReason2 = strReason2.Replace("<", "&lt;")
                    strReason2 = strReason2.Replace(">", "&gt;")
                End If
                If Len(objUpdate.Refund.Reason3.Trim) > 0 Then
                    strReason3 = objUpdate.Refund.Reason3.Replace("&", "&amp;")
                    strReason3 = strReason3.Replace("""", "&quot;")
                    strReason3 = strReason3.Replace("'", "&apos;")
                    strReason3 = strReason3.Replace("<", "&lt;")
                    strReason3 = strReason3.Replace(">", "&gt;")
                End If
                If Len(objUpdate.Refund.Reason4.Trim) > 0 Then
                    strReason4 = objUpdate.Refund.Reason4.Replace("&", "&amp;")
                    strReason4 = strReason4.Replace("""", "&quot;")
                    strReason4 = strReason4.Replace("'", "&apos;")
                    strReason4 = strReason4.Replace("<", "&lt;")
                    strReason4 = strReason4.Replace(">", "&gt;")
                End If
                ' Parts that are blank or only spaces keep their "" starting value and add
                ' nothing, so filled parts sit next to each other: filling parts 1 and 3 gives
                ' part 1 followed directly by part 3.
                strXML.Append("<cbc:ReasonForRefund>" & strReason1 & strReason2 & strReason3 & strReason4 & "</cbc:ReasonForRefund>")
            Else
                strXML.Append("<cbc:ReasonForRefund></cbc:ReasonForRefund>")
            End If
        Catch ex As Exception
            ' Any exception raised during the lookup or the escaping passes to the caller, and the
            ' partly built fragment is discarded.
            Throw ex
        End Try
        strXML.Append("</cac:RefundInformation>")
        Return strXML.ToString
    End Function
End Class
