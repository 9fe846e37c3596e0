Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' An error reply (ERRORM): its header and error lines with their traces, stored under ERRORM.
    ''' </summary>
    Public Class ErrorMessage
        Inherits StatusReply

        ''' <summary>An empty error reply.</summary>
        Public Sub New()
            Me.New("", "", "", "ERRORM")
        End Sub

        ''' <summary>An empty error reply of the job.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Me.New(strJobNumber, strCRNumber, strUserID, "ERRORM")
        End Sub

        ''' <summary>An empty error reply of the job with the given message type.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            MyBase.New(strJobNumber, strCRNumber, strUserID, strMessageType, strMessageType)
        End Sub

        ''' <summary>The error lines.</summary>
        Public ReadOnly Property StatusMessage As StatusMessages
            Get
                Return objLines
            End Get
        End Property

        ''' <summary>Loads the error reply of the job of the message type (ERRORM).</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            LoadReply(strJobNumber, strCRNumber, strUserID, strMessageType, "")
        End Sub
    End Class

    ''' <summary>
    ''' A list of error replies.
    ''' </summary>
    Public Class ErrorMessages
        Inherits List(Of ErrorMessage)
    End Class
End Namespace
