Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A certificate requested with a declaration: its type and copies.
    ''' </summary>
    Public Class CertificateDetails
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The certificate type code.</summary>
        Public Property CertificateType As String = ""
        ''' <summary>The number of copies.</summary>
        Public Property CopiesNumeric As Integer

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_certificate_details"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The certificates requested with a declaration.
    ''' </summary>
    Public Class CertificateDetailsS
        Inherits PartList(Of CertificateDetails)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_certificate_details"
            End Get
        End Property
    End Class
End Namespace
