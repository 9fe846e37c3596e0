Imports System.Xml.Linq
Imports TradEPermit.UC

''' <summary>
''' The declarations and their updates: stored through their save calls, loaded by LoadRecord,
''' written by their writers; and the writers' party and release location rules.
''' </summary>
Public Class DeclarationTests
    ''' <summary>
    ''' Fills a declaration of job J1 (importer, inward transport, invoice, one item with GST,
    ''' summary), with the release location given, and saves it.
    ''' </summary>
    Friend Shared Sub store(ByVal objDeclaration As Declaration, ByVal strReleaseCategory As String, ByVal strReleaseCode As String)
        ' The declaration's parts are all filled before Update is called at the end, so every
        ' value set here is in place when it is saved. The tests that reload J1 read these same
        ' values back: REF1, SEA STAR, OBL1, HBL1, INV1, MAKER and 84713000.
        objDeclaration.Header.DeclarationType = "BKT"
        objDeclaration.Header.MessageReference = "REF1"
        ' The ampersand in the importer's name means each writer's output can only get through
        ' PartWriterTests.Parse if it is escaped as XML. The loaded object must still give the
        ' name back unchanged.
        objDeclaration.Parties.Add(New Party With {.Type = "IM", .PartyName1 = "IMPORTER & CO"})
        ' Direction "IN" makes this the inward transport. The Outward test adds a second transport
        ' with "OU", and the non-payment update test turns this one into "OU".
        objDeclaration.Transports.Add(New Transport With {.Direction = "IN", .TransportModeCode = "1", .VesselName = "SEA STAR", .MAWBOUCROBLNumber = "OBL1"})
        objDeclaration.Invoices.Add(New Invoice With {.SequenceNumber = 1, .InvoiceNumber = "INV1", .SupplierManufacturerName1 = "MAKER"})
        ' The HS code 84713000 is the value nearly every writer test looks for under
        ' ItemHarmonizedSystemCode.
        objDeclaration.Items.Add(New Item With {.SequenceNumber = 1, .HSCode = "84713000", .GoodsServicesTaxPercent = 7, .GoodsServicesTaxAmount = 7, .InHAWBHUCRHBLNumber = "HBL1"})
        ' The release location comes from the caller, but every call in this class passes two
        ' empty strings.
        objDeclaration.Cargo.ReleaseLocationCategory = strReleaseCategory
        objDeclaration.Cargo.ReleaseLocationCode = strReleaseCode
        ' NumberOfItems matches the single item added above, and the InPayment test expects it
        ' written as "1".
        objDeclaration.Summary.NumberOfItems = 1
        objDeclaration.Update()
    End Sub

    <Fact>
    Public Sub InPaymentStoredLoadedAndWritten()
        ' Every test works on the same job, CR number and user (J1, CR1, U1), so each one calls
        ' TestDatabase.Create before it stores anything.
        TestDatabase.Create()
        store(New InPayment("J1", "CR1", "U1", "IPTDEC"), "", "")
        ' The declaration is saved through one instance and read through a new one, so the asserts
        ' see only what went through the database, not fields left on the stored object.
        Dim objInPayment As New InPayment("J1", "CR1", "U1", "IPTDEC")
        objInPayment.LoadRecord("J1", "CR1", "U1", "IPTDEC")

        ' The Header properties flatten the parts: the importer name comes from the IM party, the
        ' vessel and OBL from the transport, HBL from the item and the supplier from the invoice.
        Assert.Equal("J1", objInPayment.HeaderJobNumber)
        Assert.Equal("IPTDEC", objInPayment.HeaderMessageType)
        Assert.Equal("IMPORTER & CO", objInPayment.HeaderImporterName)
        Assert.Equal("SEA STAR", objInPayment.HeaderInVesselName)
        Assert.Equal("OBL1", objInPayment.HeaderInMAWBOUCROBLNumber)
        Assert.Equal("HBL1", objInPayment.HeaderInHAWBHUCRHBLNumber)
        Assert.Equal("MAKER", objInPayment.HeaderSupplierManufacturerName)
        ' The writer's text is parsed and searched by element name. Texts returns an array of the
        ' matching texts, so (0) takes the first match and .Length counts them.
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.InPaymentXML.WriteInPayment(objInPayment))
        Assert.Equal("REF1", PartWriterTests.Texts(xeRoot, "MessageReference")(0))
        ' Exactly one ImporterParty is expected, because store adds a single party of type IM.
        Assert.Equal(1, PartWriterTests.Texts(xeRoot, "ImporterParty").Length)
        Assert.Equal("SEA STAR", PartWriterTests.Texts(xeRoot, "TransportIdentifier")(0))
        Assert.Equal("INV1", PartWriterTests.Texts(xeRoot, "InvoiceNumber")(0))
        Assert.Equal("84713000", PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0))
        Assert.Equal("1", PartWriterTests.Texts(xeRoot, "NumberOfItems")(0))
    End Sub

    <Fact>
    Public Sub InNonPaymentStoredLoadedAndWritten()
        TestDatabase.Create()
        store(New InNonPayment("J1", "CR1", "U1", "INPDEC"), "", "")
        Dim objInNonPayment As New InNonPayment("J1", "CR1", "U1", "INPDEC")
        objInNonPayment.LoadRecord("J1", "CR1", "U1", "INPDEC")

        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.InNonPaymentXML.WriteInNonPayment(objInNonPayment))
        ' The root's first child element is named after the declaration's kind.
        Assert.Equal("InNonPayment", xeRoot.Elements().First().Name.LocalName)
        Assert.Equal("BKT", PartWriterTests.Texts(xeRoot, "DeclarationType")(0))
        Assert.Equal(1, PartWriterTests.Texts(xeRoot, "ImporterParty").Length)
        Assert.Equal("84713000", PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0))
    End Sub

    <Fact>
    Public Sub TranshipmentMovementStoredLoadedAndWritten()
        TestDatabase.Create()
        store(New TranshipmentMovement("J1", "CR1", "U1", "TNPDEC"), "", "")
        Dim objMovement As New TranshipmentMovement("J1", "CR1", "U1", "TNPDEC")
        objMovement.LoadRecord("J1", "CR1", "U1", "TNPDEC")

        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.TranshipmentMovementXML.WriteTranshipmentMovement(objMovement))
        Assert.Equal("REF1", PartWriterTests.Texts(xeRoot, "MessageReference")(0))
        Assert.Equal("SEA STAR", PartWriterTests.Texts(xeRoot, "TransportIdentifier")(0))
        Assert.Equal("84713000", PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0))
    End Sub

    ''' <summary>
    ''' The party part is written only past 23 characters (an empty Party element is 23).
    ''' </summary>
    <Fact>
    Public Sub PartyWrittenPast23Characters()
        TestDatabase.Create()
        ' J0 is never stored, so this declaration has no party, and its output must contain no
        ' Party element at all.
        Dim objEmpty As New InPayment("J0", "CR1", "U1", "IPTDEC")
        Assert.Empty(PartWriterTests.Texts(PartWriterTests.Parse(CreateXML.InPaymentXML.WriteInPayment(objEmpty)), "Party"))
        store(New InPayment("J1", "CR1", "U1", "IPTDEC"), "", "")
        Dim objInPayment As New InPayment("J1", "CR1", "U1", "IPTDEC")
        objInPayment.LoadRecord("J1", "CR1", "U1", "IPTDEC")
        ' Once J1 is stored with its IM party, exactly one Party element is written.
        Assert.Single(PartWriterTests.Texts(PartWriterTests.Parse(CreateXML.InPaymentXML.WriteInPayment(objInPayment)), "Party"))
    End Sub

    ''' <summary>
    ''' Stores job J1's declaration under the update's message type, its update part (PRG of
    ''' permit P1) and its message (status "S").
    ''' </summary>
    Private Shared Sub storeUpdate(ByVal objDeclaration As Declaration, ByVal strMessageType As String)
        ' storeUpdate creates the database itself, so the tests that use it do not call
        ' TestDatabase.Create.
        TestDatabase.Create()
        store(objDeclaration, "", "")
        ' The update part and the message share the declaration's keys, J1, CR1 and U1. The update
        ' classes' LoadRecord calls below, given those keys, find all three records.
        Dim objUpdate As New Update("J1", "CR1", "U1", False) With {.UpdateIndicatorCode = "PRG", .UpdatePermitNumber = "P1", .TaskID = "T1"}
        objUpdate.Update()
        ' The message type passed in is the same type the declaration was stored under by the
        ' caller.
        Dim objMessage As New TradeNetMessage("J1", "CR1", "U1", strMessageType, False) With {.MessageStatus = "S"}
        objMessage.Update()
    End Sub

    <Fact>
    Public Sub InPaymentUpdateStoredLoadedAndWritten()
        storeUpdate(New InPayment("J1", "CR1", "U1", "IPTUPD"), "IPTUPD")
        Dim objUpdate As New InPaymentUpdate("J1", "CR1", "U1", "IPTUPD", "")
        objUpdate.LoadRecord("J1", "CR1", "U1", "IPTUPD")

        ' These values come from three stored records: PRG and P1 from the update part, S from the
        ' message, and MAKER from the declaration's invoice.
        Assert.Equal("PRG", objUpdate.InPaymentUpdate.UpdateIndicatorCode)
        Assert.Equal("P1", objUpdate.HeaderPermitNumber)
        Assert.Equal("S", objUpdate.TradeNetMessageStatus)
        Assert.Equal("MAKER", objUpdate.InPayment.HeaderSupplierManufacturerName)
        ' The archive writer is checked before the declaration is changed in any way.
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.ArchieveInPaymentUpdateXML.WriteArchieveInPaymentUpdate(objUpdate))
        Assert.Equal("PRG", PartWriterTests.Texts(xeRoot, "UpdateIndicatorCode")(0))
        Assert.Equal("REF1", PartWriterTests.Texts(xeRoot, "MessageReference")(0))
        Assert.Equal("84713000", PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0))
    End Sub

    <Fact>
    Public Sub InNonPaymentUpdateStoredLoadedAndWritten()
        storeUpdate(New InNonPayment("J1", "CR1", "U1", "INPUPD"), "INPUPD")
        Dim objUpdate As New InNonPaymentUpdate("J1", "CR1", "U1", "INPUPD")
        objUpdate.LoadRecord("J1", "CR1", "U1", "INPUPD")

        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.ArchieveInNonPaymentUpdateXML.WriteArchieveInNonPaymentUpdate(objUpdate))
        Assert.Equal("P1", PartWriterTests.Texts(xeRoot, "UpdatePermitNumber")(0))
        Assert.Equal("IMPORTER & CO", objUpdate.HeaderImporterName)
        Assert.Equal("INV1", PartWriterTests.Texts(xeRoot, "InvoiceNumber")(0))
        ' An outward transport alone is written in the amendment as well.
        objUpdate.InNonPayment.Transports(0).Direction = "OU"
        ' The amendment writer runs after the only transport was switched to "OU". Texts returns
        ' every match, so comparing the whole array with one name checks that this transport is
        ' written once and no other identifier appears.
        xeRoot = PartWriterTests.Parse(CreateXML.InNonPaymentUpdateXML.WriteInNonPaymentUpdate(objUpdate))
        Assert.Equal(New String() {"SEA STAR"}, PartWriterTests.Texts(xeRoot, "TransportIdentifier"))
    End Sub

    <Fact>
    Public Sub TranshipmentMovementUpdateStoredLoadedAndWritten()
        storeUpdate(New TranshipmentMovement("J1", "CR1", "U1", "TNPUPD"), "TNPUPD")
        Dim objUpdate As New TranshipmentMovementUpdate("J1", "CR1", "U1", "TNPUPD")
        objUpdate.LoadRecord("J1", "CR1", "U1", "TNPUPD")

        ' TaskID T1 is set only on the update part in storeUpdate, so reading it back shows that
        ' the update part was loaded.
        Assert.Equal("T1", objUpdate.TranshipmentMovementUpdate.TaskID)
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.ArchieveTranshipmentMovementUpdateXML.WriteArchieveTranshipmentMovementUpdate(objUpdate))
        Assert.Equal("PRG", PartWriterTests.Texts(xeRoot, "UpdateIndicatorCode")(0))
        Assert.Equal("BKT", PartWriterTests.Texts(xeRoot, "DeclarationType")(0))
        Assert.Equal("SEA STAR", PartWriterTests.Texts(xeRoot, "TransportIdentifier")(0))
    End Sub

    <Fact>
    Public Sub OutwardStoredLoadedAndWritten()
        TestDatabase.Create()
        ' The certificate product type and the outward transport are set before store runs. The
        ' saved declaration therefore has both store's IN transport and this OU transport.
        Dim objStored As New Outward("J1", "CR1", "U1", "OUTDEC")
        objStored.Certificate.ApplicationProductType = "PT1"
        objStored.Transports.Add(New Transport With {.Direction = "OU", .TransportModeCode = "1", .VesselName = "OUT STAR", .DischargePort = "USNYC"})
        store(objStored, "", "")
        Dim objOutward As New Outward("J1", "CR1", "U1", "OUTDEC")
        objOutward.LoadRecord("J1", "CR1", "U1", "OUTDEC")

        ' HeaderOutVesselName must pick OUT STAR from the OU transport, not SEA STAR from the IN
        ' transport that store adds.
        Assert.Equal("OUT STAR", objOutward.HeaderOutVesselName)
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.OutwardXML.WriteOutward(objOutward))
        Assert.Equal("PT1", PartWriterTests.Texts(xeRoot, "ApplicationProductType")(0))
        Assert.Equal("USNYC", PartWriterTests.Texts(xeRoot, "DischargePort")(0))
        Assert.Equal("84713000", PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0))
    End Sub

    <Fact>
    Public Sub CertificateOfOriginStoredLoadedAndWritten()
        TestDatabase.Create()
        Dim objStored As New CertificateOfOrigin("J1", "CR1", "U1", "COODEC")
        ' The certificate field is set before store, which leaves Certificate untouched and saves
        ' it with the rest.
        objStored.Certificate.GSPDonorCountry = "JP"
        store(objStored, "", "")
        Dim objCertificateOfOrigin As New CertificateOfOrigin("J1", "CR1", "U1", "COODEC")
        objCertificateOfOrigin.LoadRecord("J1", "CR1", "U1", "COODEC")

        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.CertificateOfOriginXML.WriteCertificateOfOrigin(objCertificateOfOrigin))
        Assert.Equal("JP", PartWriterTests.Texts(xeRoot, "GSPDonorCountry")(0))
        Assert.Equal("84713000", PartWriterTests.Texts(xeRoot, "ItemHarmonizedSystemCode")(0))
    End Sub

    ''' <summary>
    ''' A permit saves the approved declaration into the job's rows with its permit (an update
    ''' permit also its update part); loaded back, it gives the reports' Header values.
    ''' </summary>
    <Fact>
    Public Sub PermitsSavedWholeAndLoaded()
        TestDatabase.Create()
        ' A permit is saved through Update_MessageType rather than store, and its party carries
        ' its own job keys.
        Dim objReceived As New InPaymentUpdatePermit("J1", "CR1", "U1")
        objReceived.InPayment.Header.MessageType = "IPTUPT"
        objReceived.InPayment.Parties.Add(New Party With {.JobNumber = "J1", .CRNumber = "CR1", .UserID = "U1", .Type = "IM", .PartyName2 = "LINE 2"})
        objReceived.InPayment.Summary.TotalGoodsServicesTaxAmount = 12.5
        ' The approval date is read back day first, as "05/03/2024", and the GST total of 12.5 as
        ' "12.50".
        objReceived.Permit = New Permit With {.PermitNumber = "PN1", .PermitApprovalDate = New Date(2024, 3, 5)}
        objReceived.UpdateInPayment = New Update("J1", "CR1", "U1", False) With {.UpdateIndicatorCode = "PRS"}
        objReceived.Update_MessageType()

        Dim objPermit As New InPaymentUpdatePermit("J1", "CR1", "U1")
        objPermit.LoadRecord("J1", "CR1", "U1")
        Assert.Equal("PRS", objPermit.UpdateInPayment.UpdateIndicatorCode)
        Assert.Equal("PN1", objPermit.HeaderPermitNumber)
        Assert.Equal("05/03/2024", objPermit.HeaderApprovalDate)
        Assert.Equal("12.50", objPermit.HeaderTotalGST)
        Assert.Equal("LINE 2", objPermit.HeaderImporterPartyName2)
        ' The same rows are loaded again as a plain InPaymentPermit under message type IPTUPT, the
        ' type set on the declaration's header above.
        Dim objInPaymentPermit As New InPaymentPermit("J1", "CR1", "U1", "IPTUPT")
        objInPaymentPermit.LoadRecord("J1", "CR1", "U1", "IPTUPT")
        Assert.Equal("PN1", objInPaymentPermit.Permit.PermitNumber)
        Assert.Equal(1, PartWriterTests.Texts(PartWriterTests.Parse(CreateXML.InPaymentXML.WriteInPayment(objInPaymentPermit.InPayment)), "ImporterParty").Length)
    End Sub

    ''' <summary>
    ''' The approval of a certificate of origin keeps its number in its permit row (its Header),
    ''' where CertificateXML's report finds it.
    ''' </summary>
    <Fact>
    Public Sub CertificateOfOriginApprovalSavedAndReported()
        TestDatabase.Create()
        ' The message type starts empty at construction and is set on the inner declaration's
        ' header before saving.
        Dim objApproval As New CertificateOfOriginApproval("J1", "CR1", "U1", "")
        objApproval.CertificateOfOrigin.Header.MessageType = "COODCI"
        objApproval.Header.CertificateNumber = "C123"
        objApproval.Header.SCApprovalConditions.Add(New PermitApprovalCondition("J1", "CR1", "U1") With {.SequenceNumber = 1, .ConditionCode = "X1"})
        objApproval.Update_MessageType()

        ' Loading uses the five-argument constructor with "COO" and "COODCI".
        Dim objLoaded As New CertificateOfOriginApproval("J1", "CR1", "U1", "COO", "COODCI")
        objLoaded.LoadRecord("J1", "CR1", "U1", "COODCI")
        ' The certificate number C123 is read back as HeaderPermitNumber, and CertificateXML's
        ' report writes it as CertificateNumber.
        Assert.Equal("C123", objLoaded.HeaderPermitNumber)
        Assert.Equal("X1", objLoaded.Header.SCApprovalConditions(0).ConditionCode)
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.CertificateXML.WriteCertificateXMLReport(objLoaded.CertificateOfOrigin.Header))
        Assert.Equal("C123", PartWriterTests.Texts(xeRoot, "CertificateNumber")(0))
    End Sub

    ''' <summary>
    ''' The declaration file routes an update on its indicator code: a cancellation (CNL) sends the
    ''' cancellation part, FRF, PRG and PRS of a payment update the refund-only part, any other
    ''' code the whole declaration.
    ''' </summary>
    <Fact>
    Public Sub UpdatesRouteOnIndicatorCode()
        Dim strFolder As String = TestDatabase.Create()
        ' Each triple is a message type, an indicator code and the part expected in the file. For
        ' example, PRG under IPTUPD gives RefundOnly, but under INPUPD it gives Declaration.
        Dim strRoutes()() As String = {New String() {"IPTUPD", "CNL", "Cancellation"}, New String() {"IPTUPD", "PRG", "RefundOnly"}, New String() {"IPTUPD", "AMD", "Declaration"},
            New String() {"INPUPD", "CNL", "Cancellation"}, New String() {"INPUPD", "PRG", "Declaration"}, New String() {"OUTUPD", "CNL", "Cancellation"},
            New String() {"OUTUPD", "AMD", "Declaration"}, New String() {"TNPUPD", "CNL", "Cancellation"}, New String() {"TNPUPD", "AMD", "Declaration"}}
        For Each strRoute As String() In strRoutes
            ' Each round stores J1 again without creating the database anew, and always as an
            ' InPayment whatever the message type.
            store(New InPayment("J1", "CR1", "U1", strRoute(0)), "", "")
            Dim objUpdate As New Update("J1", "CR1", "U1", False) With {.UpdateIndicatorCode = strRoute(1)}
            objUpdate.Update()
            ' The folder is passed without its trailing slash but read back with it, as strFolder
            ' & "J1.xml". The writer's file must therefore land in that folder under the job
            ' number.
            CreateXML.NewTradeNetDeclarationXML.WriteNewTradeNetDeclarationWithAttachment("1", "S1", "R1", 1, New TradeNetMessage("J1", "CR1", "U1", strRoute(0), False), strFolder.TrimEnd("/"c), "C1")
            Dim xeRoot As XElement = XElement.Load(strFolder & "J1.xml")
            Assert.Equal(strRoute(1), PartWriterTests.Texts(xeRoot, "UpdateIndicatorCode")(0))
            ' Each file carries exactly one InboundMessage, whatever the route.
            Assert.Single(xeRoot.Elements(xeRoot.Name.Namespace + "InboundMessage"))
            For Each strPart As String In New String() {"Cancellation", "RefundOnly", "Declaration"}
                ' For each of the three part names, the part must be present exactly when it is
                ' the expected one, so each route yields one part and never two.
                Assert.Equal(strPart = strRoute(2), PartWriterTests.Texts(xeRoot, strPart).Length > 0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A received inward payment permit is saved whole by its reader: the approved declaration
    ''' into the job's rows (the job is the reference date and sequence), with its item's CASC
    ''' product, and its permit.
    ''' </summary>
    <Fact>
    Public Sub InPaymentPermitResponseSavedWhole()
        Dim strFolder As String = TestDatabase.Create()
        ' The job number is the response's Date followed by its SequenceNumeric padded to four
        ' digits: 20240305 and 1 give "202403050001". The message is stored with status S before
        ' the response arrives.
        Dim objSent As New TradeNetMessage("202403050001", "CR1", "U1", "IPTPMT", False) With {.MessageStatus = "S"}
        objSent.Update()
        IO.File.WriteAllText(strFolder & "recv.xml", "<TradenetResponse xmlns:cbc=""urn:cbc"" xmlns:cac=""urn:cac"" xmlns:ipt=""urn:ipt""><cbc:RecipientID>R1</cbc:RecipientID>" &
            "<OutboundMessage><ipt:InPaymentPermit><ipt:Declaration><ipt:Header><cbc:CommonAccessReference>IPTPMT</cbc:CommonAccessReference>" &
            "<cac:UniqueReferenceNumber><cbc:ID>CR1</cbc:ID><cbc:Date>20240305</cbc:Date><cbc:SequenceNumeric>1</cbc:SequenceNumeric></cac:UniqueReferenceNumber></ipt:Header>" &
            "<ipt:Party><cac:ImporterParty><cac:PartyName><cbc:Name>IMPORTER</cbc:Name></cac:PartyName></cac:ImporterParty></ipt:Party><ipt:Item>" & PermitResponseTests.CASCProductElement & "</ipt:Item></ipt:Declaration>" &
            "<cac:Permit><cbc:PermitNumber>PN1</cbc:PermitNumber></cac:Permit></ipt:InPaymentPermit></OutboundMessage></TradenetResponse>")
        ' The reader is given the user and the folder that holds recv.xml, the only file written
        ' there.
        CreateXML.NewTradeNetResponseXML.saveOutboundMessage("U1", strFolder)

        Dim objPermit As New InPaymentPermit("202403050001", "CR1", "U1", "IPTPMT")
        objPermit.LoadRecord("202403050001", "CR1", "U1", "IPTPMT")
        Assert.Equal("PN1", objPermit.HeaderPermitNumber)
        Assert.Equal("IMPORTER", objPermit.HeaderImporterName)
        ' After the response is saved, the message's status reads "R" instead of the "S" stored
        ' above.
        Assert.Equal("R", objPermit.TradeNetMessageStatus)
        ' The item's CASC additionals are kept as one space-joined text ending in "|".
        Assert.Equal("K1 K2 K3 FOR RESEARCH USE|", PermitResponseTests.StoredCASCAdditionals("202403050001"))
    End Sub
End Class
