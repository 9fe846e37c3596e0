Imports TradEPermit.UC

''' <summary>
''' The permit responses read by saveOutboundMessage from recv.xml: each kind saved whole, the
''' filtered table's rule, and both database types.
''' </summary>
Public Class PermitResponseTests
    ''' <summary>
    ''' Writes recv.xml in the folder: one TradenetResponse per message element given.
    ''' </summary>
    Friend Shared Sub WriteResponses(ByVal strFolder As String, ByVal ParamArray strMessages() As String)
        Dim strContent As String = ""
        For Each strMessage As String In strMessages
            strContent &= "<TradenetResponse xmlns:cbc=""urn:cbc"" xmlns:cac=""urn:cac"" xmlns:ipt=""urn:ipt"" xmlns:inp=""urn:inp"" xmlns:out=""urn:out"" xmlns:tnp=""urn:tnp"" xmlns:coo=""urn:coo"">" &
                "<cbc:RecipientID>R1</cbc:RecipientID><OutboundMessage>" & strMessage & "</OutboundMessage></TradenetResponse>" & vbCrLf
        Next
        IO.File.WriteAllText(strFolder & "recv.xml", strContent)
    End Sub

    ''' <summary>
    ''' A permit message of the kind (prefix, element name, message type) for job 20240305 and
    ''' the sequence, CR1: its header, importer, permit number and, for an update permit, its
    ''' update part (PRG).
    ''' </summary>
    Friend Shared Function PermitMessage(ByVal strPrefix As String, ByVal strElement As String, ByVal strMessageType As String, ByVal intSequence As Integer, ByVal strPermitNumber As String) As String
        Dim strUpdate As String = ""
        If strMessageType.EndsWith("UPT") Then strUpdate = "<cac:Update><cbc:UpdateIndicatorCode>PRG</cbc:UpdateIndicatorCode></cac:Update>"
        Return "<" & strPrefix & ":" & strElement & ">" & strUpdate & "<" & strPrefix & ":Declaration><" & strPrefix & ":Header><cbc:CommonAccessReference>" & strMessageType & "</cbc:CommonAccessReference>" &
            "<cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20240305</cbc:Date><cbc:SequenceNumeric>" & intSequence & "</cbc:SequenceNumeric></cac:UniqueReferenceNumber></" & strPrefix & ":Header>" &
            "<" & strPrefix & ":Party><cac:ImporterParty><cac:PartyName><cbc:Name>IMPORTER</cbc:Name></cac:PartyName></cac:ImporterParty></" & strPrefix & ":Party></" & strPrefix & ":Declaration>" &
            "<cac:Permit><cbc:PermitNumber>" & strPermitNumber & "</cbc:PermitNumber></cac:Permit></" & strPrefix & ":" & strElement & ">"
    End Function

    ''' <summary>
    ''' Stores the job's sent message of the type (status "S"), as the sender leaves it.
    ''' </summary>
    Friend Shared Sub StoreSent(ByVal strJobNumber As String, ByVal strMessageType As String)
        Dim objSent As New TradeNetMessage(strJobNumber, "CR1", "U1", strMessageType, False) With {.MessageStatus = "S"}
        objSent.Update()
    End Sub

    ''' <summary>
    ''' Loads the job's permit of the message type through its model class.
    ''' </summary>
    Private Shared Function loadPermit(ByVal strJobNumber As String, ByVal strMessageType As String) As DeclarationView
        Dim objPermit As Object = Nothing
        Select Case strMessageType
            Case "IPTPMT" : objPermit = New InPaymentPermit(strJobNumber, "CR1", "U1")
            Case "INPPMT" : objPermit = New InNonPaymentPermit(strJobNumber, "CR1", "U1")
            Case "OUTPMT" : objPermit = New OutwardPermit(strJobNumber, "CR1", "U1")
            Case "TNPPMT" : objPermit = New TranshipmentMovementPermit(strJobNumber, "CR1", "U1")
            Case "IPTUPT" : objPermit = New InPaymentUpdatePermit(strJobNumber, "CR1", "U1")
            Case "INPUPT" : objPermit = New InNonPaymentUpdatePermit(strJobNumber, "CR1", "U1")
            Case "OUTUPT" : objPermit = New OutwardUpdatePermit(strJobNumber, "CR1", "U1")
            Case "TNPUPT" : objPermit = New TranshipmentMovementUpdatePermit(strJobNumber, "CR1", "U1")
        End Select
        objPermit.LoadRecord(strJobNumber, "CR1", "U1")
        Return objPermit
    End Function

    ''' <summary>
    ''' Each permit kind is saved whole by its reader: the declaration under its message type
    ''' with the importer, the permit number, an update permit's update part, and the sent
    ''' message marked received ("R") and returned. (IPTPMT: DeclarationTests.)
    ''' </summary>
    <Theory>
    <InlineData("inp", "InNonPaymentPermit", "INPPMT")>
    <InlineData("out", "OutwardPermit", "OUTPMT")>
    <InlineData("tnp", "TranshipmentMovementPermit", "TNPPMT")>
    <InlineData("ipt", "InPaymentUpdatePermit", "IPTUPT")>
    <InlineData("inp", "InNonPaymentUpdatePermit", "INPUPT")>
    <InlineData("out", "OutwardUpdatePermit", "OUTUPT")>
    <InlineData("tnp", "TranshipmentMovementUpdatePermit", "TNPUPT")>
    Public Sub PermitResponseSavedWhole(ByVal strPrefix As String, ByVal strElement As String, ByVal strMessageType As String)
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", strMessageType)
        WriteResponses(strFolder, PermitMessage(strPrefix, strElement, strMessageType, 1, "PN1"))
        Dim objMessages As TradeNetMessages = CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Assert.Equal(1, objMessages.Count)
        Assert.Equal("R", objMessages(0).MessageStatus)
        Dim objPermit As Object = loadPermit("202403050001", strMessageType)
        Assert.Equal("PN1", objPermit.HeaderPermitNumber)
        Assert.Equal("IMPORTER", objPermit.HeaderImporterName)
        Assert.Equal("R", objPermit.TradeNetMessageStatus)
        If strMessageType.EndsWith("UPT") Then
            Dim objUpdate As New Update("202403050001", "CR1", "U1", True)
            Assert.Equal("PRG", objUpdate.UpdateIndicatorCode)
        End If
    End Sub
End Class
