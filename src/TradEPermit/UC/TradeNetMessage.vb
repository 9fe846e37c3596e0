Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One message sent to or received from TradeNet: a row of ttec_ted_tradenet_message, keyed by
    ''' job number, CR number, user ID and message type.
    ''' </summary>
    Public Class TradeNetMessage
        Inherits DeclarationPart

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_tradenet_message"
            End Get
        End Property

        ''' <summary>A message is keyed by the job and its message type.</summary>
        Protected Overrides ReadOnly Property KeyProperties As String()
            Get
                Return New String() {"JobNumber", "CRNumber", "UserID", "MessageType"}
            End Get
        End Property

        ''' <summary>The message type, e.g. OUTDEC, OUTPMT, STATUS, ERRORM, FEEMSG.</summary>
        Public Property MessageType As String = ""
        ''' <summary>The message status; "R" once the reply is received.</summary>
        Public Property MessageStatus As String = ""
        ''' <summary>The document status of a STATUS reply: "A" approved, "R" rejected.</summary>
        Public Property DocumentStatus As String = ""
        ''' <summary>When the message was made; MinDate when unset.</summary>
        Public Property DateCreated As Date = CalnoRixConstant.MinDate
        ''' <summary>When the message was submitted; MinDate when unset.</summary>
        Public Property DateSubmitted As Date = CalnoRixConstant.MinDate
        ''' <summary>When the reply was received; MinDate when unset.</summary>
        Public Property DateReceived As Date = CalnoRixConstant.MinDate
        ''' <summary>True when the received permit may be printed.</summary>
        Public Property PermitPrintIndicator As Boolean
        ''' <summary>The interchange number the reply was received under.</summary>
        Public Property ReceivedInterchangeNumber As String = ""

        ''' <summary>An empty message.</summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The message of a job whatever its type; blnLoad True loads now the job's message submitted
        ''' last (its declaration's, as a reply is not submitted), so a reply keeps its DateSubmitted.
        ''' </summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal blnLoad As Boolean)
            Me.New(strJobNumber, strCRNumber, strUserID, "", False)
            If Not blnLoad Then Return
            Dim objPairs() As Object = {"Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID}
            Dim dtMessages As DataTable = DataAccess.Query("SELECT * FROM " & TableName & DataAccess.WhereClause(objPairs) & " ORDER BY Date_Submitted DESC", objPairs)
            If dtMessages.Rows.Count > 0 Then DataAccess.Fill(Me, dtMessages.Rows(0))
        End Sub

        ''' <summary>
        ''' The message of a job of the given type; blnLoad True loads the row with these keys now.
        ''' </summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String, ByVal blnLoad As Boolean)
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
            MessageType = strMessageType
            If blnLoad Then LoadRecord()
        End Sub

        ''' <summary>
        ''' Stores the message under the message type it holds now, as Update does (the name the
        ''' update-permit replies call).
        ''' </summary>
        Public Sub Update_MessageType()
            Update()
        End Sub
    End Class

    ''' <summary>
    ''' A batch of TradeNet messages: those to send, or those a reply file gave.
    ''' </summary>
    Public Class TradeNetMessages
        Inherits List(Of TradeNetMessage)

        ''' <summary>
        ''' An empty batch, or with blnLoad True the messages of the CR number and user in the
        ''' order they were made.
        ''' </summary>
        Public Sub New(ByVal strCRNumber As String, ByVal strUserID As String, ByVal blnLoad As Boolean)
            If blnLoad Then AddRange(DataAccess.LoadAll(Of TradeNetMessage)("ttec_ted_tradenet_message", "Date_Created", "CR_Number", strCRNumber, "User_ID", strUserID))
        End Sub
    End Class
End Namespace
