Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One shipping marks entry of an item. Stored in ttec_ted_item_marks_and_numbers; loaded and
    ''' saved with the declaration's Items.
    ''' </summary>
    Public Class ItemMarksAndNumbers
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
        ''' <summary>The shipping marks.</summary>
        Public Property MarksAndNumbers As String = ""
    End Class

    ''' <summary>
    ''' The shipping marks entries of an item, in sequence order.
    ''' </summary>
    Public Class ItemMarksAndNumbersS
        Inherits List(Of ItemMarksAndNumbers)
    End Class
End Namespace
