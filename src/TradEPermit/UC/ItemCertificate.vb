Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The certificate details of an item (outward and certificate of origin declarations). Every
    ''' item carries one. Stored in ttec_ted_item_certificate; loaded and saved with the
    ''' declaration's Items.
    ''' </summary>
    Public Class ItemCertificate
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
        ''' <summary>The item's place among the declaration's items, from 1.</summary>
        Public Property ItemNumber As Integer
        ''' <summary>The certified quantity.</summary>
        Public Property ItemCertificateQuantity As Double
        ''' <summary>The unit of the certified quantity.</summary>
        Public Property ItemCertificateUOM As String = ""
        ''' <summary>The item's value.</summary>
        Public Property ItemValue As Double
        ''' <summary>The date of the manufacturing cost.</summary>
        Public Property ManufacturingCostDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The textile category.</summary>
        Public Property TextileCategoryCode As String = ""
        ''' <summary>The textile quota quantity.</summary>
        Public Property TextileQuotaQuantity As Double
        ''' <summary>The unit of the textile quota quantity.</summary>
        Public Property TextileQuotaUOM As String = ""
        ''' <summary>The invoice number.</summary>
        Public Property ItemInvoiceNumber As String = ""
        ''' <summary>The invoice date.</summary>
        Public Property ItemInvoiceDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The first origin criterion.</summary>
        Public Property OriginCriterion1 As String = ""
        ''' <summary>The second origin criterion.</summary>
        Public Property OriginCriterion2 As String = ""
        ''' <summary>The third origin criterion.</summary>
        Public Property OriginCriterion3 As String = ""
        ''' <summary>The HS code on the certificate.</summary>
        Public Property CertificateHSCode As String = ""
        ''' <summary>The content percentage.</summary>
        Public Property ContentPercent As Integer
        ''' <summary>The certificate's descriptions.</summary>
        Public Property ItemDescriptions As New ItemCertificateDescriptions
    End Class
End Namespace
