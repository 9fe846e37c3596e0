Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A rejection reply (STATUS, document status R): its header, status header and rejection
    ''' lines, stored under STATUSR.
    ''' </summary>
    Public Class RejectionMessage
        Inherits StatusReply

        ''' <summary>An empty rejection.</summary>
        Public Sub New()
            Me.New("", "", "", "STATUS")
        End Sub

        ''' <summary>An empty rejection of the job.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "STATUS")
        End Sub

        ''' <summary>An empty rejection of the job with the given message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType, strMessageType & "R")
        End Sub

        ''' <summary>The rejection lines.</summary>
        Public ReadOnly Property StatusMessage As StatusMessages
            Get
                Return objLines
            End Get
        End Property

        ''' <summary>
        ''' Loads the reply of the job of the message type and document status (STATUS, R).
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDocumentStatus As String)
            LoadReply(strJobNumber, strCRNumber, strUserID, strMessageType, strDocumentStatus)
        End Sub

        ''' <summary>Loads the rejection of the job under the message type it was made with.</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            LoadReply(strJobNumber, strCRNumber, strUserID, Header.MessageType, "R")
        End Sub

        ''' <summary>Deletes the stored header, status header and lines of the rejection.</summary>
        Public Sub Delete()
            DeleteReply()
        End Sub
    End Class

    ''' <summary>
    ''' A list of rejection replies.
    ''' </summary>
    Public Class RejectionMessages
        Inherits List(Of RejectionMessage)
    End Class
End Namespace
