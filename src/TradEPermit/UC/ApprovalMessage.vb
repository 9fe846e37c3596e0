Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An approval reply (STATUS, document status A): its header, status header and approval
    ''' conditions, stored under STATUSA.
    ''' </summary>
    Public Class ApprovalMessage
        Inherits StatusReply

        ''' <summary>An empty approval.</summary>
        Public Sub New()
            Me.New("", "", "", "STATUS")
        End Sub

        ''' <summary>An empty approval of the job.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "STATUS")
        End Sub

        ''' <summary>An empty approval of the job with the given message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType, strMessageType & "A")
        End Sub

        ''' <summary>The approval conditions.</summary>
        Public ReadOnly Property StatusMessages As StatusMessages
            Get
                Return objLines
            End Get
        End Property

        ''' <summary>
        ''' Loads the reply of the job of the message type and document status (STATUS, A).
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strDocumentStatus As String)
            LoadReply(strJobNumber, strCRNumber, strUserID, strMessageType, strDocumentStatus)
        End Sub
    End Class

    ''' <summary>
    ''' A list of approval replies.
    ''' </summary>
    Public Class ApprovalMessages
        Inherits List(Of ApprovalMessage)
    End Class
End Namespace
