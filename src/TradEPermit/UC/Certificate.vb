Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The certificate part of a declaration.
    ''' </summary>
    Public Class Certificate
        Inherits DeclarationPart

        ''' <summary>The application product type.</summary>
        Public Property ApplicationProductType As String = ""
        ''' <summary>The entry year.</summary>
        Public Property EntryYear As Integer
        ''' <summary>The GSP donor country.</summary>
        Public Property GSPDonorCountry As String = ""
        ''' <summary>The preference content in percent.</summary>
        Public Property PreferenceContentPercent As Integer
        ''' <summary>The currency code.</summary>
        Public Property CurrencyCode As String = ""
        ''' <summary>The certificates requested.</summary>
        Public Property CertificateDetails As New CertificateDetailsS
        ''' <summary>The other details.</summary>
        Public Property CertificateDetailsOthers As New CertificateDetailsOthersS

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_certificate"
            End Get
        End Property

        ''' <summary>Loads the certificate and its details.</summary>
        Public Overrides Function LoadRecord() As Boolean
            CertificateDetails.LoadRecord(JobNumber, CRNumber, UserID)
            CertificateDetailsOthers.LoadRecord(JobNumber, CRNumber, UserID)
            Return MyBase.LoadRecord()
        End Function

        ''' <summary>Saves the certificate and its details.</summary>
        Public Overrides Sub Update()
            MyBase.Update()
            CertificateDetails.Save(JobNumber, CRNumber, UserID)
            CertificateDetailsOthers.Save(JobNumber, CRNumber, UserID)
        End Sub
    End Class
End Namespace
