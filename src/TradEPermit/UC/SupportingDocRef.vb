Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A supporting document reference of a declaration.
    ''' </summary>
    Public Class SupportingDocRef
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The document ID.</summary>
        Public Property DocumentID As String = ""
        ''' <summary>The file name of the document.</summary>
        Public Property FileName As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_supporting_doc_ref"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The supporting document references of a declaration.
    ''' </summary>
    Public Class SupportingDocRefs
        Inherits PartList(Of SupportingDocRef)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_supporting_doc_ref"
            End Get
        End Property
    End Class
End Namespace
