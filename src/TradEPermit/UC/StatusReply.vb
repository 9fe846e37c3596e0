Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A STATUS or ERRORM reply: the header parts of a reply, its status header and its lines
    ''' (approval conditions, rejections or errors with their traces). The status header and the
    ''' lines are stored under the type of the reply: STATUSA for an approval, STATUSR for a
    ''' rejection, ERRORM for an error.
    ''' </summary>
    Public MustInherit Class StatusReply
        Inherits ReplyMessage

        ''' <summary>The status type and permit number of the reply.</summary>
        Public Property StatusHeader As New StatusHeader
        ''' <summary>The lines of the reply.</summary>
        Protected objLines As New StatusMessages

        ''' <summary>
        ''' A reply of the job; the header and TradeNet message take strMessageType, the reply's
        ''' own rows strType.
        ''' </summary>
        Protected Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strType As String)
            SetKeys(strJobNumber, strCRNumber, strUserID, strMessageType, strType)
            StatusHeader.JobNumber = strJobNumber
            StatusHeader.CRNumber = strCRNumber
            StatusHeader.UserID = strUserID
        End Sub

        ''' <summary>
        ''' Loads the reply of the job: the header and TradeNet message of the message type, the
        ''' status header and lines stored under the message type followed by the document status
        ''' (STATUS and A give STATUSA).
        ''' </summary>
        Protected Sub LoadReply(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDocumentStatus As String)
            LoadParts(strJobNumber, strCRNumber, strUserID, strMessageType, strMessageType & strDocumentStatus)
            StatusHeader.MessageType = strStoredType
            StatusHeader.LoadRecord(strJobNumber, strCRNumber, strUserID)
            objLines.LoadRecord(strJobNumber, strCRNumber, strUserID, strStoredType)
        End Sub

        ''' <summary>
        ''' Stores the header, the status header and the lines under the job of the header,
        ''' replacing what was stored for the reply.
        ''' </summary>
        Public Sub Update()
            Header.Update()
            StatusHeader.JobNumber = Header.JobNumber
            StatusHeader.CRNumber = Header.CRNumber
            StatusHeader.UserID = Header.UserID
            StatusHeader.MessageType = strStoredType
            StatusHeader.Update()
            objLines.Update(Header.JobNumber, Header.CRNumber, Header.UserID, strStoredType)
        End Sub

        ''' <summary>Deletes the stored header, status header and lines of the reply.</summary>
        Protected Sub DeleteReply()
            DataAccess.Delete("ttec_ted_header", "Job_Number", Header.JobNumber, "CR_Number", Header.CRNumber, "User_ID", Header.UserID, "Message_Type", Header.MessageType)
            DataAccess.Delete("ttec_ted_status_header", "Job_Number", Header.JobNumber, "CR_Number", Header.CRNumber, "User_ID", Header.UserID, "Message_Type", strStoredType)
            StatusMessages.Delete(Header.JobNumber, Header.CRNumber, Header.UserID, strStoredType)
        End Sub
    End Class
End Namespace
