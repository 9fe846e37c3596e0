Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One error trace of an error line: a row of ttec_ted_status_message_detail. ErrorID is the
    ''' sequence number of its StatusMessage, SequenceNumber its place among that line's traces.
    ''' </summary>
    Public Class StatusMessageDetail
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The company's CR number.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user who owns the job.</summary>
        Public Property UserID As String = ""
        ''' <summary>The message type of the list its line is stored in.</summary>
        Public Property MessageType As String = ""
        ''' <summary>The sequence number of the StatusMessage it belongs to.</summary>
        Public Property ErrorID As Integer
        ''' <summary>The place among the traces of its line, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The trace text.</summary>
        Public Property ErrorTrace As String = ""

        ''' <summary>An empty trace.</summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A trace of the job's line intErrorID; blnLoad True loads the row with these keys and
        ''' sequence number 0 now (the readers pass False and fill it).
        ''' </summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal intErrorID As Integer, ByVal blnLoad As Boolean)
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
            ErrorID = intErrorID
            If blnLoad Then DataAccess.Load(Me, StatusMessageDetails.TableName, "JobNumber", "CRNumber", "UserID", "ErrorID", "SequenceNumber")
        End Sub
    End Class

    ''' <summary>
    ''' The error traces of one error line, in sequence order.
    ''' </summary>
    Public Class StatusMessageDetails
        Inherits List(Of StatusMessageDetail)
        ''' <summary>The table of the traces.</summary>
        Friend Const TableName As String = "ttec_ted_status_message_detail"
    End Class
End Namespace
