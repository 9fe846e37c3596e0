Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One additional identification of an item's CASC product. Stored in
    ''' ttec_ted_item_casc_product_additional under the item's number and the product's sequence
    ''' number; loaded and saved with the declaration's Items.
    ''' </summary>
    Public Class ItemCASCProductAdditional
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
        ''' <summary>The item's place among the declaration's items, from 1.</summary>
        Public Property ItemNumber As Integer
        ''' <summary>The sequence number of the product it belongs to.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>Its place among the product's additional identifications, from 1.</summary>
        Public Property AdditionalSequenceNumber As Integer
        ''' <summary>The code of the product it belongs to.</summary>
        Public Property CASCProductCode As String = ""
        ''' <summary>The first additional code.</summary>
        Public Property CASCCodeOne As String = ""
        ''' <summary>The second additional code.</summary>
        Public Property CASCCodeTwo As String = ""
        ''' <summary>The third additional code.</summary>
        Public Property CASCCodeThree As String = ""
        ''' <summary>The end use of the product.</summary>
        Public Property EndUseDescription1 As String = ""
    End Class

    ''' <summary>
    ''' The additional identifications of a CASC product, in sequence order.
    ''' </summary>
    Public Class ItemCASCProductAdditionals
        Inherits List(Of ItemCASCProductAdditional)
    End Class
End Namespace
