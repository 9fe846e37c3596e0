Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One line of the remarks of a declaration's header.
    ''' </summary>
    Public Class HeaderRemarks
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The text of the line.</summary>
        Public Property Remarks As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_header_remarks"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The remark lines of a declaration's header.
    ''' </summary>
    Public Class HeaderRemarksS
        Inherits PartList(Of HeaderRemarks)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_header_remarks"
            End Get
        End Property
    End Class
End Namespace
