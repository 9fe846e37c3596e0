Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The status type and permit number of a STATUS reply: a row of ttec_ted_status_header keyed
    ''' by the job and the type its reply is stored under (STATUSA, STATUSR).
    ''' </summary>
    Public Class StatusHeader
        Inherits DeclarationPart

        ''' <summary>The type the reply is stored under.</summary>
        Public Property MessageType As String = ""
        ''' <summary>The status type of the reply.</summary>
        Public Property StatusType As String = ""
        ''' <summary>The permit number of the reply.</summary>
        Public Property PermitNumber As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_status_header"
            End Get
        End Property

        ''' <summary>A status header is keyed by the job and the type its reply is stored under.</summary>
        Protected Overrides ReadOnly Property KeyProperties As String()
            Get
                Return New String() {"JobNumber", "CRNumber", "UserID", "MessageType"}
            End Get
        End Property
    End Class
End Namespace
