Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One invoice of a declaration, stored in ttec_ted_invoice under the declaration's job number,
    ''' CR number and user ID and its sequence number.
    ''' </summary>
    Public Class Invoice
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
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
        Inherits List(Of Invoice)

        Private Const strTable As String = "ttec_ted_invoice"
        Private strKeys() As String = {"", "", ""}

        ''' <summary>
        ''' Loads the invoices of a declaration, replacing the list's entries.
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            strKeys = New String() {strJobNumber, strCRNumber, strUserID}
            Clear()
            AddRange(DataAccess.LoadAll(Of Invoice)(strTable, "Sequence_Number", "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID))
        End Sub

        ''' <summary>
        ''' Replaces the declaration's stored invoices by the list's entries. The declaration is the
        ''' one given to LoadRecord, else the one of the first entry.
        ''' </summary>
        Public Sub Save()
            If strKeys(0) = "" AndAlso Count > 0 Then strKeys = New String() {Item(0).JobNumber, Item(0).CRNumber, Item(0).UserID}
            DataAccess.Delete(strTable, "Job_Number", strKeys(0), "CR_Number", strKeys(1), "User_ID", strKeys(2))
            For Each objInvoice As Invoice In Me
                objInvoice.JobNumber = strKeys(0)
                objInvoice.CRNumber = strKeys(1)
                objInvoice.UserID = strKeys(2)
                DataAccess.Insert(objInvoice, strTable)
            Next
        End Sub
    End Class
End Namespace
