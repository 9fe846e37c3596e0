Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The fee a fee notification charges a job: a row of ttec_ted_fee_message_detail keyed by job
    ''' number, CR number and user ID.
    ''' </summary>
    Public Class FeeMessageDetail
        Private Const TableName As String = "ttec_ted_fee_message_detail"

        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The company's CR number.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user who owns the job.</summary>
        Public Property UserID As String = ""
        ''' <summary>The fee amount.</summary>
        Public Property FeeAmount As Decimal
        ''' <summary>The currency of the fee amount.</summary>
        Public Property FeeCurrencyCode As String = ""
        ''' <summary>The fee date; MinDate when unset.</summary>
        Public Property FeeDate As Date = CalnoRix.Utilities.CalnoRixConstant.MinDate
        ''' <summary>The first remark.</summary>
        Public Property FeeRemarks1 As String = ""
        ''' <summary>The second remark.</summary>
        Public Property FeeRemarks2 As String = ""

        ''' <summary>
        ''' Loads the fee of the job number, CR number and user ID held now; returns False when
        ''' there is none.
        ''' </summary>
        Public Function LoadRecord() As Boolean
            Return DataAccess.Load(Me, TableName, "JobNumber", "CRNumber", "UserID")
        End Function

        ''' <summary>
        ''' Stores the fee under its job number, CR number and user ID, replacing what was stored.
        ''' </summary>
        Public Sub Update()
            DataAccess.Save(Me, TableName, "JobNumber", "CRNumber", "UserID")
        End Sub
    End Class
End Namespace
