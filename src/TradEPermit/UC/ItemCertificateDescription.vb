Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One description of an item's certificate (type "CDS"), up to five lines. Stored in
    ''' ttec_ted_item_certificate_description; loaded and saved with the declaration's Items.
    ''' </summary>
    Public Class ItemCertificateDescription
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
        ''' <summary>The description's type, "CDS".</summary>
        Public Property DescriptionType As String = ""
        ''' <summary>Line 1 of the description.</summary>
        Public Property Description1 As String = ""
        ''' <summary>Line 2 of the description.</summary>
        Public Property Description2 As String = ""
        ''' <summary>Line 3 of the description.</summary>
        Public Property Description3 As String = ""
        ''' <summary>Line 4 of the description.</summary>
        Public Property Description4 As String = ""
        ''' <summary>Line 5 of the description.</summary>
        Public Property Description5 As String = ""
    End Class

    ''' <summary>
    ''' The descriptions of an item's certificate, in sequence order.
    ''' </summary>
    Public Class ItemCertificateDescriptions
        Inherits List(Of ItemCertificateDescription)
    End Class
End Namespace
