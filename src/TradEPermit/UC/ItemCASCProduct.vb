Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One controlled (CASC) product of an item. Stored in ttec_ted_item_casc_product; loaded and
    ''' saved with the declaration's Items.
    ''' </summary>
    Public Class ItemCASCProduct
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
        ''' <summary>The item's place among the declaration's items, from 1.</summary>
        Public Property ItemNumber As Integer
        ''' <summary>The place of this entry among the item's entries, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The controlled item code.</summary>
        Public Property CASCProductCode As String = ""
        ''' <summary>The quantity.</summary>
        Public Property CASCProductQuantity As Double
        ''' <summary>The unit of the quantity.</summary>
        Public Property CASCProductUOM As String = ""
        ''' <summary>The product's additional identifications.</summary>
        Public Property ItemCASCProductAdditionals As New ItemCASCProductAdditionals
    End Class

    ''' <summary>
    ''' The CASC products of an item, in sequence order.
    ''' </summary>
    Public Class ItemCASCProducts
        Inherits List(Of ItemCASCProduct)
    End Class
End Namespace
