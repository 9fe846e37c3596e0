Imports TradEPermit.UC
Imports System.Text

''' <summary>
''' Writes the items of a declaration as the prefix's Item elements, with the children the
''' response readers of that prefix read back.
''' </summary>
Public Class ItemXML

    ''' <summary>
    ''' One Item element per item, blank values left out. The code is checked like the siblings'
    ''' and decides the children: inp and ipt carry the invoice number, motor vehicle and other tax;
    ''' ipt also the tariff refund; ipt, inp and tnp the prices and optional charge; tnp the master
    ''' airway bill numbers and engine capacity; out and coo the item certificate; coo only the
    ''' numbers, quantity, origin, value, shipping marks and certificate. The free port code (FP...)
    ''' and TFC category that the callers work out from the cargo are taken, and, as in SummaryXML,
    ''' nothing is written from them.
    ''' </summary>
    Public Shared Function WriteItem(ByVal objItems As Items, ByVal strCode As String, ByVal strReleaseLocationCode As String, ByVal strReleaseLocationCategory As String) As String
        ' The checked code replaces strCode. From here on it is both the element prefix and the
        ' value every branch below compares against lowercase literals; "ipt" gives "<ipt:Item>".
        strCode = WriterText.CheckCode(strCode)
        ' Only ipt and inp count as import. The flag adds the item invoice number, the motor
        ' vehicle and the other tax.
        Dim blnImport As Boolean = strCode = "ipt" Or strCode = "inp"
        Dim strBuilder As New StringBuilder
        For Each objItem As Item In objItems
            strBuilder.Append("<" & strCode & ":Item>")
            ' A sequence number of zero or less is left out; a positive one is written as its
            ' plain integer text.
            If objItem.SequenceNumber > 0 Then strBuilder.Append("<cbc:ItemSequenceNumeric>" & objItem.SequenceNumber & "</cbc:ItemSequenceNumeric>")
            strBuilder.Append(WriterText.Element("cbc:ItemHarmonizedSystemCode", objItem.HSCode))
            ' The coo branch writes a flat set of children. Its quantity sits directly under Item
            ' rather than inside cac:ItemQuantity, and none of the descriptions, prices, CASC
            ' products, packing, lots or bill numbers of the other codes are written.
            If strCode = "coo" Then
                strBuilder.Append(quantity("cbc:HarmonizedSystemQuantity", objItem.ItemQuantity, objItem.ItemUOM))
                strBuilder.Append(WriterText.Element("cbc:OriginCountry", objItem.CountryOrigin))
                strBuilder.Append(WriterText.NumberElement("cbc:ItemCIFFOBValue", objItem.CIFFOBAmount, "############0.00"))
                strBuilder.Append(writeMarks(objItem))
            Else
                ' The readers cut a description into 50-character slices; joined again they give it back.
                For Each objDescription As ItemDescription In objItem.ItemDescriptions
                    ' Each ItemDescription gives its own GoodsDescription. Its eleven parts are
                    ' joined with no separator, so a slice that ends mid-word rejoins exactly as
                    ' it was split.
                    strBuilder.Append(WriterText.Element("cbc:GoodsDescription", objDescription.Description1 & objDescription.Description2 & objDescription.Description3 &
                        objDescription.Description4 & objDescription.Description5 & objDescription.Description6 & objDescription.Description7 &
                        objDescription.Description8 & objDescription.Description9 & objDescription.Description10 & objDescription.Description11))
                Next
                ' Three quantities and the alcohol percent share one cac:ItemQuantity, each
                ' quantity with its own unit. The percent keeps up to two decimals, so 40 becomes
                ' "40" and 12.5 becomes "12.5".
                strBuilder.Append(WriterText.Wrap("cac:ItemQuantity", quantity("cbc:HarmonizedSystemQuantity", objItem.ItemQuantity, objItem.ItemUOM) &
                    quantity("cbc:TotalDutiableQuantity", objItem.TotalDutiableQuantity, objItem.TotalDutiableUOM) &
                    quantity("cbc:DutiableQuantity", objItem.DutiableQuantity, objItem.DutiableUOM) &
                    WriterText.NumberElement("cbc:AlcoholPercent", objItem.AlcoholPercentQuantity, "0.##")))
                strBuilder.Append(WriterText.Element("cbc:OriginCountry", objItem.CountryOrigin))
                ' Both start empty, so the out code, which skips the block below, writes neither
                ' prices nor an optional charge.
                Dim strPrices As String = ""
                Dim strOptionalCharge As String = ""
                If strCode <> "out" Then
                    strPrices = WriterText.NumberElement("cbc:LastSellingPriceValue", objItem.LastSellingPriceAmount, "############0.00") &
                        charge("cac:UnitPriceValue", objItem.UnitPriceAmount, objItem.UnitPriceCurrencyCode, objItem.UnitPriceExchangeRate)
                    strOptionalCharge = charge("cac:OptionalItemCharge", objItem.OptionalItemChargeAmount, objItem.OptionalItemChargeCurrencyCode, objItem.OptionalItemChargeExchangeRate)
                End If
                ' The inp readers read the optional charge beside the transaction value, the others inside it.
                If strCode <> "inp" Then
                    ' For tnp and ipt the transaction value then holds the CIFFOB value, last
                    ' selling price, unit price and optional charge, in that order. For out both
                    ' strings are empty, so the move changes nothing.
                    strPrices = strPrices & strOptionalCharge
                    strOptionalCharge = ""
                End If
                strBuilder.Append(WriterText.Wrap("cac:TransactionValue", WriterText.NumberElement("cbc:ItemCIFFOBValue", objItem.CIFFOBAmount, "############0.00") & strPrices))
                ' This is non-empty only for inp, where the optional charge follows the closing
                ' cac:TransactionValue tag.
                strBuilder.Append(strOptionalCharge)
                For Each objProduct As ItemCASCProduct In objItem.ItemCASCProducts
                    ' Each product writes its code and quantity first, then one
                    ' AdditionalCASCIdentification and its EndUseDescription per additional entry,
                    ' as pairs. Only the first end-use line is written.
                    Dim strProduct As String = WriterText.Element("cbc:CASCProductCode", objProduct.CASCProductCode) &
                        quantity("cbc:CASCProductQuantity", objProduct.CASCProductQuantity, objProduct.CASCProductUOM)
                    For Each objAdditional As ItemCASCProductAdditional In objProduct.ItemCASCProductAdditionals
                        strProduct = strProduct & WriterText.Wrap("cac:AdditionalCASCIdentification", WriterText.Element("cbc:CASCCodeOne", objAdditional.CASCCodeOne) &
                            WriterText.Element("cbc:CASCCodeTwo", objAdditional.CASCCodeTwo) & WriterText.Element("cbc:CASCCodeThree", objAdditional.CASCCodeThree)) &
                            WriterText.Wrap("cac:EndUseDescription", WriterText.Element("cbc:EndUseLine", objAdditional.EndUseDescription1))
                    Next
                    ' The product is wrapped once, after all its additionals are appended, so the
                    ' pairs stay inside that product's element.
                    strBuilder.Append(WriterText.Wrap("cac:CASCProduct", strProduct))
                Next
                strBuilder.Append(WriterText.Element("cbc:BrandName", objItem.BrandName))
                strBuilder.Append(WriterText.Element("cbc:ModelDescription", objItem.ModelDescription))
                ' Trim lets " Y " match, but the comparison is case-sensitive, so "y", "N" or any
                ' other value writes no indicator element at all.
                If Trim(objItem.DangerousGoodsIndicator) = "Y" Then strBuilder.Append("<cbc:DangerousGoodsIndicator>true</cbc:DangerousGoodsIndicator>")
                ' Packing quantities go from outermost to inmost (outer, in, inner, inmost), each
                ' with its own unit.
                strBuilder.Append(WriterText.Wrap("cac:PackingDescription", quantity("cbc:OuterPackQuantity", objItem.OuterPackQuantity, objItem.OuterPackUOM) &
                    quantity("cbc:InPackQuantity", objItem.InPackQuantity, objItem.InPackUOM) & quantity("cbc:InnerPackQuantity", objItem.InnerPackQuantity, objItem.InnerPackUOM) &
                    quantity("cbc:InmostPackQuantity", objItem.InmostPackQuantity, objItem.InmostPackUOM)))
                strBuilder.Append(writeMarks(objItem))
                strBuilder.Append(WriterText.Wrap("cac:LotIdentification", WriterText.Element("cbc:CurrentLotNumber", objItem.CurrentLotNumber) &
                    WriterText.Element("cbc:PreviousLotNumber", objItem.PreviousLotNumber) & WriterText.Element("cbc:Marking", objItem.Marking)))
                ' Only tnp writes the master numbers, ahead of the house numbers that every code
                ' but coo writes.
                If strCode = "tnp" Then
                    strBuilder.Append(WriterText.Element("cbc:InMAWBOUCROBLNumber", objItem.InMAWBOUCROBLNumber))
                    strBuilder.Append(WriterText.Element("cbc:OutMAWBOUCROBLNumber", objItem.OutMAWBOUCROBLNumber))
                End If
                strBuilder.Append(WriterText.Element("cbc:InHAWBHUCRHBLNumber", objItem.InHAWBHUCRHBLNumber))
                strBuilder.Append(WriterText.Element("cbc:OutHAWBHUCRHBLNumber", objItem.OutHAWBHUCRHBLNumber))
            End If
            ' The certificate comes after everything the branch above wrote, so for coo it follows
            ' the shipping marks.
            If strCode = "out" Or strCode = "coo" Then strBuilder.Append(writeCertificate(objItem.ItemCertificate))
            If blnImport Then
                strBuilder.Append(WriterText.Element("cbc:ItemInvoiceNumber", objItem.ItemInvoiceNumber))
                ' For imports the engine capacity sits inside cac:MotorVehicle beside the
                ' registration date. tnp writes the same quantity directly under Item just below.
                strBuilder.Append(WriterText.Wrap("cac:MotorVehicle", quantity("cbc:EngineCapacity", objItem.EngineCapacityValue, objItem.EngineCapacityCode) &
                    WriterText.DateElement("cbc:OriginalRegistrationDate", objItem.OriginalRegistrationDate)))
            End If
            If strCode = "tnp" Then strBuilder.Append(quantity("cbc:EngineCapacity", objItem.EngineCapacityValue, objItem.EngineCapacityCode))
            ' The tariff is written for ipt, inp and out; tnp and coo get none.
            If blnImport Or strCode = "out" Then
                ' The ipt readers read "PreferentialCode", the others "PerferentialCode".
                Dim strOtherTax As String = ""
                ' Other tax joins the tariff only for imports. An out tariff therefore holds only
                ' the preferential code, goods and services tax, excise duty and customs duty.
                If blnImport Then strOtherTax = duty("cac:OtherTax", objItem.OtherTaxRateValue, objItem.OtherTaxRateUOM, objItem.OtherTaxAmount)
                ' IIf returns Object, which is why ToString is called for the element name. The
                ' tax percent uses format "0", so it is rounded to a whole number: 9.4 becomes
                ' "9".
                strBuilder.Append(WriterText.Wrap("cac:Tariff", WriterText.Element(IIf(strCode = "ipt", "cbc:PreferentialCode", "cbc:PerferentialCode").ToString, objItem.PreferentialCode) &
                    WriterText.Wrap("cac:GoodsAndServicesTax", WriterText.NumberElement("cbc:GoodsAndServicesTaxPercent", objItem.GoodsServicesTaxPercent, "0") &
                                 WriterText.NumberElement("cbc:GoodsAndServicesTaxAmount", objItem.GoodsServicesTaxAmount, "############0.00")) &
                    duty("cac:ExciseDuty", objItem.ExciseDutyRateValue, objItem.ExciseDutyRateUOM, objItem.ExciseDutyRateAmount) &
                    duty("cac:CustomsDuty", objItem.CustomsDutyRateValue, objItem.CustomsDutyRateUOM, objItem.CustomsDutyRateAmount) & strOtherTax))
                ' The refund amounts come after the tariff and are written only for ipt.
                If strCode = "ipt" Then
                    strBuilder.Append(WriterText.Wrap("cac:TariffRefund", WriterText.NumberElement("cbc:GoodsAndServicesTaxRefundAmount", objItem.GoodsServicesTaxRefundAmount, "############0.00") &
                        WriterText.NumberElement("cbc:ExciseDutyRefundAmount", objItem.ExciseDutyRefundAmount, "############0.00") &
                        WriterText.NumberElement("cbc:CustomsDutyRefundAmount", objItem.CustomsDutyRefundAmount, "############0.00") &
                        WriterText.NumberElement("cbc:OtherTaxRefundAmount", objItem.OtherTaxRefundAmount, "############0.00")))
                End If
            End If
            strBuilder.Append("</" & strCode & ":Item>")
        Next
        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' A quantity with its unitCode (always written, since the readers read the first attribute
    ''' without checking that it exists), or "" when not positive.
    ''' </summary>
    Private Shared Function quantity(ByVal strName As String, ByVal dblQuantity As Double, ByVal strUOM As String) As String
        ' The quantity keeps up to three decimals with trailing zeros dropped, so 12.5 becomes
        ' "12.5" and 3 becomes "3".
        Return WriterText.NumberElement(strName, dblQuantity, "0.###", "unitCode", strUOM)
    End Function

    ''' <summary>
    ''' An amount with its currencyID and exchange rate, or "" when both are zero.
    ''' </summary>
    Private Shared Function charge(ByVal strName As String, ByVal dblAmount As Double, ByVal strCurrencyCode As String, ByVal dblExchangeRate As Double) As String
        ' The amount has exactly two decimals and the rate up to six, so 99.9 becomes "99.90" and
        ' 1.3 stays "1.3". Unlike the invoice charges, there is no percent element.
        Return WriterText.Wrap(strName, WriterText.NumberElement("cbc:Amount", dblAmount, "############0.00", "currencyID", strCurrencyCode) &
                            WriterText.NumberElement("cbc:ExchangeRate", dblExchangeRate, "0.######"))
    End Function

    ''' <summary>
    ''' A duty's rate, rate unit and amount, or "" when all are blank.
    ''' </summary>
    Private Shared Function duty(ByVal strName As String, ByVal dblRate As Double, ByVal strRateUnit As String, ByVal dblAmount As Double) As String
        ' The rate keeps up to four decimals, so 0.075 becomes "0.075". The unit is written as
        ' text between the rate and the amount.
        Return WriterText.Wrap(strName, WriterText.NumberElement("cbc:DutyRate", dblRate, "0.####") & WriterText.Element("cbc:DutyRateUnit", strRateUnit) &
                            WriterText.NumberElement("cbc:DutyAmount", dblAmount, "############0.00"))
    End Function

    ''' <summary>
    ''' One cac:ShippingMarksInformation per shipping marks entry, as the readers count them.
    ''' </summary>
    Private Shared Function writeMarks(ByVal objItem As Item) As String
        ' Marks are appended in collection order; an item with no entries returns an empty string.
        Dim strMarks As String = ""
        For Each objMarks As ItemMarksAndNumbers In objItem.ItemMarksAndNumbers
            strMarks = strMarks & WriterText.Wrap("cac:ShippingMarksInformation", WriterText.Element("cbc:ShippingMarks", objMarks.MarksAndNumbers))
        Next
        Return strMarks
    End Function

    ''' <summary>
    ''' The item's cac:ItemCertificate, or "" when it holds no value; each description gives a
    ''' cac:ItemCertificateDescription of up to five cbc:Line elements.
    ''' </summary>
    Private Shared Function writeCertificate(ByVal objCertificate As ItemCertificate) As String
        Dim strDescriptions As String = ""
        For Each objDescription As ItemCertificateDescription In objCertificate.ItemDescriptions
            ' Each description gives its own ItemCertificateDescription, with its five parts as
            ' separate cbc:Line elements in order. Item descriptions, by contrast, are joined into
            ' one text.
            strDescriptions = strDescriptions & WriterText.Wrap("cac:ItemCertificateDescription", WriterText.Element("cbc:Line", objDescription.Description1) &
                WriterText.Element("cbc:Line", objDescription.Description2) & WriterText.Element("cbc:Line", objDescription.Description3) &
                WriterText.Element("cbc:Line", objDescription.Description4) & WriterText.Element("cbc:Line", objDescription.Description5))
        Next
        ' Children follow this order: quantity, value, descriptions, cost date, textile category
        ' and quota, invoice number and date, three OriginCriterion elements told apart only by
        ' position, HS code, and content percent. The content percent is rounded to a whole number
        ' by format "0".
        Return WriterText.Wrap("cac:ItemCertificate", quantity("cbc:ItemCertificateQuantity", objCertificate.ItemCertificateQuantity, objCertificate.ItemCertificateUOM) &
            WriterText.NumberElement("cbc:ItemValue", objCertificate.ItemValue, "############0.00") & strDescriptions &
            WriterText.DateElement("cbc:ManufacturerCostDate", objCertificate.ManufacturingCostDate) &
            WriterText.Element("cbc:TextileCategoryCode", objCertificate.TextileCategoryCode) &
            quantity("cbc:TextileQuotaQuantity", objCertificate.TextileQuotaQuantity, objCertificate.TextileQuotaUOM) &
            WriterText.Element("cbc:ItemInvoiceNumber", objCertificate.ItemInvoiceNumber) &
            WriterText.DateElement("cbc:ItemInvoiceDate", objCertificate.ItemInvoiceDate) &
            WriterText.Element("cbc:OriginCriterion", objCertificate.OriginCriterion1) & WriterText.Element("cbc:OriginCriterion", objCertificate.OriginCriterion2) &
            WriterText.Element("cbc:OriginCriterion", objCertificate.OriginCriterion3) &
            WriterText.Element("cbc:HarmonizedSystemCode", objCertificate.CertificateHSCode) &
            WriterText.NumberElement("cbc:ContentPercent", objCertificate.ContentPercent, "0"))
    End Function

    ''' <summary>
    ''' Report form: one cac:Item per item with every field always written (amounts "0.00" when
    ''' zero), its descriptions joined into one GoodsDescription, its shipping marks into one
    ''' ShippingMarks, and a cac:CASCProduct per product; an empty list still gives one item of
    ''' empty fields. The declaration's cargo that some callers pass is taken, and nothing is written
    ''' from it.
    ''' </summary>
    Public Shared Function WriteItemReport(ByVal objItems As Items, Optional ByVal objCargo As Cargo = Nothing) As String
        Dim strBuilder As New StringBuilder
        ' The items are copied so a placeholder default Item can be added when there are none,
        ' leaving the caller's collection unchanged.
        Dim lstItems As New List(Of Item)(objItems)
        If lstItems.Count = 0 Then lstItems.Add(New Item)
        For Each objItem As Item In lstItems
            Dim strDescription As String = ""
            For Each objDescription As ItemDescription In objItem.ItemDescriptions
                ' Entries are joined with one space and the result is trimmed each time, so "ABC"
                ' then "DEF" gives "ABC DEF". An entry whose parts are all empty adds nothing,
                ' because "ABC" & " " trims back to "ABC".
                strDescription = Trim(strDescription & " " & objDescription.Description1 & objDescription.Description2 & objDescription.Description3 &
                    objDescription.Description4 & objDescription.Description5 & objDescription.Description6 & objDescription.Description7 &
                    objDescription.Description8 & objDescription.Description9 & objDescription.Description10 & objDescription.Description11)
            Next
            Dim strMarks As String = ""
            For Each objMarks As ItemMarksAndNumbers In objItem.ItemMarksAndNumbers
                ' Shipping marks are joined the same way, with one space between entries.
                strMarks = Trim(strMarks & " " & objMarks.MarksAndNumbers)
            Next
            strBuilder.Append("<cac:Item>")
            ' A sequence number of zero or less gives an empty element text instead of the number.
            strBuilder.Append(WriterText.ReportElement("cbc:ItemSequenceNumeric", IIf(objItem.SequenceNumber > 0, objItem.SequenceNumber, "")))
            strBuilder.Append(WriterText.ReportElement("cbc:ItemHarmonizedSystemCode", objItem.HSCode))
            strBuilder.Append(WriterText.ReportElement("cbc:GoodsDescription", strDescription))
            ' The array holds name, value pairs that the loop below reads two at a time. Any entry
            ' added must come with its value, or every later name and value shift out of step.
            ' Quantities and the unit price rate are formatted here; amounts and pack quantities
            ' are passed as numbers.
            Dim objFields() As Object = {"HarmonizedSystemQuantity", Format(objItem.ItemQuantity, "0.###"), "ItemUOM", objItem.ItemUOM,
                "TotalDutiableQuantity", Format(objItem.TotalDutiableQuantity, "0.###"), "TotalDutiableUOM", objItem.TotalDutiableUOM,
                "DutiableQuantity", Format(objItem.DutiableQuantity, "0.###"), "DutiableUOM", objItem.DutiableUOM, "AlcoholPercent", Format(objItem.AlcoholPercentQuantity, "0.##"),
                "OriginCountry", objItem.CountryOrigin, "ItemCIFFOBValue", objItem.CIFFOBAmount, "LastSellingPriceValue", objItem.LastSellingPriceAmount,
                "UnitPriceAmount", objItem.UnitPriceAmount, "UnitPriceCurrencyCode", objItem.UnitPriceCurrencyCode, "UnitPriceExchangeRate", Format(objItem.UnitPriceExchangeRate, "0.######"),
                "BrandName", objItem.BrandName, "ModelDescription", objItem.ModelDescription, "DangerousGoodsIndicator", objItem.DangerousGoodsIndicator,
                "OuterPackQuantity", objItem.OuterPackQuantity, "OuterPackUOM", objItem.OuterPackUOM, "InPackQuantity", objItem.InPackQuantity, "InPackUOM", objItem.InPackUOM,
                "InnerPackQuantity", objItem.InnerPackQuantity, "InnerPackUOM", objItem.InnerPackUOM, "InmostPackQuantity", objItem.InmostPackQuantity, "InmostPackUOM", objItem.InmostPackUOM,
                "ShippingMarks", strMarks, "CurrentLotNumber", objItem.CurrentLotNumber, "PreviousLotNumber", objItem.PreviousLotNumber, "Marking", objItem.Marking,
                "InHAWBHUCRHBLNumber", objItem.InHAWBHUCRHBLNumber, "OutHAWBHUCRHBLNumber", objItem.OutHAWBHUCRHBLNumber, "ItemInvoiceNumber", objItem.ItemInvoiceNumber,
                "PreferentialCode", objItem.PreferentialCode}
            ' The loop stops at Length - 2, so an odd trailing name with no value is skipped
            ' rather than read past the end.
            For intIndex As Integer = 0 To objFields.Length - 2 Step 2
                strBuilder.Append(WriterText.ReportElement("cbc:" & objFields(intIndex).ToString, objFields(intIndex + 1)))
            Next
            ' The duties are written for every item whatever the code. Duty rates are formatted to
            ' up to four decimals, while the tax percent and the amounts are passed as numbers.
            Dim objDuties() As Object = {"GoodsAndServicesTaxPercent", objItem.GoodsServicesTaxPercent, "GoodsAndServicesTaxAmount", objItem.GoodsServicesTaxAmount,
                "ExciseDutyRate", Format(objItem.ExciseDutyRateValue, "0.####"), "ExciseDutyRateUnit", objItem.ExciseDutyRateUOM, "ExciseDutyAmount", objItem.ExciseDutyRateAmount,
                "CustomsDutyRate", Format(objItem.CustomsDutyRateValue, "0.####"), "CustomsDutyRateUnit", objItem.CustomsDutyRateUOM, "CustomsDutyAmount", objItem.CustomsDutyRateAmount,
                "OtherTaxRate", Format(objItem.OtherTaxRateValue, "0.####"), "OtherTaxRateUnit", objItem.OtherTaxRateUOM, "OtherTaxAmount", objItem.OtherTaxAmount}
            For intIndex As Integer = 0 To objDuties.Length - 2 Step 2
                strBuilder.Append(WriterText.ReportElement("cbc:" & objDuties(intIndex).ToString, objDuties(intIndex + 1)))
            Next
            For Each objProduct As ItemCASCProduct In objItem.ItemCASCProducts
                ' The report lists each product's code, quantity and unit only; the additional
                ' identifications and end-use lines are not written here.
                strBuilder.Append("<cac:CASCProduct>" & WriterText.ReportElement("cbc:CASCProductCode", objProduct.CASCProductCode) &
                    WriterText.ReportElement("cbc:CASCProductQuantity", Format(objProduct.CASCProductQuantity, "0.###")) &
                    WriterText.ReportElement("cbc:CASCProductUOM", objProduct.CASCProductUOM) & "</cac:CASCProduct>")
            Next
            strBuilder.Append("</cac:Item>")
        Next
        Return strBuilder.ToString
    End Function
End Class
