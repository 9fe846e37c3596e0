Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The approval of a certificate of origin (COODCI): the declaration approved and the permit
    ''' row, called its Header, that carries the certificate number, the approval date and the SC
    ''' approval conditions.
    ''' </summary>
    Public Class CertificateOfOriginApproval
        Inherits DeclarationPermit(Of CertificateOfOrigin)

        ''' <summary>An empty approval under COODCI, to be loaded.</summary>
        Public Sub New()
            Me.New("", "", "", "COODCI")
        End Sub

        ''' <summary>An empty approval of the job under the message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(New CertificateOfOrigin(strJobNumber, strCRNumber, strUserID, strMessageType))
        End Sub

        ''' <summary>An empty approval of the job under the message type (the fourth value, the kind, is not kept).</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strKind As String, ByVal strMessageType As String)
            Me.New(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub

        ''' <summary>The declaration approved.</summary>
        Public ReadOnly Property CertificateOfOrigin As CertificateOfOrigin
            Get
                Return mobjDeclaration
            End Get
        End Property

        ''' <summary>The approval's permit row: certificate number, approval date, SC conditions.</summary>
        Public ReadOnly Property Header As Permit
            Get
                Return Permit
            End Get
        End Property

        ''' <summary>The certificate number, the number the approval grants.</summary>
        Public Overrides ReadOnly Property HeaderPermitNumber As String
            Get
                Return Permit.CertificateNumber
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Certificate of origin approvals, as the reports walk them.
    ''' </summary>
    Public Class CertificateOfOriginApprovals
        Inherits List(Of CertificateOfOriginApproval)
    End Class
End Namespace
