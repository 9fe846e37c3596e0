Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The processing codes of one customs procedure code of a header.
    ''' </summary>
    Public Class HeaderCustomsProcessingCode
        Inherits DeclarationPart

        ''' <summary>The sequence number of the procedure code they belong to.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The position among the procedure code's processing codes, from 1.</summary>
        Public Property AdditionalSequenceNumber As Integer
        ''' <summary>The first processing code.</summary>
        Public Property ProcessingCodeOne As String = ""
        ''' <summary>The second processing code.</summary>
        Public Property ProcessingCodeTwo As String = ""
        ''' <summary>The third processing code.</summary>
        Public Property ProcessingCodeThree As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_header_processing_code"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The processing codes of one customs procedure code.
    ''' </summary>
    Public Class HeaderCustomsProcessingCodes
        Inherits List(Of HeaderCustomsProcessingCode)
    End Class
End Namespace
