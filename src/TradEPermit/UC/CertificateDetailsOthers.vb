Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' Another detail of a certificate, of a given type.
    ''' </summary>
    Public Class CertificateDetailsOthers
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The type of the detail, e.g. ADD.</summary>
        Public Property DetailsType As String = ""
        ''' <summary>The text of the detail.</summary>
        Public Property DetailsItem As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_certificate_details_others"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The other details of a certificate.
    ''' </summary>
    Public Class CertificateDetailsOthersS
        Inherits PartList(Of CertificateDetailsOthers)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_certificate_details_others"
            End Get
        End Property
    End Class
End Namespace
