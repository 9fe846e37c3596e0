Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The summary codes of one update made to a permit.
    ''' </summary>
    Public Class UpdatePermitSCInformation
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>Summary code 1.</summary>
        Public Property UpdateSummaryCode1 As String = ""
        ''' <summary>Summary code 2.</summary>
        Public Property UpdateSummaryCode2 As String = ""
        ''' <summary>Summary code 3.</summary>
        Public Property UpdateSummaryCode3 As String = ""
        ''' <summary>Summary code 4.</summary>
        Public Property UpdateSummaryCode4 As String = ""
        ''' <summary>Summary code 5.</summary>
        Public Property UpdateSummaryCode5 As String = ""
        ''' <summary>The update type.</summary>
        Public Property UpdateType As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_update_sc_information"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The summary code information of an amendment.
    ''' </summary>
    Public Class UpdatePermitSCInformations
        Inherits PartList(Of UpdatePermitSCInformation)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_update_sc_information"
            End Get
        End Property
    End Class
End Namespace
