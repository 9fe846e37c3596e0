Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One goods description of an item (type "GDS"), cut into 50-character slices across
    ''' Description1 to Description11. Stored in ttec_ted_item_description; loaded and saved with
    ''' the declaration's Items.
    ''' </summary>
    Public Class ItemDescription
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
        ''' <summary>The description's type, "GDS".</summary>
        Public Property DescriptionType As String = ""
        ''' <summary>Slice 1 of the description.</summary>
        Public Property Description1 As String = ""
        ''' <summary>Slice 2 of the description.</summary>
        Public Property Description2 As String = ""
        ''' <summary>Slice 3 of the description.</summary>
        Public Property Description3 As String = ""
        ''' <summary>Slice 4 of the description.</summary>
        Public Property Description4 As String = ""
        ''' <summary>Slice 5 of the description.</summary>
        Public Property Description5 As String = ""
        ''' <summary>Slice 6 of the description.</summary>
        Public Property Description6 As String = ""
        ''' <summary>Slice 7 of the description.</summary>
        Public Property Description7 As String = ""
        ''' <summary>Slice 8 of the description.</summary>
        Public Property Description8 As String = ""
        ''' <summary>Slice 9 of the description.</summary>
        Public Property Description9 As String = ""
        ''' <summary>Slice 10 of the description.</summary>
        Public Property Description10 As String = ""
        ''' <summary>Slice 11 of the description.</summary>
        Public Property Description11 As String = ""
    End Class

    ''' <summary>
    ''' The goods descriptions of an item, in sequence order.
    ''' </summary>
    Public Class ItemDescriptions
        Inherits List(Of ItemDescription)
    End Class
End Namespace
