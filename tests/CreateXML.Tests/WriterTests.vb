Imports System.Xml
Imports TradEPermit.UC

''' <summary>
''' The transport, invoice and item writers, on parts saved to and loaded from a test database.
''' </summary>
Public Class WriterTests
    ''' <summary>
    ''' Parses a fragment inside a root that declares the prefixes.
    ''' </summary>
    Private Shared Function parse(ByVal strFragment As String) As XmlDocument
        Dim objDocument As New XmlDocument
        ' Builds one namespace declaration per prefix the writers emit, each mapped to "urn:" plus
        ' the prefix. For example, "cbc" adds xmlns:cbc="urn:cbc". Without these declarations
        ' LoadXml would reject the prefixed element names.
        Dim strPrefixes As String = ""
        For Each strPrefix As String In New String() {"cbc", "cac", "ipt", "inp", "out", "tnp", "coo"}
            strPrefixes = strPrefixes & " xmlns:" & strPrefix & "=""urn:" & strPrefix & """"
        Next
        ' The synthetic Root lets several concatenated top-level fragments, such as a writer's
        ' output followed by its report, parse as one document.
        objDocument.LoadXml("<Root" & strPrefixes & ">" & strFragment & "</Root>")
        Return objDocument
    End Function

    ''' <summary>
    ''' The text at a path of element names under the root, or Nothing.
    ''' </summary>
    Private Shared Function text(ByVal objDocument As XmlDocument, ByVal strPath As String) As String
        Dim objManager As New XmlNamespaceManager(objDocument.NameTable)
        ' The URIs must match those declared in parse exactly, prefix for prefix, or no prefixed
        ' step in a path would find its element.
        For Each strPrefix As String In New String() {"cbc", "cac", "ipt", "inp", "out", "tnp", "coo"}
            objManager.AddNamespace(strPrefix, "urn:" & strPrefix)
        Next
        ' Paths are evaluated from Root, and only the first match is used. A step with no prefix,
        ' such as Transport, matches only elements in no namespace.
        Dim objNode As XmlNode = objDocument.DocumentElement.SelectSingleNode(strPath, objManager)
        ' An absent element gives Nothing, while an element that is present but empty gives "".
        ' The assertions rely on that difference.
        If objNode Is Nothing Then Return Nothing
        Return objNode.InnerText
    End Function

    <Fact>
    Public Sub TransportsRoundTripAndEmptyDirection()
        ' Each test creates the test database first, before anything is saved.
        TestDatabase.Create()
        Dim objTransports As New Transports
        objTransports.Add(New Transport With {.JobNumber = "J1", .CRNumber = "CR1", .UserID = "U1", .Direction = "IN", .TransportModeCode = "1", .VesselName = "SEA & SKY", .ArrivalDate = New Date(2024, 3, 5), .LoadingPort = "MYPKG"})
        objTransports.Save("J1", "CR1", "U1")
        ' Loading into a fresh collection makes the writers work on what came back from the
        ' database, not on the objects built above.
        Dim objLoaded As New Transports
        objLoaded.LoadRecord("J1", "CR1", "U1")

        ' Here the prefix is passed in upper case, while the header and footer below use inp. The
        ' assertions only reach the cac and cbc elements inside the inward fragment.
        Dim strInward As String = TransportXML.WriteInTransport(objLoaded, "INP")
        ' No outward transport: empty, so the callers leave the section out when both are empty.
        Assert.Equal("", TransportXML.WriteOutTransport(objLoaded, "inp"))
        ' A certificate of origin has no inward transport.
        Assert.Equal("", TransportXML.WriteInTransport(objLoaded, "coo"))
        ' Header, body and footer concatenate into a single Transport element. The same prefix is
        ' given to both halves so that they close each other.
        Dim objDocument As XmlDocument = parse(TransportXML.WriteTransportHeader("inp") & strInward & TransportXML.WriteTransportFooter("inp"))
        Assert.Equal("1", text(objDocument, "inp:Transport/cac:InwardTransport/cac:TransportMeans/cac:TransportMode/cbc:ModeCode"))
        ' LoadXml would fail on a bare ampersand, so a successful parse that reads back "SEA &
        ' SKY" shows the writer escaped it.
        Assert.Equal("SEA & SKY", text(objDocument, "inp:Transport/cac:InwardTransport/cac:TransportMeans/cac:TransportMode/cbc:TransportIdentifier"))
        ' The date comes out as year, month and day digits: 5 March 2024 gives "20240305".
        Assert.Equal("20240305", text(objDocument, "inp:Transport/cac:InwardTransport/cbc:ArrivalDate"))
        Assert.Equal("MYPKG", text(objDocument, "inp:Transport/cac:InwardTransport/cbc:LoadingPort"))

        ' The outward transport is only added in memory, not saved, so the writers read the
        ' collection as it stands.
        objLoaded.Add(New Transport With {.Direction = "OU", .DischargePort = "USNYC", .TowingVesselID = "T9", .VesselLocationCode = "L1"})
        objDocument = parse(TransportXML.WriteOutTransport(objLoaded, "out") & TransportXML.WriteTransportReport(objLoaded))
        Assert.Equal("USNYC", text(objDocument, "cac:OutwardTransport/cbc:DischargePort"))
        Assert.Equal("T9", text(objDocument, "cac:OutwardTransport/cac:AdditionalVesselInformation/cac:TowingVessel/cbc:VesselID"))
        ' Only inp carries the vessel location.
        Assert.Null(text(objDocument, "cac:OutwardTransport/cac:TransportMeans/cac:VesselLocation"))
        ' The report's Transport element has no prefix and carries the inward loading port, even
        ' though it sits next to the outward fragment.
        Assert.Equal("MYPKG", text(objDocument, "Transport/cac:InwardTransport/cbc:LoadingPort"))
        ' The departure date was never set. The report still writes the element, and it holds ""
        ' rather than being missing.
        Assert.Equal("", text(objDocument, "Transport/cac:OutwardTransport/cbc:DepartureDate"))
    End Sub

    <Fact>
    Public Sub InvoicesRoundTrip()
        TestDatabase.Create()
        Dim objInvoices As New Invoices
        ' The angle brackets in the invoice number check escaping. A parse that succeeds and
        ' returns them unchanged proves they were escaped.
        objInvoices.Add(New Invoice With {.JobNumber = "J1", .CRNumber = "CR1", .UserID = "U1", .SequenceNumber = 1, .InvoiceNumber = "INV<1>", .InvoiceDate = New Date(2024, 1, 2),
                                          .SupplierManufacturerName1 = "ACME", .TotalInvoiceAmount = 1234.5, .TotalInvoiceCurrencyCode = "USD", .FreightChargePercent = 2})
        objInvoices.Save("J1", "CR1", "U1")
        Dim objLoaded As New Invoices
        objLoaded.LoadRecord("J1", "CR1", "U1")

        Dim objDocument As XmlDocument = parse(InvoiceXML.WriteInvoice(objLoaded, "ipt"))
        Assert.Equal("INV<1>", text(objDocument, "cac:Invoice/cbc:InvoiceNumber"))
        Assert.Equal("20240102", text(objDocument, "cac:Invoice/cbc:InvoiceDate"))
        Assert.Equal("ACME", text(objDocument, "cac:Invoice/cac:SupplierManufacturerParty/cbc:Name"))
        ' Comparing as a Double accepts any decimal formatting of 1234.5.
        Assert.Equal(1234.5, Convert.ToDouble(text(objDocument, "cac:Invoice/cac:TotalInvoiceValue/cbc:Amount")))
        ' The local-name test bypasses the namespace manager and takes the first Amount element in
        ' document order.
        Assert.Equal("USD", objDocument.DocumentElement.SelectSingleNode("//*[local-name()='Amount']").Attributes("currencyID").Value)
        Assert.Equal("2", text(objDocument, "cac:Invoice/cac:FreightCharge/cbc:ChargePercent"))
        ' The report is parsed separately, and it names the supplier field
        ' SupplierManufacturerName1 instead of nesting a party element.
        Assert.Equal("ACME", text(parse(InvoiceXML.WriteInvoiceReport(objLoaded)), "cac:Invoice/cbc:SupplierManufacturerName1"))
    End Sub

    <Fact>
    Public Sub ItemsRoundTripWithPartsAndFreePort()
        TestDatabase.Create()
        Dim objItems As New Items
        ' The duty rate amount of 10 is expected back as "10.00", with two decimal places.
        Dim objItem As New Item With {.JobNumber = "J1", .CRNumber = "CR1", .UserID = "U1", .SequenceNumber = 1, .HSCode = "84713000", .ItemQuantity = 2, .ItemUOM = "NMB", .CustomsDutyRateAmount = 10}
        ' Fifty "a" characters followed by "b" check that the description parts are joined with no
        ' separator, giving 51 characters in GoodsDescription.
        objItem.ItemDescriptions.Add(New ItemDescription With {.SequenceNumber = 1, .DescriptionType = "GDS", .Description1 = New String("a"c, 50), .Description2 = "b"})
        Dim objProduct As New ItemCASCProduct With {.SequenceNumber = 1, .CASCProductCode = "C1"}
        objProduct.ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional With {.AdditionalSequenceNumber = 1, .CASCCodeOne = "X1"})
        objItem.ItemCASCProducts.Add(objProduct)
        objItem.ItemMarksAndNumbers.Add(New ItemMarksAndNumbers With {.SequenceNumber = 1, .MarksAndNumbers = "M1"})
        objItem.ItemCertificate.OriginCriterion1 = "PE"
        objItem.ItemCertificate.ItemDescriptions.Add(New ItemCertificateDescription With {.SequenceNumber = 1, .DescriptionType = "CDS", .Description1 = "L1"})
        objItems.Add(objItem)
        objItems.Save("J1", "CR1", "U1")
        Dim objLoaded As New Items
        objLoaded.LoadRecord("J1", "CR1", "U1")

        ' The item fragment and its report are parsed together. Their roots differ, out:Item and
        ' cac:Item, so the paths below never collide.
        Dim objDocument As XmlDocument = parse(ItemXML.WriteItem(objLoaded, "out", "", "") & ItemXML.WriteItemReport(objLoaded))
        Assert.Equal("84713000", text(objDocument, "out:Item/cbc:ItemHarmonizedSystemCode"))
        Assert.Equal(New String("a"c, 50) & "b", text(objDocument, "out:Item/cbc:GoodsDescription"))
        Assert.Equal("2", text(objDocument, "out:Item/cac:ItemQuantity/cbc:HarmonizedSystemQuantity"))
        Assert.Equal("X1", text(objDocument, "out:Item/cac:CASCProduct/cac:AdditionalCASCIdentification/cbc:CASCCodeOne"))
        Assert.Equal("M1", text(objDocument, "out:Item/cac:ShippingMarksInformation/cbc:ShippingMarks"))
        Assert.Equal("L1", text(objDocument, "out:Item/cac:ItemCertificate/cac:ItemCertificateDescription/cbc:Line"))
        Assert.Equal("PE", text(objDocument, "out:Item/cac:ItemCertificate/cbc:OriginCriterion"))
        Assert.Equal("10.00", text(objDocument, "out:Item/cac:Tariff/cac:CustomsDuty/cbc:DutyAmount"))
        ' In the report, the marks sit directly under the item as ShippingMarks, without the
        ' ShippingMarksInformation wrapper.
        Assert.Equal("M1", text(objDocument, "cac:Item/cbc:ShippingMarks"))
    End Sub
End Class
