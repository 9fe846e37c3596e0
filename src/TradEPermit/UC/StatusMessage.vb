Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One line of a STATUS or ERRORM reply (an approval condition, a rejection or an error) with
    ''' its error traces: a row of ttec_ted_status_message, keyed by job number, CR number, user ID,
    ''' the message type of its list and sequence number.
    ''' </summary>
    Public Class StatusMessage
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The company's CR number.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user who owns the job.</summary>
        Public Property UserID As String = ""
        ''' <summary>The message type of the list it is stored in.</summary>
        Public Property MessageType As String = ""
        ''' <summary>The place in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The condition code of an approval.</summary>
        Public Property ConditionCode As String = ""
        ''' <summary>The error or rejection code.</summary>
        Public Property ErrorID As String = ""
        ''' <summary>The error sequence number the reply gave.</summary>
        Public Property ErrorSequence As Integer
        ''' <summary>The first description.</summary>
        Public Property MessageDescription1 As String = ""
        ''' <summary>The second description.</summary>
        Public Property MessageDescription2 As String = ""
        ''' <summary>The first error trace: that of StatusMessageDetails(0), or "".</summary>
        Public ReadOnly Property ErrorTrace1 As String
            Get
                Return errorTrace(0)
            End Get
        End Property
        ''' <summary>The second error trace: that of StatusMessageDetails(1), or "".</summary>
        Public ReadOnly Property ErrorTrace2 As String
            Get
                Return errorTrace(1)
            End Get
        End Property
        ''' <summary>The third error trace: that of StatusMessageDetails(2), or "".</summary>
        Public ReadOnly Property ErrorTrace3 As String
            Get
                Return errorTrace(2)
            End Get
        End Property
        ''' <summary>The error traces of an error line.</summary>
        Public Property StatusMessageDetails As New StatusMessageDetails

        ''' <summary>The text of the line's trace at the index, or "" when it has fewer traces.</summary>
        Private Function errorTrace(ByVal intIndex As Integer) As String
            Return If(StatusMessageDetails.Count > intIndex, StatusMessageDetails(intIndex).ErrorTrace, "")
        End Function
    End Class

    ''' <summary>
    ''' The lines of one STATUS or ERRORM reply of a job, in sequence order.
    ''' </summary>
    Public Class StatusMessages
        Inherits List(Of StatusMessage)
        Private Const TableName As String = "ttec_ted_status_message"

        ''' <summary>
        ''' Replaces the list by the stored lines of the job under the message type, each with its
        ''' error traces.
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            Clear()
            AddRange(DataAccess.LoadAll(Of StatusMessage)(TableName, "Sequence_Number", "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Message_Type", strMessageType))
            For Each objStatusMessage As StatusMessage In Me
                objStatusMessage.StatusMessageDetails.AddRange(DataAccess.LoadAll(Of StatusMessageDetail)(StatusMessageDetails.TableName, "Sequence_Number",
                    "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Message_Type", strMessageType, "Error_ID", objStatusMessage.SequenceNumber))
            Next
        End Sub

        ''' <summary>
        ''' Stores the list and the error traces as those of the job under the message type,
        ''' replacing those stored; every line and trace takes the job's keys and the type.
        ''' </summary>
        Public Sub Update(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            Delete(strJobNumber, strCRNumber, strUserID, strMessageType)
            For Each objStatusMessage As StatusMessage In Me
                objStatusMessage.JobNumber = strJobNumber
                objStatusMessage.CRNumber = strCRNumber
                objStatusMessage.UserID = strUserID
                objStatusMessage.MessageType = strMessageType
                DataAccess.Insert(objStatusMessage, TableName)
                For Each objDetail As StatusMessageDetail In objStatusMessage.StatusMessageDetails
                    objDetail.JobNumber = strJobNumber
                    objDetail.CRNumber = strCRNumber
                    objDetail.UserID = strUserID
                    objDetail.MessageType = strMessageType
                    DataAccess.Insert(objDetail, StatusMessageDetails.TableName)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Deletes the stored lines and error traces of the job under the message type.
        ''' </summary>
        Public Shared Sub Delete(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            DataAccess.Delete(TableName, "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Message_Type", strMessageType)
            DataAccess.Delete(StatusMessageDetails.TableName, "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Message_Type", strMessageType)
        End Sub
    End Class
End Namespace
