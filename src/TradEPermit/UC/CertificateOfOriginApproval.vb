Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The approval of a certificate of origin (COODCI): the declaration approved, whose header
    ''' carries the certificate number, the approval date and the SC approval conditions.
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

        ''' <summary>The header of the declaration approved, which the approval fills.</summary>
        Public ReadOnly Property Header As Header
            Get
                Return mobjDeclaration.Header
            End Get
        End Property

        ''' <summary>The certificate number of the header.</summary>
        Public Overrides ReadOnly Property HeaderCertificateNumber As String
            Get
                Return Header.CertificateNumber
            End Get
        End Property

        ''' <summary>The certificate number of the header, the number of the approval.</summary>
        Public Overrides ReadOnly Property HeaderPermitNumber As String
            Get
                Return Header.CertificateNumber
            End Get
        End Property

        ''' <summary>The approval date of the header.</summary>
        Protected Overrides ReadOnly Property ApprovalDate As Date
            Get
                Return Header.PermitApprovalDate
            End Get
        End Property

        ''' <summary>Loads the header's SC approval conditions.</summary>
        Protected Overrides Sub LoadParts(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Header.SCApprovalConditions.LoadRecord(strJobNumber, strCRNumber, strUserID, "SCA")
        End Sub

        ''' <summary>Saves the header's SC approval conditions.</summary>
        Protected Overrides Sub SaveParts()
            Header.SCApprovalConditions.Update(Header.JobNumber, Header.CRNumber, Header.UserID, "SCA")
        End Sub
    End Class

    ''' <summary>
    ''' Certificate of origin approvals, as the reports walk them.
    ''' </summary>
    Public Class CertificateOfOriginApprovals
        Inherits List(Of CertificateOfOriginApproval)
    End Class
End Namespace
