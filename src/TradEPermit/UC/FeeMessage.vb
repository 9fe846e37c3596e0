Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A fee notification (FEEMSG): its header, the job's permit, the licences it names (rows of
    ''' ttec_ted_fee_message_licence) and the fee.
    ''' </summary>
    Public Class FeeMessage
        Inherits ReplyMessage
        Private Const LicenceTable As String = "ttec_ted_fee_message_licence"

        ''' <summary>The permit of the job; the notification gives its number and issue date and time.</summary>
        Public Property Permit As New Permit
        ''' <summary>The licences the notification names.</summary>
        Public Property Licence As New List(Of Licence)
        ''' <summary>The fee.</summary>
        Public Property FeeMessageDetail As New FeeMessageDetail

        ''' <summary>An empty notification.</summary>
        Public Sub New()
            Me.New("", "", "")
        End Sub

        ''' <summary>An empty notification of the job.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            SetKeys(strJobNumber, strCRNumber, strUserID, "FEEMSG", "FEEMSG")
        End Sub

        ''' <summary>The permit number of the permit.</summary>
        Public ReadOnly Property HeaderPermitNumber As String
            Get
                Return Permit.PermitNumber
            End Get
        End Property

        ''' <summary>The fee amount.</summary>
        Public ReadOnly Property HeaderFeeAmount As Decimal
            Get
                Return FeeMessageDetail.FeeAmount
            End Get
        End Property

        ''' <summary>The currency of the fee.</summary>
        Public ReadOnly Property HeaderFeeCurrency As String
            Get
                Return FeeMessageDetail.FeeCurrencyCode
            End Get
        End Property

        ''' <summary>The fee date; MinDate when unset.</summary>
        Public ReadOnly Property HeaderFeeDate As Date
            Get
                Return FeeMessageDetail.FeeDate
            End Get
        End Property

        ''' <summary>
        ''' Loads the notification of the job: header and TradeNet message of FEEMSG, the job's
        ''' permit, the licences and the fee.
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            LoadParts(strJobNumber, strCRNumber, strUserID, "FEEMSG", "FEEMSG")
            Permit = New Permit(strJobNumber, strCRNumber, strUserID)
            Permit.LoadRecord()
            Licence = DataAccess.LoadAll(Of Licence)(LicenceTable, "Sequence_Number", "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID)
            FeeMessageDetail.JobNumber = strJobNumber
            FeeMessageDetail.CRNumber = strCRNumber
            FeeMessageDetail.UserID = strUserID
            FeeMessageDetail.LoadRecord()
        End Sub

        ''' <summary>
        ''' Stores the notification under the job of the header: the header, the licences in list
        ''' order and the fee replace those stored; the permit number and issue date and time are
        ''' set on the stored permit of the job, which keeps its other values.
        ''' </summary>
        Public Sub Update()
            Header.Update()
            Dim objPermit As New Permit(Header.JobNumber, Header.CRNumber, Header.UserID)
            objPermit.LoadRecord()
            objPermit.PermitNumber = Permit.PermitNumber
            objPermit.CAApprovalDateTime = Permit.CAApprovalDateTime
            objPermit.Update()
            DataAccess.Delete(LicenceTable, "Job_Number", Header.JobNumber, "CR_Number", Header.CRNumber, "User_ID", Header.UserID)
            For intIndex As Integer = 0 To Licence.Count - 1
                Licence(intIndex).JobNumber = Header.JobNumber
                Licence(intIndex).CRNumber = Header.CRNumber
                Licence(intIndex).UserID = Header.UserID
                Licence(intIndex).SequenceNumber = intIndex + 1
                DataAccess.Insert(Licence(intIndex), LicenceTable)
            Next
            FeeMessageDetail.JobNumber = Header.JobNumber
            FeeMessageDetail.CRNumber = Header.CRNumber
            FeeMessageDetail.UserID = Header.UserID
            FeeMessageDetail.Update()
        End Sub
    End Class

    ''' <summary>
    ''' A list of fee notifications.
    ''' </summary>
    Public Class FeeMessages
        Inherits List(Of FeeMessage)
    End Class
End Namespace
