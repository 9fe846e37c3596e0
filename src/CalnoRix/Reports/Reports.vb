Namespace Global.CalnoRix.Reports
    ''' <summary>
    ''' The product's report helpers.
    ''' </summary>
    Public Class Reports
        ''' <summary>
        ''' Stores one audit trail entry in ttec_audit_trail, dated now.
        ''' </summary>
        Public Sub Write_Audit_Trail(ByVal strCRNumber As String, ByVal strUserID As String, ByVal strFunctionName As String, ByVal strAction As String)
            TradEPermit.UC.DataAccess.Execute("INSERT INTO ttec_audit_trail (CR_Number, User_ID, Function_Name, Action, Execution_Date_Time) " &
                "VALUES (@CR_Number, @User_ID, @Function_Name, @Action, @Execution_Date_Time)",
                "CR_Number", strCRNumber, "User_ID", strUserID, "Function_Name", strFunctionName, "Action", strAction, "Execution_Date_Time", Now)
        End Sub
    End Class
End Namespace
