Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One invoice of a declaration, stored in ttec_ted_invoice under the declaration's job number,
    ''' CR number and user ID and its sequence number.
    ''' </summary>
    Public Class Invoice
        Inherits DeclarationPart

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_invoice"
            End Get
        End Property

        ''' <summary>The invoice's place among the declaration's invoices, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The invoice number.</summary>
        Public Property InvoiceNumber As String = ""
        ''' <summary>The invoice date.</summary>
        Public Property InvoiceDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The supplier or manufacturer's code.</summary>
        Public Property SupplierManufacturerCode As String = ""
        ''' <summary>The supplier or manufacturer's name, first line.</summary>
        Public Property SupplierManufacturerName1 As String = ""
        ''' <summary>The supplier or manufacturer's name, second line.</summary>
        Public Property SupplierManufacturerName2 As String = ""
        ''' <summary>The term type of the unit price.</summary>
        Public Property UnitPriceTermType As String = ""
        ''' <summary>The total invoice amount.</summary>
        Public Property TotalInvoiceAmount As Double
        ''' <summary>The currency of the total invoice amount.</summary>
        Public Property TotalInvoiceCurrencyCode As String = ""
        ''' <summary>The exchange rate of the total invoice amount.</summary>
        Public Property TotalInvoiceExchangeRate As Double
        ''' <summary>The freight charge.</summary>
        Public Property FreightChargeAmount As Double
        ''' <summary>The currency of the freight charge.</summary>
        Public Property FreightChargeCurrencyCode As String = ""
        ''' <summary>The exchange rate of the freight charge.</summary>
        Public Property FreightChargeExchangeRate As Double
        ''' <summary>The freight charge as a percentage.</summary>
        Public Property FreightChargePercent As Double
        ''' <summary>The insurance charge.</summary>
        Public Property InsuranceChargeAmount As Double
        ''' <summary>The currency of the insurance charge.</summary>
        Public Property InsuranceChargeCurrencyCode As String = ""
        ''' <summary>The exchange rate of the insurance charge.</summary>
        Public Property InsuranceChargeExchangeRate As Double
        ''' <summary>The insurance charge as a percentage.</summary>
        Public Property InsuranceChargePercent As Double
        ''' <summary>The other taxable charge.</summary>
        Public Property OtherTaxableChargeAmount As Double
        ''' <summary>The currency of the other taxable charge.</summary>
        Public Property OtherTaxableChargeCurrencyCode As String = ""
        ''' <summary>The exchange rate of the other taxable charge.</summary>
        Public Property OtherTaxableChargeExchangeRate As Double
        ''' <summary>The other taxable charge as a percentage.</summary>
        Public Property OtherTaxableChargePercent As Double
    End Class

    ''' <summary>
    ''' The invoices of a declaration, in the order of their sequence numbers.
    ''' </summary>
    Public Class Invoices
        Inherits PartList(Of Invoice)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_invoice"
            End Get
        End Property
    End Class
End Namespace
