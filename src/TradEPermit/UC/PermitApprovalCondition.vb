Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One approval condition of a permit: a row of ttec_ted_permit_approval_condition, keyed by
    ''' job number, CR number, user ID, the kind of its list (CAA, SCA, REA) and sequence number.
    ''' </summary>
    Public Class PermitApprovalCondition
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The company's CR number.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user who owns the job.</summary>
        Public Property UserID As String = ""
        ''' <summary>The place in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The kind of the list it is stored in: CAA, SCA or REA.</summary>
        Public Property ConditionType As String = ""
        ''' <summary>The agency code, e.g. CA or SC.</summary>
        Public Property AgencyCode As String = ""
        ''' <summary>The condition code.</summary>
        Public Property ConditionCode As String = ""
        ''' <summary>The condition text, line 1.</summary>
        Public Property ConditionCodeDescription1 As String = ""
        ''' <summary>The condition text, line 2.</summary>
        Public Property ConditionCodeDescription2 As String = ""
        ''' <summary>The condition text, line 3.</summary>
        Public Property ConditionCodeDescription3 As String = ""
        ''' <summary>The condition text, line 4.</summary>
        Public Property ConditionCodeDescription4 As String = ""
        ''' <summary>The condition text, line 5.</summary>
        Public Property ConditionCodeDescription5 As String = ""
        ''' <summary>The condition text, line 6.</summary>
        Public Property ConditionCodeDescription6 As String = ""
        ''' <summary>The condition text, line 7.</summary>
        Public Property ConditionCodeDescription7 As String = ""

        ''' <summary>An empty condition.</summary>
        Public Sub New()
        End Sub

        ''' <summary>An empty condition of the job.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
        End Sub
    End Class

    ''' <summary>
    ''' The approval conditions of one kind (CAA, SCA or REA) of a permit, in sequence order.
    ''' </summary>
    Public Class PermitApprovalConditions
        Inherits List(Of PermitApprovalCondition)
        Private Const TableName As String = "ttec_ted_permit_approval_condition"

        ''' <summary>An empty list.</summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The conditions of the given kind of the job: empty, or with blnLoad True those stored.
        ''' </summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strConditionType As String, ByVal blnLoad As Boolean)
            If blnLoad Then LoadRecord(strJobNumber, strCRNumber, strUserID, strConditionType)
        End Sub

        ''' <summary>
        ''' Replaces the list by the stored conditions of the given kind of the job.
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strConditionType As String)
            Clear()
            AddRange(DataAccess.LoadAll(Of PermitApprovalCondition)(TableName, "Sequence_Number", "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Condition_Type", strConditionType))
        End Sub

        ''' <summary>
        ''' Stores the list as the conditions of the given kind of the job, replacing those stored;
        ''' each condition takes the job's keys and the kind.
        ''' </summary>
        Public Sub Update(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strConditionType As String)
            DataAccess.Delete(TableName, "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Condition_Type", strConditionType)
            For Each objCondition As PermitApprovalCondition In Me
                objCondition.JobNumber = strJobNumber
                objCondition.CRNumber = strCRNumber
                objCondition.UserID = strUserID
                objCondition.ConditionType = strConditionType
                DataAccess.Insert(objCondition, TableName)
            Next
        End Sub
    End Class
End Namespace
