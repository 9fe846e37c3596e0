Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A declaration of a job with all its parts, each stored in its own table under the job
    ''' number, CR number and user ID; the header also under the message type.
    ''' </summary>
    Public MustInherit Class Declaration
        Inherits DeclarationView

        ''' <summary>The header.</summary>
        Public Property Header As New Header
        ''' <summary>The remark lines of the header.</summary>
        Public Property HeaderRemarks As New HeaderRemarksS
        ''' <summary>The customs procedure codes of the header.</summary>
        Public Property HeaderCustomsProcedureCodes As New HeaderCustomsProcedureCodes
        ''' <summary>The cargo.</summary>
        Public Property Cargo As New Cargo
        ''' <summary>The transport equipment of the cargo.</summary>
        Public Property CargoTransportEquipments As New CargoTransportEquipments
        ''' <summary>The inward and outward transports.</summary>
        Public Property Transports As New Transports
        ''' <summary>The parties.</summary>
        Public Property Parties As New Parties
        ''' <summary>The licences.</summary>
        Public Property Licences As New Licences
        ''' <summary>The supporting document references.</summary>
        Public Property SupportingDocRefs As New SupportingDocRefs
        ''' <summary>The invoices.</summary>
        Public Property Invoices As New Invoices
        ''' <summary>The items.</summary>
        Public Property Items As New Items
        ''' <summary>The summary totals.</summary>
        Public Property Summary As New Summary
        ''' <summary>The certificate part.</summary>
        Public Property Certificate As New Certificate
        ''' <summary>The TradeNet message of the job under the declaration's message type.</summary>
        Public Property TradeNetMessage As New TradeNetMessage

        ''' <summary>The declaration itself.</summary>
        Protected Overrides ReadOnly Property Declared As Declaration
            Get
                Return Me
            End Get
        End Property

        ''' <summary>An empty declaration of the job under the message type.</summary>
        Protected Sub New(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            SetKeys(strJobNumber, strCRNumber, strUserID, strMessageType)
        End Sub

        ''' <summary>Keys the header, message and single parts by the job and message type.</summary>
        Private Sub SetKeys(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            Header.MessageType = strMessageType
            TradeNetMessage.MessageType = strMessageType
            For Each objPart As Object In New Object() {Header, Cargo, Summary, Certificate, TradeNetMessage}
                objPart.JobNumber = strJobNumber
                objPart.CRNumber = strCRNumber
                objPart.UserID = strUserID
            Next
        End Sub

        ''' <summary>Loads every part of the job; the header and message under the message type.</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            SetKeys(strJobNumber, strCRNumber, strUserID, strMessageType)
            Header.LoadRecord()
            TradeNetMessage.LoadRecord()
            Cargo.LoadRecord()
            Summary.LoadRecord()
            Certificate.LoadRecord()
            For Each objList As Object In New Object() {HeaderRemarks, HeaderCustomsProcedureCodes, CargoTransportEquipments, Transports, Parties, Licences, SupportingDocRefs, Invoices, Items}
                objList.LoadRecord(strJobNumber, strCRNumber, strUserID)
            Next
        End Sub

        ''' <summary>
        ''' Saves every part under the header's job number, CR number and user ID (not the
        ''' TradeNet message, which its readers save); the header under its message type.
        ''' </summary>
        Public Sub Update()
            SaveParts()
            Header.Update()
        End Sub

        ''' <summary>
        ''' Saves every part as Update does, the header as the job's only header row under its
        ''' message type.
        ''' </summary>
        Public Sub Update_MessageType()
            SaveParts()
            Header.Update_MessageType()
        End Sub

        ''' <summary>Saves every part but the header under the header's keys.</summary>
        Private Sub SaveParts()
            Dim strJobNumber As String = Header.JobNumber
            Dim strCRNumber As String = Header.CRNumber
            Dim strUserID As String = Header.UserID
            For Each objPart As Object In New Object() {Cargo, Summary, Certificate}
                objPart.JobNumber = strJobNumber
                objPart.CRNumber = strCRNumber
                objPart.UserID = strUserID
                objPart.Update()
            Next
            For Each objList As Object In New Object() {HeaderRemarks, HeaderCustomsProcedureCodes, CargoTransportEquipments, Transports, Parties, Licences, SupportingDocRefs, Invoices, Items}
                objList.Save(strJobNumber, strCRNumber, strUserID)
            Next
        End Sub
    End Class
End Namespace
