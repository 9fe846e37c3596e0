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
    ''' the sequence, CR1: its header, importer, any more declaration parts, permit number and,
    ''' for an update permit, its update part (PRG).
    ''' </summary>
    Friend Shared Function PermitMessage(ByVal strPrefix As String, ByVal strElement As String, ByVal strMessageType As String, ByVal intSequence As Integer, ByVal strPermitNumber As String, Optional ByVal strMore As String = "") As String
        Dim strUpdate As String = ""
        If strMessageType.EndsWith("UPT") Then strUpdate = "<cac:Update><cbc:UpdateIndicatorCode>PRG</cbc:UpdateIndicatorCode></cac:Update>"
        Return "<" & strPrefix & ":" & strElement & ">" & strUpdate & "<" & strPrefix & ":Declaration><" & strPrefix & ":Header><cbc:CommonAccessReference>" & strMessageType & "</cbc:CommonAccessReference>" &
            "<cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20240305</cbc:Date><cbc:SequenceNumeric>" & intSequence & "</cbc:SequenceNumeric></cac:UniqueReferenceNumber></" & strPrefix & ":Header>" &
            "<" & strPrefix & ":Party><cac:ImporterParty><cac:PartyName><cbc:Name>IMPORTER</cbc:Name></cac:PartyName></cac:ImporterParty></" & strPrefix & ":Party>" & strMore & "</" & strPrefix & ":Declaration>" &
            "<cac:Permit><cbc:PermitNumber>" & strPermitNumber & "</cbc:PermitNumber></cac:Permit></" & strPrefix & ":" & strElement & ">"
    End Function

    ''' <summary>
    ''' A CASC product with one additional identification and the end-use line after it, as
    ''' ItemXML writes them.
    ''' </summary>
    Friend Const CASCProductElement As String = "<cac:CASCProduct><cbc:CASCProductCode>CP9</cbc:CASCProductCode><cbc:CASCProductQuantity unitCode=""KGM"">5</cbc:CASCProductQuantity>" &
        "<cac:AdditionalCASCIdentification><cbc:CASCCodeOne>K1</cbc:CASCCodeOne><cbc:CASCCodeTwo>K2</cbc:CASCCodeTwo><cbc:CASCCodeThree>K3</cbc:CASCCodeThree></cac:AdditionalCASCIdentification>" &
        "<cac:EndUseDescription><cbc:EndUseLine>FOR RESEARCH USE</cbc:EndUseLine></cac:EndUseDescription></cac:CASCProduct>"

    ''' <summary>
    ''' An item quantity, the end of the item and a summary total, each without a unit.
    ''' </summary>
    Friend Shared Function UnitlessElements(ByVal strPrefix As String) As String
        Return "<cac:ItemQuantity><cbc:HarmonizedSystemQuantity>3</cbc:HarmonizedSystemQuantity></cac:ItemQuantity></" & strPrefix & ":Item>" &
            "<" & strPrefix & ":Summary><cbc:TotalOuterPack>4</cbc:TotalOuterPack></" & strPrefix & ":Summary>"
    End Function

    ''' <summary>A cargo whose one transport equipment has a seal block with seal ID S1 and more.</summary>
    Friend Shared Function SealedCargo(ByVal strPrefix As String) As String
        Return "<" & strPrefix & ":Cargo><cac:TransportEquipment><cbc:EquipmentID>E1</cbc:EquipmentID><cac:TransportEquipmentSeal><cbc:SealID>S1</cbc:SealID>" &
            "<cbc:SealIssuerTypeCode>AA</cbc:SealIssuerTypeCode></cac:TransportEquipmentSeal></cac:TransportEquipment></" & strPrefix & ":Cargo>"
    End Function

    ''' <summary>A party of the element name with two name lines, EXPORT CO and PTE LTD.</summary>
    Friend Shared Function TwoNameParty(ByVal strParty As String) As String
        Return "<cac:" & strParty & "><cac:PartyDetail><cac:PartyName><cbc:Name>EXPORT CO</cbc:Name><cbc:Name>PTE LTD</cbc:Name></cac:PartyName></cac:PartyDetail></cac:" & strParty & ">"
    End Function

    ''' <summary>A shipping marks block that holds two marks.</summary>
    Friend Const MarksElement As String = "<cac:ShippingMarksInformation><cbc:ShippingMarks>M1</cbc:ShippingMarks><cbc:ShippingMarks>M2</cbc:ShippingMarks></cac:ShippingMarksInformation>"

    ''' <summary>An update's refund: a reason code and the two reasons after it, as UpdateXML writes them.</summary>
    Friend Const RefundElement As String = "<cac:Refund><cbc:ReasonCode>RC1</cbc:ReasonCode><cbc:Reason>WHY ONE</cbc:Reason><cbc:Reason>WHY TWO</cbc:Reason></cac:Refund>"

    ''' <summary>
    ''' The job's stored additional CASC identifications: three codes and end-use line, one
    ''' entry each.
    ''' </summary>
    Friend Shared Function StoredCASCAdditionals(ByVal strJobNumber As String) As String
        Dim strRows As String = ""
        For Each rowEntry As DataRow In DataAccess.Query("SELECT * FROM ttec_ted_item_casc_product_additional WHERE Job_Number = @Job_Number", "Job_Number", strJobNumber).Rows
            strRows &= rowEntry("CASC_Code_One").ToString() & " " & rowEntry("CASC_Code_Two").ToString() & " " & rowEntry("CASC_Code_Three").ToString() & " " & rowEntry("End_Use_Description_1").ToString() & "|"
        Next
        Return strRows
    End Function

    ''' <summary>The job's stored shipping marks: each one's item, sequence and text, ended by "|".</summary>
    Friend Shared Function StoredMarks(ByVal strJobNumber As String) As String
        Dim strRows As String = ""
        For Each rowMarks As DataRow In DataAccess.Query("SELECT * FROM ttec_ted_item_marks_and_numbers WHERE Job_Number = @Job_Number ORDER BY Sequence_Number", "Job_Number", strJobNumber).Rows
            strRows &= rowMarks("Item_Number").ToString() & " " & rowMarks("Sequence_Number").ToString() & " " & rowMarks("Marks_And_Numbers").ToString() & "|"
        Next
        Return strRows
    End Function

    ''' <summary>
    ''' The stored parties of the type: each one's names, those of a person or else those of a
    ''' company, joined by spaces and ended by "|".
    ''' </summary>
    Friend Shared Function StoredParties(ByVal strType As String) As String
        Dim strRows As String = ""
        For Each rowParty As DataRow In DataAccess.Query("SELECT * FROM ttec_ted_party WHERE Type = @Type", "Type", strType).Rows
            strRows &= (rowParty("Name_1").ToString() & " " & rowParty("Party_Name_1").ToString() & " " & rowParty("Party_Name_2").ToString()).Trim() & "|"
        Next
        Return strRows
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
    ''' message marked received ("R") and returned, the seal ID of a seal block that holds more, a
    ''' declarant without a telephone, an exporter's (an ipt claimant's) two name lines, an item's
    ''' CASC product with its one additional identification and end-use line, each mark of a
    ''' shipping marks block, and a quantity and a total without a unit. (IPTPMT:
    ''' DeclarationTests, InPaymentPermitItemRead.)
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
        WriteResponses(strFolder, PermitMessage(strPrefix, strElement, strMessageType, 1, "PN1", SealedCargo(strPrefix) & "<" & strPrefix & ":Item>" & CASCProductElement & MarksElement & UnitlessElements(strPrefix)).
            Replace("<cac:ImporterParty>", "<cac:DeclarantParty><cac:PersonInformation><cbc:Name>DEE</cbc:Name></cac:PersonInformation></cac:DeclarantParty>" &
            TwoNameParty(If(strPrefix = "ipt", "ClaimantParty", "ExporterParty")) & "<cac:ImporterParty>"))
        Dim objMessages As TradeNetMessages = CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Assert.Equal(1, objMessages.Count)
        Assert.Equal("R", objMessages(0).MessageStatus)
        Dim objPermit As Object = loadPermit("202403050001", strMessageType)
        Assert.Equal("PN1", objPermit.HeaderPermitNumber)
        Assert.Equal("IMPORTER", objPermit.HeaderImporterName)
        Assert.Equal("R", objPermit.TradeNetMessageStatus)
        Assert.Equal("K1 K2 K3 FOR RESEARCH USE|", StoredCASCAdditionals("202403050001"))
        Assert.Equal("1 1 M1|1 2 M2|", StoredMarks("202403050001"))
        Assert.Equal("DEE|", StoredParties("DT"))
        Assert.Equal("EXPORT CO PTE LTD|", StoredParties(If(strPrefix = "ipt", "CC", "EX")))
        Assert.Equal("S1", DataAccess.Query("SELECT Transport_Equipment_Seal_ID FROM ttec_ted_cargo_transport_equipment").Rows(0)(0).ToString())
        If strMessageType.EndsWith("UPT") Then
            Dim objUpdate As New Update("202403050001", "CR1", "U1", True)
            Assert.Equal("PRG", objUpdate.UpdateIndicatorCode)
        End If
    End Sub

    ''' <summary>
    ''' A certificate of origin approval is saved by its reader: the declaration under COODCI
    ''' with its exporter's two name lines, a declarant without a telephone, an agent's second
    ''' name line and each outward transport, a total without a unit, the certificate number in
    ''' its permit row, the message received.
    ''' </summary>
    <Fact>
    Public Sub CertificateOfOriginApprovalResponseSaved()
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", "COODCI")
        WriteResponses(strFolder, "<coo:CertificateOfOriginApproval><coo:OriginalApplication><coo:Header><cbc:CommonAccessReference>COODCI</cbc:CommonAccessReference>" &
            "<cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20240305</cbc:Date><cbc:SequenceNumeric>1</cbc:SequenceNumeric></cac:UniqueReferenceNumber></coo:Header>" &
            "<coo:Transport><cac:OutwardTransport><cbc:DischargePort>P1</cbc:DischargePort></cac:OutwardTransport><cac:OutwardTransport><cbc:DischargePort>P2</cbc:DischargePort></cac:OutwardTransport></coo:Transport>" &
            "<coo:Party><cac:DeclarantParty><cac:PersonInformation><cbc:Name>DEE</cbc:Name></cac:PersonInformation></cac:DeclarantParty>" &
            "<cac:DeclaringAgentParty><cac:PartyName><cbc:Name>AGENT</cbc:Name><cbc:Name>AND CO</cbc:Name></cac:PartyName></cac:DeclaringAgentParty>" &
            TwoNameParty("ExporterParty") & "</coo:Party>" &
            "<coo:Summary><cbc:TotalOuterPack>4</cbc:TotalOuterPack></coo:Summary></coo:OriginalApplication>" &
            "<coo:Approval><cbc:CertificateNumber>C123</cbc:CertificateNumber></coo:Approval></coo:CertificateOfOriginApproval>")
        Assert.Equal(1, CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder).Count)

        Dim objApproval As New CertificateOfOriginApproval("202403050001", "CR1", "U1", "COO", "COODCI")
        objApproval.LoadRecord("202403050001", "CR1", "U1", "COODCI")
        Assert.Equal("C123", objApproval.HeaderPermitNumber)
        Assert.Equal("EXPORT CO|EXPORT CO PTE LTD|", objApproval.HeaderExporterName & "|" & StoredParties("EX"))
        Assert.Equal("DEE|AGENT AND CO|", StoredParties("DT") & StoredParties("AE"))
        Dim strPorts As String = ""
        For Each rowTransport As DataRow In DataAccess.Query("SELECT Discharge_Port FROM ttec_ted_transport").Rows
            strPorts &= rowTransport("Discharge_Port").ToString() & "|"
        Next
        Assert.Equal("P1|P2|", strPorts)
        Assert.Equal("R", New TradeNetMessage("202403050001", "CR1", "U1", "COODCI", True).MessageStatus)
    End Sub

    ''' <summary>
    ''' Only the permit the filtered table keeps for a job (the highest permit number) is saved;
    ''' the job's other permit response is skipped, whichever comes first.
    ''' </summary>
    <Fact>
    Public Sub PermitNotInFilteredTableSkipped()
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", "IPTPMT")
        WriteResponses(strFolder, PermitMessage("ipt", "InPaymentPermit", "IPTPMT", 1, "PN2"), PermitMessage("ipt", "InPaymentPermit", "IPTPMT", 1, "PN1"))

        Assert.Equal(1, CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder).Count)
        Assert.Equal("PN2", loadPermit("202403050001", "IPTPMT").HeaderPermitNumber)
    End Sub

    ''' <summary>
    ''' A permit received for a declaration resubmitted after a reply keeps the declaration's
    ''' submission date.
    ''' </summary>
    <Fact>
    Public Sub PermitKeepsTheSubmissionDate()
        Dim strFolder As String = TestDatabase.Create()
        Dim objReply As New TradeNetMessage("202403050001", "CR1", "U1", "STATUS", False) With {.MessageStatus = "R"}
        objReply.Update()
        Dim objSent As New TradeNetMessage("202403050001", "CR1", "U1", "IPTDEC", False) With {.MessageStatus = "S", .DateSubmitted = New Date(2024, 3, 4, 10, 0, 0)}
        objSent.Update()
        WriteResponses(strFolder, PermitMessage("ipt", "InPaymentPermit", "IPTPMT", 1, "PN1"))
        CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Assert.Equal(New Date(2024, 3, 4, 10, 0, 0), New TradeNetMessage("202403050001", "CR1", "U1", "IPTPMT", True).DateSubmitted)
    End Sub

    ''' <summary>An inward payment update permit keeps each of its header remarks, in order.</summary>
    <Fact>
    Public Sub InPaymentUpdatePermitKeepsEachRemark()
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", "IPTUPT")
        WriteResponses(strFolder, PermitMessage("ipt", "InPaymentUpdatePermit", "IPTUPT", 1, "PN1").Replace("</ipt:Header>", "<cac:Remarks><cbc:FreeText>REMARK ONE</cbc:FreeText><cbc:FreeText>REMARK TWO</cbc:FreeText></cac:Remarks></ipt:Header>"))
        CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Dim objPermit As Object = loadPermit("202403050001", "IPTUPT")
        Assert.Equal("REMARK ONE|REMARK TWO", objPermit.InPayment.HeaderRemarks(0).Remarks & "|" & objPermit.InPayment.HeaderRemarks(1).Remarks)
    End Sub

    ''' <summary>
    ''' An outward update permit keeps the reasons that follow its refund's reason code, and its
    ''' item certificate's description lines (cbc:Line, as ItemXML writes them).
    ''' </summary>
    <Fact>
    Public Sub OutwardUpdatePermitKeepsReasonsAndCertificateLines()
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", "OUTUPT")
        WriteResponses(strFolder, PermitMessage("out", "OutwardUpdatePermit", "OUTUPT", 1, "PN1", "<out:Item><cac:ItemCertificate><cac:ItemCertificateDescription><cbc:Line>LINE ONE</cbc:Line><cbc:Line>LINE TWO</cbc:Line></cac:ItemCertificateDescription></cac:ItemCertificate></out:Item>").
            Replace("</cbc:UpdateIndicatorCode>", "</cbc:UpdateIndicatorCode>" & RefundElement))
        CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Dim objPermit As Object = loadPermit("202403050001", "OUTUPT")
        Dim objRefund As Refund = objPermit.UpdateOutward.Refund
        Assert.Equal("RC1|WHY ONE|WHY TWO", objRefund.ReasonCode & "|" & objRefund.Reason1 & "|" & objRefund.Reason2)
        Dim objDescription As ItemCertificateDescription = objPermit.Outward.Items(0).ItemCertificate.ItemDescriptions(0)
        Assert.Equal("LINE ONE|LINE TWO", objDescription.Description1 & "|" & objDescription.Description2)
    End Sub

    ''' <summary>
    ''' An inward payment permit's item keeps its tariff's preferential code, spelled as the ipt
    ''' messages spell it (InPaymentXML writes it so), each mark of a shipping marks block, a
    ''' quantity and a total without a unit, a claimant's two name lines, and the seal ID of a seal
    ''' block that holds more.
    ''' </summary>
    <Fact>
    Public Sub InPaymentPermitItemRead()
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", "IPTPMT")
        WriteResponses(strFolder, PermitMessage("ipt", "InPaymentPermit", "IPTPMT", 1, "PN1", SealedCargo("ipt") & "<ipt:Item><cbc:ItemHarmonizedSystemCode>84713000</cbc:ItemHarmonizedSystemCode><cac:Tariff><cbc:PreferentialCode>PC1</cbc:PreferentialCode></cac:Tariff>" & MarksElement & UnitlessElements("ipt")).
            Replace("<cac:ImporterParty>", TwoNameParty("ClaimantParty") & "<cac:ImporterParty>"))
        CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Dim objPermit As New InPaymentPermit("202403050001", "CR1", "U1")
        objPermit.LoadRecord("202403050001", "CR1", "U1")
        Assert.Equal("84713000", objPermit.InPayment.Items(0).HSCode)
        Assert.Equal("PC1", objPermit.InPayment.Items(0).PreferentialCode)
        Assert.Equal("1 1 M1|1 2 M2|", StoredMarks("202403050001"))
        Assert.Equal("3 4", objPermit.InPayment.Items(0).ItemQuantity & " " & objPermit.InPayment.Summary.TotalOuterPackValue)
        Assert.Equal("EXPORT CO PTE LTD|", StoredParties("CC"))
        Assert.Equal("S1", objPermit.InPayment.CargoTransportEquipments(0).TransportEquipmentSealID)
    End Sub

    ''' <summary>
    ''' A permit clears the job's query status reply (STATUS of type CQR or AQR) from the in-tray
    ''' and leaves a status of any other type.
    ''' </summary>
    <Fact>
    Public Sub PermitClearsQueryStatus()
        For Each strStatus As String() In New String()() {New String() {"CQR", ""}, New String() {"OTH", "OTH"}}
            Dim strFolder As String = TestDatabase.Create()
            StoreSent("202403050001", "INPPMT")
            Dim objStatus As New RejectionMessage("202403050001", "CR1", "U1")
            objStatus.StatusHeader.StatusType = strStatus(0)
            objStatus.Update()
            WriteResponses(strFolder, PermitMessage("inp", "InNonPaymentPermit", "INPPMT", 1, "PN1"))
            CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

            objStatus = New RejectionMessage("202403050001", "CR1", "U1")
            objStatus.LoadRecord("202403050001", "CR1", "U1")
            Assert.Equal(strStatus(1), objStatus.StatusHeader.StatusType)
        Next
    End Sub

    ''' <summary>
    ''' Text outside the responses and an element of no known kind in an OutboundMessage are
    ''' passed over; the permit beside them is saved.
    ''' </summary>
    <Fact>
    Public Sub StrayTextAndUnknownElementIgnored()
        Dim strFolder As String = TestDatabase.Create()
        StoreSent("202403050001", "OUTPMT")
        WriteResponses(strFolder, "<cac:Unknown>X</cac:Unknown>" & PermitMessage("out", "OutwardPermit", "OUTPMT", 1, "PN1"))
        IO.File.WriteAllText(strFolder & "recv.xml", "stray" & IO.File.ReadAllText(strFolder & "recv.xml") & "stray")

        Assert.Equal(1, CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder).Count)
        Assert.Equal("PN1", loadPermit("202403050001", "OUTPMT").HeaderPermitNumber)
    End Sub

    ''' <summary>
    ''' The permit is saved under the user of the job's sent message (GetActualUserID, a query
    ''' of its own per database type), and under the caller's user when the job has none.
    ''' </summary>
    <Theory>
    <InlineData("SQLite")>
    <InlineData("SQLEXPRESS")>
    Public Sub PermitSavedUnderSenderOrCaller(ByVal strDatabaseType As String)
        Dim strFolder As String = TestDatabase.Create(strDatabaseType)
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            Dim objSent As New TradeNetMessage("202403050001", "CR1", "U9", "TNPPMT", False) With {.MessageStatus = "S"}
            objSent.Update()
            WriteResponses(strFolder, PermitMessage("tnp", "TranshipmentMovementPermit", "TNPPMT", 1, "PN1"), PermitMessage("tnp", "TranshipmentMovementPermit", "TNPPMT", 2, "PN2"))
            Assert.Equal(2, CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder).Count)

            Dim objPermit As New TranshipmentMovementPermit("202403050001", "CR1", "U9")
            objPermit.LoadRecord("202403050001", "CR1", "U9")
            Assert.Equal("PN1", objPermit.HeaderPermitNumber)
            Assert.Equal("R", objPermit.TradeNetMessageStatus)
            Assert.Equal("PN2", loadPermit("202403050002", "TNPPMT").HeaderPermitNumber)
        End Using
    End Sub

    ''' <summary>
    ''' Both filters give one row per job, job number first: the job's highest permit number
    ''' (a certificate number for a certificate approval); a permit with no number gives none.
    ''' </summary>
    <Fact>
    Public Sub FiltersKeepHighestPermitOfEachJob()
        Dim lstResponses As New List(Of String)
        For Each strMessage As String In New String() {PermitMessage("inp", "InNonPaymentPermit", "INPPMT", 1, "PN1"), PermitMessage("inp", "InNonPaymentUpdatePermit", "INPUPT", 1, "PN2"),
                PermitMessage("out", "OutwardPermit", "OUTPMT", 3, ""), "<coo:CertificateOfOriginApproval><coo:OriginalApplication><coo:Header><cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20240305</cbc:Date>" &
                "<cbc:SequenceNumeric>2</cbc:SequenceNumeric></cac:UniqueReferenceNumber></coo:Header></coo:OriginalApplication><coo:Approval><cbc:CertificateNumber>C1</cbc:CertificateNumber></coo:Approval></coo:CertificateOfOriginApproval>"}
            lstResponses.Add("<TradenetResponse xmlns:cbc=""urn:cbc"" xmlns:cac=""urn:cac"" xmlns:inp=""urn:inp"" xmlns:out=""urn:out"" xmlns:coo=""urn:coo""><OutboundMessage>" & strMessage & "</OutboundMessage></TradenetResponse>")
        Next
        For intFilter As Integer = 0 To 1
            Dim dtMsgTypes As New DataTable
            For Each strColumn As String In New String() {"Job_Number", "CR_Number", "Permit_Number", "Message_Type"}
                dtMsgTypes.Columns.Add(strColumn, GetType(String))
            Next
            If intFilter = 0 Then
                dtMsgTypes = CreateXML.NewTradeNetResponseXML.CheckAndFilterOutboundMessage(dtMsgTypes, lstResponses)
            Else
                dtMsgTypes = CreateXML.NewTradeNetResponseXML.CheckAndFilterOutboundMessageOrg(dtMsgTypes, lstResponses)
            End If
            Assert.Equal(2, dtMsgTypes.Rows.Count)
            Assert.Equal(New Object() {"202403050002", "CR1", "C1", ""}, dtMsgTypes.Rows(0).ItemArray)
            Assert.Equal(New Object() {"202403050001", "CR1", "PN2", "INPUPT"}, dtMsgTypes.Rows(1).ItemArray)
        Next
    End Sub
End Class
