Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One audit trail entry, as CalnoRix.Reports.Reports.Write_Audit_Trail stores it in
    ''' ttec_audit_trail.
    ''' </summary>
    Public Class AuditTrail
        ''' <summary>The user who acted.</summary>
        Public Property UserID As String = ""
        ''' <summary>The function the user was in.</summary>
        Public Property FunctionName As String = ""
        ''' <summary>What was done.</summary>
        Public Property Action As String = ""
        ''' <summary>When it was done.</summary>
        Public Property ExecutionDateTime As Date = CalnoRix.Utilities.CalnoRixConstant.MinDate
    End Class

    ''' <summary>
    ''' The audit trail entries of a CR number and user, oldest first.
    ''' </summary>
    Public Class AuditTrails
        Inherits List(Of AuditTrail)

        ''' <summary>The stored entries of the CR number and user, oldest first.</summary>
        Public Sub New(ByVal strCRNumber As String, ByVal strUserID As String)
            AddRange(DataAccess.LoadAll(Of AuditTrail)("ttec_audit_trail", "Execution_Date_Time", "CR_Number", strCRNumber, "User_ID", strUserID))
        End Sub
    End Class
End Namespace
