Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' What every TradeNet reply of a job holds: its header, stored as a row of ttec_ted_header
    ''' under the header's message type (the reply's own type, e.g. STATUS, ERRORM, FEEMSG), and
    ''' the TradeNet message of that type. The readers mark the TradeNet message received
    ''' themselves, so Update of a reply does not store it.
    ''' </summary>
    Public MustInherit Class ReplyMessage
        ''' <summary>The header of the reply.</summary>
        Public Property Header As New Header
        ''' <summary>The TradeNet message of the reply's type.</summary>
        Public Property TradeNetMessage As New TradeNetMessage
        ''' <summary>The type the reply's own rows are stored under: STATUSA, STATUSR, ERRORM or FEEMSG.</summary>
        Protected strStoredType As String = ""

        ''' <summary>
        ''' Gives the header and the TradeNet message the job's keys and the message type, and
        ''' the reply the type its own rows are stored under.
        ''' </summary>
        Protected Sub SetKeys(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strType As String)
            Header.JobNumber = strJobNumber
            Header.CRNumber = strCRNumber
            Header.UserID = strUserID
            Header.MessageType = strMessageType
            TradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, strMessageType, False)
            strStoredType = strType
        End Sub

        ''' <summary>Sets the keys as SetKeys does and loads the header and the TradeNet message.</summary>
        Protected Sub LoadParts(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal strType As String)
            SetKeys(strJobNumber, strCRNumber, strUserID, strMessageType, strType)
            Header.LoadRecord()
            TradeNetMessage.LoadRecord()
        End Sub

        ''' <summary>The job number of the header.</summary>
        Public ReadOnly Property HeaderJobNumber As String
            Get
                Return Header.JobNumber
            End Get
        End Property

        ''' <summary>The CR number of the header.</summary>
        Public ReadOnly Property HeaderCRNumber As String
            Get
                Return Header.CRNumber
            End Get
        End Property

        ''' <summary>The user ID of the header.</summary>
        Public ReadOnly Property HeaderUserID As String
            Get
                Return Header.UserID
            End Get
        End Property

        ''' <summary>The message type of the header.</summary>
        Public ReadOnly Property HeaderMessageType As String
            Get
                Return Header.MessageType
            End Get
        End Property

        ''' <summary>The ID of the header's unique reference number.</summary>
        Public ReadOnly Property HeaderUCRID As String
            Get
                Return Header.UCRID
            End Get
        End Property

        ''' <summary>The date of the header's unique reference number.</summary>
        Public ReadOnly Property HeaderUCRDate As String
            Get
                Return Header.UCRDate
            End Get
        End Property

        ''' <summary>The sequence of the header's unique reference number.</summary>
        Public ReadOnly Property HeaderUCRSequence As String
            Get
                Return Header.UCRSequence
            End Get
        End Property

        ''' <summary>The issuing authority ID of the header.</summary>
        Public ReadOnly Property HeaderIssuingAuthorityID As String
            Get
                Return Header.IssuingAuthorityID
            End Get
        End Property

        ''' <summary>The declaration type of the header.</summary>
        Public ReadOnly Property HeaderDeclarationType As String
            Get
                Return Header.DeclarationType
            End Get
        End Property
    End Class
End Namespace
