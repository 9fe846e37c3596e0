Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The update part of an update declaration: what is updated, a refund and an amendment.
    ''' </summary>
    Public Class Update
        Inherits DeclarationPart

        ''' <summary>The update indicator code: CNL, FRF, PRG, PRS, ...</summary>
        Public Property UpdateIndicatorCode As String = ""
        ''' <summary>The update request number.</summary>
        Public Property UpdateRequestNumber As Integer
        ''' <summary>The number of the permit updated.</summary>
        Public Property UpdatePermitNumber As String = ""
        ''' <summary>The number of the replacement permit.</summary>
        Public Property ReplacementPermitNumber As String = ""
        ''' <summary>The certificate number.</summary>
        Public Property CertificateNumber As String = ""
        ''' <summary>The task ID of the update.</summary>
        Public Property TaskID As String = ""
        ''' <summary>The refund requested.</summary>
        Public Property Refund As New Refund
        ''' <summary>The amendment made.</summary>
        Public Property Amendment As New Amendment

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_update"
            End Get
        End Property

        ''' <summary>An update with no values.</summary>
        Public Sub New()
        End Sub

        ''' <summary>The update of a job; with blnLoadRecord True it is loaded at once.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal blnLoadRecord As Boolean)
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
            If blnLoadRecord Then LoadRecord()
        End Sub

        ''' <summary>Loads the update with its refund and amendment.</summary>
        Public Overrides Function LoadRecord() As Boolean
            Refund.LoadRecord(JobNumber, CRNumber, UserID)
            Amendment.LoadRecord(JobNumber, CRNumber, UserID)
            Return MyBase.LoadRecord()
        End Function

        ''' <summary>Saves the update with its refund and amendment.</summary>
        Public Overrides Sub Update()
            MyBase.Update()
            Refund.JobNumber = JobNumber
            Refund.CRNumber = CRNumber
            Refund.UserID = UserID
            Refund.Update()
            Amendment.JobNumber = JobNumber
            Amendment.CRNumber = CRNumber
            Amendment.UserID = UserID
            Amendment.Update()
        End Sub
    End Class
End Namespace
