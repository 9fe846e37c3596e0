Imports TradEPermit.UC
Imports System.Text

''' <summary>
''' Writes the invoices of a declaration as the cac:Invoice elements the inward response readers
''' read back.
''' </summary>
Public Class InvoiceXML

    ''' <summary>
    ''' One cac:Invoice per invoice that holds a value, blank values left out; "" when there is
    ''' none. The code is checked like the siblings'; the invoice elements carry no prefix. Amounts
    ''' have two decimals and always carry their currencyID.
    ''' </summary>
    Public Shared Function WriteInvoice(ByVal objInvoices As Invoices, ByVal strCode As String) As String
        ' The returned value is not kept and strCode is not read again, because every element name
        ' below is a fixed cac: or cbc: name rather than one built from the code.
        WriterText.CheckCode(strCode)
        Dim strBuilder As New StringBuilder
        ' Invoices are written in the collection's own order; an empty collection skips the loop
        ' and the method returns an empty string.
        For Each objInvoice As Invoice In objInvoices
            ' Children come out in the order of this concatenation, so moving a term moves its
            ' element. Both supplier names go out as cbc:Name, and only their order tells Name1
            ' from Name2. The total passes a fixed 0 as its percent, while freight, insurance and
            ' other taxable charges pass their own.
            strBuilder.Append(WriterText.Wrap("cac:Invoice", WriterText.Element("cbc:InvoiceNumber", objInvoice.InvoiceNumber) &
                WriterText.DateElement("cbc:InvoiceDate", objInvoice.InvoiceDate) &
                WriterText.Wrap("cac:SupplierManufacturerParty", WriterText.Element("cbc:CodeValue", objInvoice.SupplierManufacturerCode) &
                             WriterText.Element("cbc:Name", objInvoice.SupplierManufacturerName1) & WriterText.Element("cbc:Name", objInvoice.SupplierManufacturerName2)) &
                WriterText.Element("cbc:UnitPriceTermValue", objInvoice.UnitPriceTermType) &
                writeCharge("cac:TotalInvoiceValue", objInvoice.TotalInvoiceAmount, objInvoice.TotalInvoiceCurrencyCode, objInvoice.TotalInvoiceExchangeRate, 0) &
                writeCharge("cac:FreightCharge", objInvoice.FreightChargeAmount, objInvoice.FreightChargeCurrencyCode, objInvoice.FreightChargeExchangeRate, objInvoice.FreightChargePercent) &
                writeCharge("cac:InsuranceCharge", objInvoice.InsuranceChargeAmount, objInvoice.InsuranceChargeCurrencyCode, objInvoice.InsuranceChargeExchangeRate, objInvoice.InsuranceChargePercent) &
                writeCharge("cac:OtherTaxableCharge", objInvoice.OtherTaxableChargeAmount, objInvoice.OtherTaxableChargeCurrencyCode, objInvoice.OtherTaxableChargeExchangeRate, objInvoice.OtherTaxableChargePercent)))
        Next
        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' An amount with its currency, exchange rate and percentage, or "" when all are zero.
    ''' </summary>
    Private Shared Function writeCharge(ByVal strName As String, ByVal dblAmount As Double, ByVal strCurrencyCode As String, ByVal dblExchangeRate As Double, ByVal dblPercent As Double) As String
        ' The amount format keeps at least one integer digit and exactly two decimals, so 1234.5
        ' becomes "1234.50" and 0.5 becomes "0.50". The rate keeps up to six decimals with
        ' trailing zeros dropped, so 1.25 stays "1.25". The percent keeps up to two, so 7 becomes
        ' "7" and 12.5 becomes "12.5". Only the amount carries the currency, as its currencyID
        ' attribute.
        Return WriterText.Wrap(strName, WriterText.NumberElement("cbc:Amount", dblAmount, "############0.00", "currencyID", strCurrencyCode) &
                            WriterText.NumberElement("cbc:ExchangeRate", dblExchangeRate, "0.######") &
                            WriterText.NumberElement("cbc:ChargePercent", dblPercent, "0.##"))
    End Function

    ''' <summary>
    ''' Report form: one cac:Invoice per invoice with every field always written, amounts as
    ''' "0.00" when zero; an empty list still gives one invoice of empty fields, so the report
    ''' always has a row to show.
    ''' </summary>
    Public Shared Function WriteInvoiceReport(ByVal objInvoices As Invoices) As String
        Dim strBuilder As New StringBuilder
        ' The invoices are copied into a list so a placeholder can be added below without changing
        ' the caller's collection.
        Dim lstInvoices As New List(Of Invoice)(objInvoices)
        ' The placeholder is a default Invoice, so its fields hold whatever the Invoice
        ' constructor leaves in them.
        If lstInvoices.Count = 0 Then lstInvoices.Add(New Invoice)
        For Each objInvoice As Invoice In lstInvoices
            ' The opening and closing tags are appended directly, so every invoice in the list
            ' gives an element whatever its field values.
            strBuilder.Append("<cac:Invoice>")
            strBuilder.Append(WriterText.ReportElement("cbc:InvoiceNumber", objInvoice.InvoiceNumber))
            strBuilder.Append(WriterText.ReportElement("cbc:InvoiceDate", objInvoice.InvoiceDate))
            strBuilder.Append(WriterText.ReportElement("cbc:SupplierManufacturerCode", objInvoice.SupplierManufacturerCode))
            strBuilder.Append(WriterText.ReportElement("cbc:SupplierManufacturerName1", objInvoice.SupplierManufacturerName1))
            strBuilder.Append(WriterText.ReportElement("cbc:SupplierManufacturerName2", objInvoice.SupplierManufacturerName2))
            strBuilder.Append(WriterText.ReportElement("cbc:UnitPriceTermValue", objInvoice.UnitPriceTermType))
            ' Amounts and percents are passed as numbers and left to ReportElement to format. The
            ' exchange rates below are formatted here with "0.######", so 1.5 goes as "1.5" and 0
            ' goes as "0".
            strBuilder.Append(WriterText.ReportElement("cbc:TotalInvoiceAmount", objInvoice.TotalInvoiceAmount))
            strBuilder.Append(WriterText.ReportElement("cbc:TotalInvoiceCurrencyCode", objInvoice.TotalInvoiceCurrencyCode))
            strBuilder.Append(WriterText.ReportElement("cbc:TotalInvoiceExchangeRate", Format(objInvoice.TotalInvoiceExchangeRate, "0.######")))
            strBuilder.Append(WriterText.ReportElement("cbc:FreightChargeAmount", objInvoice.FreightChargeAmount))
            strBuilder.Append(WriterText.ReportElement("cbc:FreightChargeCurrencyCode", objInvoice.FreightChargeCurrencyCode))
            strBuilder.Append(WriterText.ReportElement("cbc:FreightChargeExchangeRate", Format(objInvoice.FreightChargeExchangeRate, "0.######")))
            strBuilder.Append(WriterText.ReportElement("cbc:FreightChargePercent", objInvoice.FreightChargePercent))
            strBuilder.Append(WriterText.ReportElement("cbc:InsuranceChargeAmount", objInvoice.InsuranceChargeAmount))
            strBuilder.Append(WriterText.ReportElement("cbc:InsuranceChargeCurrencyCode", objInvoice.InsuranceChargeCurrencyCode))
            strBuilder.Append(WriterText.ReportElement("cbc:InsuranceChargeExchangeRate", Format(objInvoice.InsuranceChargeExchangeRate, "0.######")))
            strBuilder.Append(WriterText.ReportElement("cbc:InsuranceChargePercent", objInvoice.InsuranceChargePercent))
            strBuilder.Append(WriterText.ReportElement("cbc:OtherTaxableChargeAmount", objInvoice.OtherTaxableChargeAmount))
            strBuilder.Append(WriterText.ReportElement("cbc:OtherTaxableChargeCurrencyCode", objInvoice.OtherTaxableChargeCurrencyCode))
            strBuilder.Append(WriterText.ReportElement("cbc:OtherTaxableChargeExchangeRate", Format(objInvoice.OtherTaxableChargeExchangeRate, "0.######")))
            strBuilder.Append(WriterText.ReportElement("cbc:OtherTaxableChargePercent", objInvoice.OtherTaxableChargePercent))
            strBuilder.Append("</cac:Invoice>")
        Next
        Return strBuilder.ToString
    End Function
End Class
