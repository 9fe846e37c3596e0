Imports System.Xml.Linq
Imports TradEPermit.UC

''' <summary>
''' The jobs as the program calls them: the declaration file of a batch, the archive of the
''' received messages and the report data files, on records stored in a fresh database.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' Stores a declaration of the job under the message type (with an update part of the
    ''' indicator code when one is given) and its TradeNet message, made at the minute given.
    ''' </summary>
    Private Shared Sub storeMessage(ByVal objDeclaration As Declaration, ByVal strIndicator As String, ByVal intMinute As Integer)
        DeclarationTests.store(objDeclaration, "", "")
        If strIndicator <> "" Then
            Dim objUpdate As New Update(objDeclaration.Header.JobNumber, "CR1", "U1", False) With {.UpdateIndicatorCode = strIndicator}
            objUpdate.Update()
        End If
        Dim objMessage As New TradeNetMessage(objDeclaration.Header.JobNumber, "CR1", "U1", objDeclaration.Header.MessageType, False)
        objMessage.DateCreated = New Date(2024, 3, 5, 10, intMinute, 0)
        objMessage.Update()
    End Sub

    ''' <summary>
    ''' The declaration file of a batch: send.xml in the folder (replacing the last one), counting
    ''' the batch, one InboundMessage per message in the order made, each written by its kind's
    ''' writer, the updates routed on their indicator codes (CNL, FRF, PRS, other).
    ''' </summary>
    <Fact>
    Public Sub DeclarationFileWritesEachMessageOfTheBatch()
        Dim strFolder As String = TestDatabase.Create()
        storeMessage(New InPayment("J1", "CR1", "U1", "IPTDEC"), "", 1)
        storeMessage(New InNonPayment("J2", "CR1", "U1", "INPDEC"), "", 2)
        storeMessage(New Outward("J3", "CR1", "U1", "OUTDEC"), "", 3)
        storeMessage(New TranshipmentMovement("J4", "CR1", "U1", "TNPDEC"), "", 4)
        storeMessage(New CertificateOfOrigin("J5", "CR1", "U1", "COODEC"), "", 5)
        storeMessage(New InPayment("J6", "CR1", "U1", "IPTUPD"), "FRF", 6)
        storeMessage(New InPayment("J7", "CR1", "U1", "IPTUPD"), "PRS", 7)
        storeMessage(New InNonPayment("J8", "CR1", "U1", "INPUPD"), "CNL", 8)
        storeMessage(New Outward("J9", "CR1", "U1", "OUTUPD"), "AMD", 9)
        storeMessage(New TranshipmentMovement("JA", "CR1", "U1", "TNPUPD"), "CNL", 10)

        IO.File.WriteAllText(strFolder & "send.xml", "the last batch, not XML")
        CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetDeclaration("1", "S1", "R1", 0, New TradeNetMessages("CR1", "U1", True), strFolder.TrimEnd("/"c), "C1")
        Dim xeRoot As XElement = XElement.Load(strFolder & "send.xml")
        Assert.Equal("10", PartWriterTests.Texts(xeRoot, "TotalNumberOfDeclaration")(0))
        Dim lstKinds As New List(Of String)
        For Each xeMessage As XElement In xeRoot.Elements(xeRoot.Name.Namespace + "InboundMessage")
            Dim strKind As String = xeMessage.Elements().First().Name.LocalName & "|" & String.Join(",", PartWriterTests.Texts(xeMessage, "UpdateIndicatorCode")) & "|"
            For Each strPart As String In New String() {"Cancellation", "RefundOnly", "Declaration"}
                If PartWriterTests.Texts(xeMessage, strPart).Length > 0 Then strKind = strKind & strPart
            Next
            lstKinds.Add(strKind & "|" & PartWriterTests.Texts(xeMessage, "ItemHarmonizedSystemCode").Length)
        Next
        Assert.Equal(New String() {"InPayment|||1", "InNonPayment|||1", "Outward|||1", "TranshipmentMovement|||1", "CertificateOfOrigin|||1", "InPaymentUpdate|FRF|RefundOnly|1",
            "InPaymentUpdate|PRS|RefundOnly|1", "InNonPaymentUpdate|CNL|Cancellation|0", "OutwardUpdate|AMD|Declaration|1", "TranshipmentMovementUpdate|CNL|Cancellation|0"}, lstKinds.ToArray())
    End Sub

    ''' <summary>Stores a received TradeNet message of the job, made at the minute given.</summary>
    Private Shared Sub storeReceived(ByVal strJobNumber As String, ByVal strMessageType As String, ByVal strDocumentStatus As String, ByVal intMinute As Integer)
        Dim objMessage As New TradeNetMessage(strJobNumber, "CR1", "U1", strMessageType, False)
        objMessage.DocumentStatus = strDocumentStatus
        objMessage.DateCreated = New Date(2024, 3, 5, 10, intMinute, 0)
        objMessage.DateReceived = New Date(2024, 3, 5, 11, intMinute, 0)
        objMessage.Update()
    End Sub

    ''' <summary>
    ''' The archive of the received messages: one file per message, named after its job, in a
    ''' folder made when missing, each in the response form of its kind (the STATUS replies by
    ''' document status, any other status an empty OutboundMessage; the inward payment update
    ''' permits routed on CNL, PRS and any other code); the progress bar stepped once per message.
    ''' </summary>
    <Fact>
    Public Sub ArchiveWritesOneFilePerReceivedMessage()
        Dim strFolder As String = TestDatabase.Create()
        Dim objDeclarations As Declaration() = {New InPayment("A1", "CR1", "U1", "IPTPMT"), New InNonPayment("A2", "CR1", "U1", "INPPMT"), New Outward("A3", "CR1", "U1", "OUTPMT"),
            New TranshipmentMovement("A4", "CR1", "U1", "TNPPMT"), New CertificateOfOrigin("A5", "CR1", "U1", "COODCI"), New InPayment("A6", "CR1", "U1", "IPTUPT"),
            New InPayment("A7", "CR1", "U1", "IPTUPT"), New InPayment("A8", "CR1", "U1", "IPTUPT"), New InNonPayment("A9", "CR1", "U1", "INPUPT"),
            New Outward("AA", "CR1", "U1", "OUTUPT"), New TranshipmentMovement("AB", "CR1", "U1", "TNPUPT")}
        Dim strIndicators As String() = {"", "", "", "", "", "CNL", "PRS", "AMD", "AMD", "AMD", "AMD"}
        For intIndex As Integer = 0 To objDeclarations.Length - 1
            DeclarationTests.store(objDeclarations(intIndex), "", "")
            Dim strJobNumber As String = objDeclarations(intIndex).Header.JobNumber
            Dim objPermit As New Permit(strJobNumber, "CR1", "U1") With {.PermitNumber = "P" & strJobNumber, .CertificateNumber = "C" & strJobNumber}
            objPermit.Update()
            Dim objUpdate As New Update(strJobNumber, "CR1", "U1", False) With {.UpdateIndicatorCode = strIndicators(intIndex)}
            objUpdate.Update()
            storeReceived(strJobNumber, objDeclarations(intIndex).Header.MessageType, "", intIndex)
        Next
        Dim objError As New ErrorMessage("E1", "CR1", "U1")
        objError.StatusMessage.Add(New StatusMessage With {.SequenceNumber = 1, .ErrorID = "E01"})
        objError.StatusMessage(0).StatusMessageDetails.Add(New StatusMessageDetail("E1", "CR1", "U1", 0, False) With {.ErrorID = 1, .SequenceNumber = 1, .ErrorTrace = "T1"})
        objError.Update()
        storeReceived("E1", "ERRORM", "", 20)
        Dim objApproval As New ApprovalMessage("S1", "CR1", "U1")
        objApproval.StatusHeader.PermitNumber = "PS1"
        objApproval.Update()
        storeReceived("S1", "STATUS", "A", 21)
        Dim objRejection As New RejectionMessage("S2", "CR1", "U1")
        objRejection.StatusHeader.PermitNumber = "PS2"
        objRejection.Update()
        storeReceived("S2", "STATUS", "R", 22)
        storeReceived("S3", "STATUS", "X", 23)
        Dim objFee As New FeeMessage("F1", "CR1", "U1")
        objFee.Permit.PermitNumber = "PF1"
        objFee.Update()
        storeReceived("F1", "FEEMSG", "", 24)

        Dim objBatch As New TradeNetMessages("CR1", "U1", True)
        Dim objProgressBar As New Windows.Forms.ToolStripProgressBar With {.Maximum = objBatch.Count, .Step = 1}
        CreateXML.NewTradeNetArchieveXML.WriteNewTradeNetArchieve("1", "S1", "R1", 99, objBatch, strFolder & "archive", "C1", objProgressBar)
        Assert.Equal(16, objProgressBar.Value)
        Dim lstFiles As New List(Of String)
        For Each objMessage As TradeNetMessage In objBatch
            Dim xeRoot As XElement = XElement.Load(strFolder & "archive/" & objMessage.JobNumber & ".xml")
            Dim xeBody As XElement = xeRoot.Element(xeRoot.Name.Namespace + "OutboundMessage").Elements().FirstOrDefault()
            Dim strFile As String = objMessage.JobNumber & "|" & PartWriterTests.Texts(xeRoot, "TotalNumberOfDeclaration")(0)
            If xeBody IsNot Nothing Then
                strFile = strFile & "|" & xeBody.Name.LocalName & "|" & String.Join(",", PartWriterTests.Texts(xeBody, "PermitNumber").Concat(PartWriterTests.Texts(xeBody, "CertificateNumber")).Concat(PartWriterTests.Texts(xeBody, "ErrorCode"))) & "|" & PartWriterTests.Texts(xeBody, "ItemHarmonizedSystemCode").Length
            End If
            lstFiles.Add(strFile)
        Next
        Assert.Equal(New String() {"A1|99|InPaymentPermit|PA1,CA1|1", "A2|99|InNonPaymentPermit|PA2,CA2|1", "A3|99|OutwardPermit|PA3,CA3|1", "A4|99|TranshipmentMovementPermit|PA4,CA4|1",
            "A5|99|CertificateOfOriginApproval|CA5|1", "A6|99|InPaymentUpdate||0", "A7|99|InPaymentUpdatePermit|PA7,CA7|1", "A8|99|InPaymentUpdatePermit|PA8,CA8|1",
            "A9|99|InNonPaymentUpdatePermit|PA9,CA9|1", "AA|99|OutwardUpdatePermit|PAA,CAA|1", "AB|99|TranshipmentUpdatePermit|PAB,CAB|1", "E1|99|ErrorMessage|E01|0",
            "S1|99|ApprovalMessage|PS1|0", "S2|99|RejectionMessage|PS2|0", "S3|99", "F1|99|FeeMessage|PF1|0"}, lstFiles.ToArray())
    End Sub

    ''' <summary>The section names of the message element of a report data file, in order.</summary>
    Private Shared Function sections(ByVal strFile As String) As String
        Dim lstNames As New List(Of String)
        For Each xeSection As XElement In XElement.Load(strFile).Elements().First().Elements()
            lstNames.Add(xeSection.Name.LocalName)
        Next
        Return String.Join(" ", lstNames)
    End Function

    ''' <summary>
    ''' The declaration report data files of a stored declaration, its permit and update loaded
    ''' back, in the database directory under their names ("Default" the usual one), each with its
    ''' sections in the stated order; the header's declaration type described from the lookup file
    ''' in the program's folder, a company stored with one name line written with the other two
    ''' empty, the cancellation overload adding the update codes.
    ''' </summary>
    <Fact>
    Public Sub DeclarationReportDataFiles()
        Dim strFolder As String = TestDatabase.Create()
        DataAccess.Execute("INSERT INTO ttec_party (Company_CR_Number, Company_Name_1) VALUES (@CR, @Name1)", "CR", "CR1", "Name1", "ONE LINE")
        Dim objStored As New InPayment("J1", "CR1", "U1", "IPTDEC")
        DeclarationTests.store(objStored, "", "")
        objStored.Header.DeclarationType = "GST"
        objStored.Update()
        Dim objStoredPermit As New Permit("J1", "CR1", "U1") With {.PermitNumber = "P1"}
        objStoredPermit.Update()
        Dim objStoredUpdate As New Update("J1", "CR1", "U1", False) With {.UpdateIndicatorCode = "PRG"}
        objStoredUpdate.Amendment.NumberOfAmendedFields = 2
        objStoredUpdate.Update()
        Dim objD As New InPayment("J1", "CR1", "U1", "IPTDEC")
        objD.LoadRecord("J1", "CR1", "U1", "IPTDEC")
        Dim objPermit As New Permit("J1", "CR1", "U1")
        objPermit.LoadRecord()
        Dim objUpdate As New Update("J1", "CR1", "U1", True)

        CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetDeclarationReport(objD.Header, objD.HeaderRemarks, objD.HeaderCustomsProcedureCodes, objD.Certificate, objD.Cargo, objD.CargoTransportEquipments,
            objD.Transports, objD.Parties, objD.Licences, objD.SupportingDocRefs, objD.Invoices, objD.Items, objD.Summary, objPermit, "Default")
        Dim strDeclaration As String = "Header HeaderRemarks Certificate Cargo TransportEquipment Transport Party Licences SupportingDocumentReference Invoice Item Summary Permit CAApprovalConditions REApprovalConditions SCApprovalConditions"
        Assert.Equal(strDeclaration & " Cancellation", sections(strFolder & "Data.xml"))
        Dim xeRoot As XElement = XElement.Load(strFolder & "Data.xml")
        Assert.Equal("GST payment|84713000|P1", PartWriterTests.Texts(xeRoot, "DeclarationType")(0) & "|" & PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0) & "|" & PartWriterTests.Texts(xeRoot, "PermitNumber")(0))
        Assert.Equal("ONE LINE||", PartWriterTests.Texts(xeRoot, "DeclaringCompanyName1")(0) & "|" & PartWriterTests.Texts(xeRoot, "DeclaringCompanyName2")(0) & "|" & PartWriterTests.Texts(xeRoot, "DeclaringCompanyName3")(0))
        CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetDeclarationReport(objD.Header, objD.HeaderRemarks, objD.HeaderCustomsProcedureCodes, objD.Certificate, objD.Cargo, objD.CargoTransportEquipments,
            objD.Transports, objD.Parties, objD.Licences, objD.SupportingDocRefs, objD.Invoices, objD.Items, objD.Summary, objPermit, "CNL", "P1", "P2")
        xeRoot = XElement.Load(strFolder & "Data.xml")
        Assert.Equal("CNL|Cancellation", PartWriterTests.Texts(xeRoot, "UpdateConditionCode")(0) & "|" & PartWriterTests.Texts(xeRoot, "UpdateCondition")(0))

        CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetDeclarationUpdateReport(objD.Header, objD.HeaderRemarks, objD.HeaderCustomsProcedureCodes, objD.Certificate, objD.Cargo, objD.CargoTransportEquipments,
            objD.Transports, objD.Parties, objD.Licences, objD.SupportingDocRefs, objD.Invoices, objD.Items, objD.Summary, objPermit, objUpdate.Amendment, "Default")
        Assert.Equal(strDeclaration & " Amendment Cancellation", sections(strFolder & "AmendmentData.xml"))
        Assert.Equal("2", PartWriterTests.Texts(XElement.Load(strFolder & "AmendmentData.xml"), "NumberOfAmended")(0))
        CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetRefundReport(objD.Header, objUpdate, objD.Parties, objD.Summary, objPermit, "Default")
        Assert.Equal("Header HeaderRemarks RefundInformation Party Summary Permit CAApprovalConditions REApprovalConditions SCApprovalConditions", sections(strFolder & "RefundData.xml"))
        CreateXML.NewTradeNetDeclarationXML.WriteCertificateOfOriginReport(objD.Header, objD.HeaderRemarks, objD.HeaderCustomsProcedureCodes, objD.Certificate, objD.Cargo, objD.CargoTransportEquipments,
            objD.Transports, objD.Parties, objD.Licences, objD.SupportingDocRefs, objD.Invoices, objD.Items, objD.Summary, objPermit)
        Assert.Equal("Header HeaderRemarks Certificate Transport Party Item Permit CAApprovalConditions REApprovalConditions SCApprovalConditions", sections(strFolder & "CertificateOfOriginData.xml"))
        CreateXML.NewTradeNetDeclarationXML.WriteMessageStatusReport(objD.Header, objD.HeaderRemarks, objD.Certificate, objD.Cargo, objD.CargoTransportEquipments,
            objD.Transports, objD.Parties, objD.Licences, objD.SupportingDocRefs, objD.Invoices, objD.Items, objD.Summary, objPermit, "Status.xml")
        Assert.Equal("", sections(strFolder & "Status.xml"))
    End Sub
End Class
