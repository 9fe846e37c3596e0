' Turns a Summary object into XML text for a declaration message by string concatenation, with no
' XML library. WriteSummary produces the submission form: a Summary element prefixed with the
' message code. It holds only totals greater than zero, and only the ipt and inp codes get the
' tariff and refund groups. WriteSummaryReport produces the report form: an unprefixed Summary
' element in which every field appears, with zero values written as "0.00" or as an empty element.
' Both methods are shared and keep no state, so they can be called in any order.
Imports TradEPermit.UC
Imports System.Text
Imports System.Security

Public Class SummaryXML

    ''' <summary>
    ''' Returns the Summary fragment for the message type named by strCode, or an empty string when
    ''' none of the totals tested below is positive, so callers can append the result
    ''' unconditionally. Amounts have at least one integer digit and two decimals, so 1234.5 is
    ''' written as "1234.50" and 0.5 as "0.50".
    ''' </summary>
    Public Shared Function WriteSummary(ByVal objSummary As Summary, ByVal strCode As String, Optional ByVal strFreePortCode As String = "", Optional ByVal strTFCCode As String = "") As String
        Dim strBuilder As New StringBuilder

        ' Lower-casing lets "TNP" or "Ipt" pass the check and makes the element prefix lower case.
        ' A Nothing code fails here with a NullReferenceException before any output is built.
        strCode = strCode.ToLower
        If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
            Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
        End If

        ' The wrapper opens only when one of the values named in this test is positive. Fields
        ' outside it, such as the outer pack count or the other-tax amounts, are written only when
        ' one of these is also positive. Zero or negative totals never produce an element.
        If objSummary.NumberOfItems > 0 Or objSummary.TotalCIFFOBAmount > 0 Or objSummary.TotalGrossWeightValue > 0 Or objSummary.TotalGrossWeightValue > 0 Or objSummary.TotalGoodsServicesTaxAmount > 0 Or objSummary.TotalExciseDutyAmount > 0 Or objSummary.TotalCustomsDutyAmount > 0 Or objSummary.TotalAmountPayable > 0 Or objSummary.TotalGoodsServicesTaxRefundAmount > 0 Or objSummary.TotalExciseDutyRefundAmount > 0 Or objSummary.TotalCustomsDutyRefundAmount > 0 Then
            strBuilder.Append("<" & strCode & ":Summary>")
            If objSummary.NumberOfItems > 0 Then strBuilder.Append("<cbc:NumberOfItems>" & objSummary.NumberOfItems & "</cbc:NumberOfItems>")
            If objSummary.TotalCIFFOBAmount > 0 Then strBuilder.Append("<cbc:TotalCIFFOBValue>" & Format(objSummary.TotalCIFFOBAmount, "############0.00") & "</cbc:TotalCIFFOBValue>")
            If objSummary.TotalOuterPackValue > 0 Then
                strBuilder.Append("<cbc:TotalOuterPack")
                ' Len returns 0 for a Nothing unit, so the unitCode attribute is then left out.
                ' SecurityElement.Escape turns quotes and angle brackets into entities, so the
                ' value cannot end the attribute early.
                If Len(objSummary.TotalOuterPackUOM) > 0 Then strBuilder.Append(" unitCode=""" & SecurityElement.Escape(objSummary.TotalOuterPackUOM) & """")
                strBuilder.Append(">" & Format(objSummary.TotalOuterPackValue, "#######0") & "</cbc:TotalOuterPack>")
            End If
            If objSummary.TotalGrossWeightValue > 0 Then
                strBuilder.Append("<cbc:TotalGrossWeight")
                If Len(objSummary.TotalGrossWeightUOM) > 0 Then strBuilder.Append(" unitCode=""" & SecurityElement.Escape(objSummary.TotalGrossWeightUOM) & """")
                ' Gross weight keeps three decimals, so 12.5 is written as "12.500", while the
                ' outer pack count above is written with none.
                strBuilder.Append(">" & Format(objSummary.TotalGrossWeightValue, "##########0.000") & "</cbc:TotalGrossWeight>")
            End If
            ' Only the ipt and inp codes reach the tariff and refund groups. For out, tnp and coo,
            ' the Summary holds just the item count, CIF/FOB value, outer pack and weight.
            If strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
                ' TotalOtherTaxAmount is not part of this test, so it appears only when another
                ' tariff amount is positive. The same holds for TotalOtherTaxRefundAmount in the
                ' refund group below.
                If objSummary.TotalGoodsServicesTaxAmount > 0 Or objSummary.TotalExciseDutyAmount > 0 Or objSummary.TotalCustomsDutyAmount > 0 Or objSummary.TotalAmountPayable > 0 Then
                    strBuilder.Append("<cac:TotalTariff>")
                    If objSummary.TotalGoodsServicesTaxAmount > 0 Then strBuilder.Append("<cbc:TotalGoodsAndServicesTaxAmount>" & Format(objSummary.TotalGoodsServicesTaxAmount, "############0.00") & "</cbc:TotalGoodsAndServicesTaxAmount>")
                    If objSummary.TotalExciseDutyAmount > 0 Then strBuilder.Append("<cbc:TotalExciseDutyAmount>" & Format(objSummary.TotalExciseDutyAmount, "############0.00") & "</cbc:TotalExciseDutyAmount>")
                    If objSummary.TotalCustomsDutyAmount > 0 Then strBuilder.Append("<cbc:TotalCustomsDutyAmount>" & Format(objSummary.TotalCustomsDutyAmount, "############0.00") & "</cbc:TotalCustomsDutyAmount>")
                    If objSummary.TotalOtherTaxAmount > 0 Then strBuilder.Append("<cbc:TotalOtherTaxAmount>" & Format(objSummary.TotalOtherTaxAmount, "############0.00") & "</cbc:TotalOtherTaxAmount>")
                    If objSummary.TotalAmountPayable > 0 Then strBuilder.Append("<cbc:TotalAmountPayable>" & Format(objSummary.TotalAmountPayable, "############0.00") & "</cbc:TotalAmountPayable>")
                    strBuilder.Append("</cac:TotalTariff>")
                End If
                If objSummary.TotalGoodsServicesTaxRefundAmount > 0 Or objSummary.TotalExciseDutyRefundAmount > 0 Or objSummary.TotalCustomsDutyRefundAmount > 0 Then
                    strBuilder.Append("<cac:TotalTariffRefund>")
                    If objSummary.TotalGoodsServicesTaxRefundAmount > 0 Then strBuilder.Append("<cbc:TotalGoodsAndServicesTaxRefundAmount>" & Format(objSummary.TotalGoodsServicesTaxRefundAmount, "############0.00") & "</cbc:TotalGoodsAndServicesTaxRefundAmount>")
                    If objSummary.TotalExciseDutyRefundAmount > 0 Then strBuilder.Append("<cbc:TotalExciseDutyRefundAmount>" & Format(objSummary.TotalExciseDutyRefundAmount, "############0.00") & "</cbc:TotalExciseDutyRefundAmount>")
                    If objSummary.TotalCustomsDutyRefundAmount > 0 Then strBuilder.Append("<cbc:TotalCustomsDutyRefundAmount>" & Format(objSummary.TotalCustomsDutyRefundAmount, "############0.00") & "</cbc:TotalCustomsDutyRefundAmount>")
                    If objSummary.TotalOtherTaxRefundAmount > 0 Then strBuilder.Append("<cbc:TotalOtherTaxRefundAmount>" & Format(objSummary.TotalOtherTaxRefundAmount, "############0.00") & "</cbc:TotalOtherTaxRefundAmount>")
                    strBuilder.Append("</cac:TotalTariffRefund>")
                End If
            End If
            strBuilder.Append("</" & strCode & ":Summary>")
        End If
        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' Builds the report form of the summary, writing every element in a fixed order, including the
    ''' separate unit elements, so a reader can expect each field to be present. A full Summary
    ''' element results even when all totals are zero.
    ''' </summary>
    Public Shared Function WriteSummaryReport(ByVal objSummary As Summary) As String
        Dim strBuilder As New StringBuilder

        strBuilder.Append("<Summary>")

        ' On a numeric property, comparing with Nothing compares with zero, so only zero takes the
        ' Else branch. Negative values are still formatted, for example -5 as "-5.00".
        If objSummary.NumberOfItems <> Nothing Then
            strBuilder.Append("<cbc:NumberOfItems>" & objSummary.NumberOfItems & "</cbc:NumberOfItems>")
        Else
            ' The zero defaults are not uniform: item count, outer pack and excise-duty refund
            ' give an empty element, and gross weight gives "0.00" with two decimals rather than
            ' three. The rest give "0.00".
            strBuilder.Append("<cbc:NumberOfItems></cbc:NumberOfItems>")
        End If

        If objSummary.TotalCIFFOBAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalCIFFOBValue>" & Format(objSummary.TotalCIFFOBAmount, "############0.00") & "</cbc:TotalCIFFOBValue>")
        Else
            strBuilder.Append("<cbc:TotalCIFFOBValue>0.00</cbc:TotalCIFFOBValue>")
        End If

        If objSummary.TotalOuterPackValue <> Nothing Then
            strBuilder.Append("<cbc:TotalOuterPack>" & Format(objSummary.TotalOuterPackValue, "#######0") & "</cbc:TotalOuterPack>")
        Else
            strBuilder.Append("<cbc:TotalOuterPack></cbc:TotalOuterPack>")

        End If
        ' SecurityElement.Escape returns Nothing for a Nothing unit, which concatenates as an
        ' empty string and yields an empty element.
        strBuilder.Append("<cbc:TotalOuterPackUOM>" & SecurityElement.Escape(objSummary.TotalOuterPackUOM) & "</cbc:TotalOuterPackUOM>")
        If objSummary.TotalGrossWeightValue <> Nothing Then
            strBuilder.Append("<cbc:TotalGrossWeight>" & Format(objSummary.TotalGrossWeightValue, "##########0.000") & "</cbc:TotalGrossWeight>")
        Else
            strBuilder.Append("<cbc:TotalGrossWeight>0.00</cbc:TotalGrossWeight>")
        End If
        strBuilder.Append("<cbc:TotalGrossWeightUOM>" & SecurityElement.Escape(objSummary.TotalGrossWeightUOM) & "</cbc:TotalGrossWeightUOM>")


        If objSummary.TotalGoodsServicesTaxAmount <> Nothing Then
            ' Element names here differ from WriteSummary, which writes
            ' TotalGoodsAndServicesTaxAmount, so the two forms are not interchangeable for a
            ' reader expecting one of them.
            strBuilder.Append("<cbc:TotalGoodsServicesTaxAmount>" & Format(objSummary.TotalGoodsServicesTaxAmount, "############0.00") & "</cbc:TotalGoodsServicesTaxAmount>")
        Else
            strBuilder.Append("<cbc:TotalGoodsServicesTaxAmount>0.00</cbc:TotalGoodsServicesTaxAmount>")
        End If

        If objSummary.TotalExciseDutyAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalExciseDutyAmount>" & Format(objSummary.TotalExciseDutyAmount, "############0.00") & "</cbc:TotalExciseDutyAmount>")
        Else
            strBuilder.Append("<cbc:TotalExciseDutyAmount>0.00</cbc:TotalExciseDutyAmount>")
        End If

        If objSummary.TotalCustomsDutyAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalCustomsDutyAmount>" & Format(objSummary.TotalCustomsDutyAmount, "############0.00") & "</cbc:TotalCustomsDutyAmount>")
        Else
            strBuilder.Append("<cbc:TotalCustomsDutyAmount>0.00</cbc:TotalCustomsDutyAmount>")
        End If
        ' This field alone is tested with > 0, so a negative other-tax amount is written as "0.00"
        ' rather than formatted.
        If objSummary.TotalOtherTaxAmount > 0 Then
            strBuilder.Append("<cbc:TotalOtherTaxAmount>" & Format(objSummary.TotalOtherTaxAmount, "############0.00") & "</cbc:TotalOtherTaxAmount>")
        Else
            strBuilder.Append("<cbc:TotalOtherTaxAmount>0.00</cbc:TotalOtherTaxAmount>")
        End If

        If objSummary.TotalAmountPayable <> Nothing Then
            strBuilder.Append("<cbc:TotalAmountPayable>" & Format(objSummary.TotalAmountPayable, "############0.00") & "</cbc:TotalAmountPayable>")
        Else
            strBuilder.Append("<cbc:TotalAmountPayable>0.00</cbc:TotalAmountPayable>")
        End If

        If objSummary.TotalGoodsServicesTaxRefundAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalGoodsAndServicesTaxRefundAmount>" & Format(objSummary.TotalGoodsServicesTaxRefundAmount, "############0.00") & "</cbc:TotalGoodsAndServicesTaxRefundAmount>")
        Else
            strBuilder.Append("<cbc:TotalGoodsAndServicesTaxRefundAmount>0.00</cbc:TotalGoodsAndServicesTaxRefundAmount>")
        End If

        If objSummary.TotalExciseDutyRefundAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalExciseDutyRefundAmount>" & Format(objSummary.TotalExciseDutyRefundAmount, "############0.00") & "</cbc:TotalExciseDutyRefundAmount>")
        Else
            strBuilder.Append("<cbc:TotalExciseDutyRefundAmount></cbc:TotalExciseDutyRefundAmount>")
        End If

        If objSummary.TotalCustomsDutyRefundAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalCustomsDutyRefundAmount>" & Format(objSummary.TotalCustomsDutyRefundAmount, "############0.00") & "</cbc:TotalCustomsDutyRefundAmount>")
        Else
            strBuilder.Append("<cbc:TotalCustomsDutyRefundAmount>0.00</cbc:TotalCustomsDutyRefundAmount>")
        End If

        If objSummary.TotalOtherTaxRefundAmount <> Nothing Then
            strBuilder.Append("<cbc:TotalOtherTaxRefundAmount>" & Format(objSummary.TotalOtherTaxRefundAmount, "############0.00") & "</cbc:TotalOtherTaxRefundAmount>")
        Else
            strBuilder.Append("<cbc:TotalOtherTaxRefundAmount>0.00</cbc:TotalOtherTaxRefundAmount>")
        End If

        strBuilder.Append("</Summary>")

        Return strBuilder.ToString
    End Function

End Class
