Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The refund requested by an update.
    ''' </summary>
    Public Class Refund
        Inherits DeclarationPart

        ''' <summary>The refund number.</summary>
        Public Property RefundReferenceNumber As String = ""
        ''' <summary>The reason code.</summary>
        Public Property ReasonCode As String = ""
        ''' <summary>Line 1 of the reason.</summary>
        Public Property Reason1 As String = ""
        ''' <summary>Line 2 of the reason.</summary>
        Public Property Reason2 As String = ""
        ''' <summary>Line 3 of the reason.</summary>
        Public Property Reason3 As String = ""
        ''' <summary>Line 4 of the reason.</summary>
        Public Property Reason4 As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_refund"
            End Get
        End Property
    End Class
End Namespace
