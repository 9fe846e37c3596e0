Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The permit a reply grants a job, with its CA, SC and RE approval conditions: a row of
    ''' ttec_ted_permit keyed by job number, CR number and user ID.
    ''' </summary>
    Public Class Permit
        Inherits DeclarationPart

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_permit"
            End Get
        End Property

        ''' <summary>The permit number.</summary>
        Public Property PermitNumber As String = ""
        ''' <summary>The certificate number.</summary>
        Public Property CertificateNumber As String = ""
        ''' <summary>The approval date; MinDate when unset.</summary>
        Public Property PermitApprovalDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The original approval date and time; MinDate when unset.</summary>
        Public Property OriginalApprovalDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The first day of validity; MinDate when unset.</summary>
        Public Property PermitValidityStartDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The last day of validity; MinDate when unset.</summary>
        Public Property PermitValidityEndDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The CA approval date and time; Date.MinValue when unset, as the writers test.</summary>
        Public Property CAApprovalDateTime As Date = Date.MinValue
        ''' <summary>The approval date and time; Date.MinValue when unset, as the writers test.</summary>
        Public Property PermitApprovalDateTime As Date = Date.MinValue
        ''' <summary>The CA approval conditions, stored as kind CAA.</summary>
        Public Property CAApprovalConditions As New PermitApprovalConditions
        ''' <summary>The SC approval conditions, stored as kind SCA.</summary>
        Public Property SCApprovalConditions As New PermitApprovalConditions
        ''' <summary>The refund approval conditions, stored as kind REA.</summary>
        Public Property REApprovalConditions As New PermitApprovalConditions

        ''' <summary>An empty permit.</summary>
        Public Sub New()
        End Sub

        ''' <summary>An empty permit of the job.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
        End Sub

        ''' <summary>
        ''' Loads the permit of the job number, CR number and user ID held now and its conditions;
        ''' returns False when the permit has no row.
        ''' </summary>
        Public Overrides Function LoadRecord() As Boolean
            CAApprovalConditions.LoadRecord(JobNumber, CRNumber, UserID, "CAA")
            SCApprovalConditions.LoadRecord(JobNumber, CRNumber, UserID, "SCA")
            REApprovalConditions.LoadRecord(JobNumber, CRNumber, UserID, "REA")
            Return MyBase.LoadRecord()
        End Function

        ''' <summary>
        ''' Stores the permit and its conditions under its job number, CR number and user ID,
        ''' replacing what was stored for them.
        ''' </summary>
        Public Overrides Sub Update()
            MyBase.Update()
            CAApprovalConditions.Update(JobNumber, CRNumber, UserID, "CAA")
            SCApprovalConditions.Update(JobNumber, CRNumber, UserID, "SCA")
            REApprovalConditions.Update(JobNumber, CRNumber, UserID, "REA")
        End Sub
    End Class
End Namespace
