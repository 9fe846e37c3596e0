Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The header of a declaration, one row per job and message type.
    ''' </summary>
    Public Class Header
        Inherits DeclarationPart

        ''' <summary>The message type, e.g. IPTDEC; it keys the row with the job.</summary>
        Public Property MessageType As String = ""
        ''' <summary>The message reference.</summary>
        Public Property MessageReference As String = ""
        ''' <summary>The ID of the unique reference number.</summary>
        Public Property UCRID As String = ""
        ''' <summary>The date of the unique reference number, as written.</summary>
        Public Property UCRDate As String = ""
        ''' <summary>The sequence of the unique reference number, as text.</summary>
        Public Property UCRSequence As String = ""
        ''' <summary>The declarant ID.</summary>
        Public Property DeclarantID As String = ""
        ''' <summary>The issuing authority ID.</summary>
        Public Property IssuingAuthorityID As String = ""
        ''' <summary>The declaration type code.</summary>
        Public Property DeclarationType As String = ""
        ''' <summary>The application type code.</summary>
        Public Property ApplicationType As String = ""
        ''' <summary>The declaration indicator.</summary>
        Public Property DeclarationIndicator As Boolean
        ''' <summary>The previous permit number.</summary>
        Public Property PreviousPermitNumber As String = ""
        ''' <summary>The first additional recipient.</summary>
        Public Property AdditionalRecipientID1 As String = ""
        ''' <summary>The second additional recipient.</summary>
        Public Property AdditionalRecipientID2 As String = ""
        ''' <summary>The third additional recipient.</summary>
        Public Property AdditionalRecipientID3 As String = ""
        ''' <summary>The banker guarantee code.</summary>
        Public Property BankerGuaranteeCode As String = ""
        ''' <summary>The reason code of a cancellation.</summary>
        Public Property CancellationReasonCode As String = ""
        ''' <summary>Line 1 of the certificate additional information.</summary>
        Public Property CertificateAdditionalInformation1 As String = ""
        ''' <summary>Line 2 of the certificate additional information.</summary>
        Public Property CertificateAdditionalInformation2 As String = ""
        ''' <summary>Line 3 of the certificate additional information.</summary>
        Public Property CertificateAdditionalInformation3 As String = ""
        ''' <summary>Line 4 of the certificate additional information.</summary>
        Public Property CertificateAdditionalInformation4 As String = ""
        ''' <summary>Line 5 of the certificate additional information.</summary>
        Public Property CertificateAdditionalInformation5 As String = ""
        ''' <summary>The submission date and time.</summary>
        Public Property SubmissionDatetime As Date = CalnoRixConstant.MinDate
        ''' <summary>True when the declaration comes with a certificate of origin.</summary>
        Public Property WithCOIndicator As Boolean

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_header"
            End Get
        End Property

        ''' <summary>A header is keyed by the job and its message type.</summary>
        Protected Overrides ReadOnly Property KeyProperties As String()
            Get
                Return New String() {"JobNumber", "CRNumber", "UserID", "MessageType"}
            End Get
        End Property

        ''' <summary>A header with no values.</summary>
        Public Sub New()
        End Sub

        ''' <summary>The header of a job; with blnLoadRecord True it is loaded at once.</summary>
        Public Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal blnLoadRecord As Boolean)
            JobNumber = strJobNumber
            CRNumber = strCRNumber
            UserID = strUserID
            If blnLoadRecord Then LoadRecord()
        End Sub

        ''' <summary>
        ''' Saves the header as the job's only declaration header row: the job's rows of any
        ''' message type but the replies' (STATUS, ERRORM, FEEMSG) are replaced by this one under its
        ''' message type.
        ''' </summary>
        Public Sub Update_MessageType()
            DataAccess.Execute("DELETE FROM ttec_ted_header WHERE Job_Number = @Job_Number AND CR_Number = @CR_Number AND User_ID = @User_ID AND Message_Type NOT IN ('STATUS', 'ERRORM', 'FEEMSG')",
                "Job_Number", JobNumber, "CR_Number", CRNumber, "User_ID", UserID)
            DataAccess.Insert(Me, TableName)
        End Sub
    End Class
End Namespace
