Imports System.Xml.Linq
Imports TradEPermit.UC

''' <summary>
''' The part writers, each on a part stored in a fresh database, loaded back and written.
''' </summary>
Public Class PartWriterTests
    ''' <summary>
    ''' The job, CR and user keys that each database test saves its parts under and loads them back
    ''' with.
    ''' </summary>
    Private Const JOB As String = "J1"
    Private Const CR As String = "CR1"
    Private Const USR As String = "U1"

    ''' <summary>
    ''' Parses a fragment inside a root declaring the prefixes the writers use.
    ''' </summary>
    Friend Shared Function Parse(ByVal strFragment As String) As XElement
        ' Each prefix is bound to "urn:" plus itself, so cac:Remarks parses into namespace
        ' urn:cac. groupSizes and the namespace check in HeaderRules depend on this. A prefix left
        ' undeclared would make XElement.Parse throw on the fragment.
        Dim strPrefixes As String = ""
        For Each strPrefix As String In New String() {"cbc", "cac", "ipt", "inp", "out", "tnp", "coo"}
            strPrefixes = strPrefixes & " xmlns:" & strPrefix & "=""urn:" & strPrefix & """"
        Next
        ' A writer may return several top-level elements, so the fragment is wrapped in one Root
        ' to form a single well-formed document.
        Return XElement.Parse("<Root" & strPrefixes & ">" & strFragment & "</Root>")
    End Function

    ''' <summary>The text of the elements of a local name, in document order.</summary>
    Friend Shared Function Texts(ByVal xeRoot As XElement, ByVal strName As String) As String()
        Dim lstTexts As New List(Of String)
        ' Matching is by local name alone, over every descendant, so a name found under different
        ' prefixes is collected together. A parent's Value also includes the text of its children.
        For Each xeItem As XElement In xeRoot.Descendants()
            If xeItem.Name.LocalName = strName Then lstTexts.Add(xeItem.Value)
        Next
        Return lstTexts.ToArray()
    End Function

    <Fact>
    Public Sub HeaderWritesStoredHeader()
        ' Each test starts on a fresh database, so rows saved by one test never reach another.
        TestDatabase.Create()
        Dim objHeader As New Header With {.JobNumber = JOB, .CRNumber = CR, .UserID = USR, .MessageType = "OUTDEC", .MessageReference = "REF1", .DeclarationType = "DRT"}
        objHeader.Update()
        Dim objRemarks As New HeaderRemarksS
        objRemarks.Add(New HeaderRemarks With {.SequenceNumber = 1, .Remarks = "First"})
        objRemarks.Save(JOB, CR, USR)
        Dim objCodes As New HeaderCustomsProcedureCodes
        objCodes.Add(New HeaderCustomsProcedureCode With {.SequenceNumber = 1, .AdditionalProcedureCode = "1234", .CustomsProcedureCode = "C1"})
        objCodes(0).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode With {.AdditionalSequenceNumber = 1, .ProcessingCodeOne = "P1"})
        objCodes.Save(JOB, CR, USR)

        ' The header is read back from the database instead of reusing objHeader, so the writer
        ' sees only what Update stored.
        Dim objLoaded As New Header(JOB, CR, USR, False) With {.MessageType = "OUTDEC"}
        Assert.True(objLoaded.LoadRecord())
        objRemarks.LoadRecord(JOB, CR, USR)
        objCodes.LoadRecord(JOB, CR, USR)
        ' The last argument picks the prefix, and so the namespace, of the header element.
        Dim xeRoot As XElement = Parse(CreateXML.HeaderXML.WriteHeader(objLoaded, objRemarks, objCodes, "out"))

        Assert.Equal("REF1", Texts(xeRoot, "MessageReference")(0))
        Assert.Equal(New String() {"First"}, Texts(xeRoot, "FreeText"))
        ' Message type reference, declaration type reference, then the additional code.
        Assert.Equal(New String() {"C311234"}, Texts(xeRoot, "CustomsProcedureCode"))
        ' The processing code is nested under the procedure code, so this checks that the child
        ' list was saved and reloaded along with its parent.
        Assert.Equal(New String() {"P1"}, Texts(xeRoot, "ProcessingCodeOne"))
    End Sub

    <Fact>
    Public Sub HeaderRules()
        Dim objHeader As New Header With {.MessageType = "IPTDEC", .UCRSequence = "7", .MessageReference = "a&b<c>d""e'f"}
        Dim objRemarks As New HeaderRemarksS
        For intIndex As Integer = 1 To 7
            objRemarks.Add(New HeaderRemarks With {.Remarks = "R" & intIndex})
        Next
        For Each strCode As String In New String() {"ipt", "inp", "out", "tnp", "coo"}
            Dim xeHeader As XElement = Parse(CreateXML.HeaderXML.WriteHeader01(objHeader, objRemarks, strCode)).Elements().First()
            Assert.Equal("urn:" & strCode, xeHeader.Name.NamespaceName)
        Next
        ' Only the lower-case prefixes are accepted. Upper-case "IPT" must raise an exception, and
        ' any exception type passes.
        Assert.ThrowsAny(Of Exception)(Function() CreateXML.HeaderXML.WriteHeader01(objHeader, objRemarks, "IPT"))

        Dim xeRoot As XElement = Parse(CreateXML.HeaderXML.WriteHeader01(objHeader, objRemarks, "ipt"))
        Assert.Equal("0007", Texts(xeRoot, "SequenceNumeric")(0))
        Assert.Equal("a&b<c>d""e'f", Texts(xeRoot, "MessageReference")(0))
        Assert.Equal(New Integer() {5, 2}, groupSizes(xeRoot, "Remarks"))

        ' Blank remarks take no slot, and twenty remarks close their fourth group once, in both
        ' writers, as remarks or as a certificate's lines.
        TestDatabase.Create()
        Dim objBlanks As New HeaderRemarksS
        ' Two of the six are blank, so four lines remain. They fit in one group, and the expected
        ' size is {4}.
        For Each strRemark As String In New String() {"", "R2", "R3", "R4", "", "R6"}
            objBlanks.Add(New HeaderRemarks With {.Remarks = strRemark})
        Next
        ' Adding R8 to R20 to the first seven gives twenty remarks. The expected {5, 5, 5, 5}
        ' shows that the fourth full group is closed once and no empty fifth group follows.
        For intIndex As Integer = 8 To 20
            objRemarks.Add(New HeaderRemarks With {.Remarks = "R" & intIndex})
        Next
        ' Each pair is a message type and the cac element its remarks are grouped under. COODEC
        ' moves them into CertificateAdditionalInformation.
        For Each strGroup As String() In New String()() {New String() {"IPTDEC", "Remarks"}, New String() {"COODEC", "CertificateAdditionalInformation"}}
            objHeader.MessageType = strGroup(0)
            Assert.Equal(New Integer() {4}, groupSizes(Parse(CreateXML.HeaderXML.WriteHeader01(objHeader, objBlanks, "ipt")), strGroup(1)))
            ' WriteHeader must group remarks the same way WriteHeader01 does. The empty
            ' procedure-code list keeps that part from adding anything to the check.
            Assert.Equal(New Integer() {4}, groupSizes(Parse(CreateXML.HeaderXML.WriteHeader(objHeader, objBlanks, New HeaderCustomsProcedureCodes, "ipt")), strGroup(1)))
            Assert.Equal(New Integer() {5, 5, 5, 5}, groupSizes(Parse(CreateXML.HeaderXML.WriteHeader01(objHeader, objRemarks, "ipt")), strGroup(1)))
            Assert.Equal(New Integer() {5, 5, 5, 5}, groupSizes(Parse(CreateXML.HeaderXML.WriteHeader(objHeader, objRemarks, New HeaderCustomsProcedureCodes, "ipt")), strGroup(1)))
        Next
    End Sub

    ''' <summary>The number of elements in each group of the local name, in document order.</summary>
    Private Shared Function groupSizes(ByVal xeRoot As XElement, ByVal strName As String) As Integer()
        Dim lstGroups As New List(Of Integer)
        ' Only elements in urn:cac are counted. Elements().Count() counts direct children, which
        ' are the lines of one group.
        For Each xeGroup As XElement In xeRoot.Descendants(XName.Get(strName, "urn:cac"))
            lstGroups.Add(xeGroup.Elements().Count())
        Next
        Return lstGroups.ToArray()
    End Function

    <Fact>
    Public Sub CargoWritesStoredCargo()
        TestDatabase.Create()
        Dim objCargo As New Cargo With {.JobNumber = JOB, .CRNumber = CR, .UserID = USR, .CargoPackingType = "9", .ReleaseLocationCode = "RL1", .RemovalStartDate = New Date(2024, 3, 5)}
        objCargo.Update()
        Dim objEquipments As New CargoTransportEquipments
        objEquipments.Add(New CargoTransportEquipment With {.SequenceNumber = 1, .EquipmentID = "CONT1"})
        objEquipments.Save(JOB, CR, USR)

        Dim objLoaded As New Cargo
        ' LoadRecord is expected to return True when a row exists for the three keys.
        Assert.True(objLoaded.LoadRecord(JOB, CR, USR))
        objEquipments.LoadRecord(JOB, CR, USR)
        Dim xeRoot As XElement = Parse(CreateXML.CargoXML.WriteCargo(objLoaded, objEquipments, "tnp"))

        Assert.Equal("9", Texts(xeRoot, "CargoPackingType")(0))
        Assert.Equal("CONT1", Texts(xeRoot, "EquipmentID")(0))
        Assert.Equal("20240305", Texts(xeRoot, "RemovalStartDate")(0))
    End Sub

    <Fact>
    Public Sub PartyWritesStoredParties()
        TestDatabase.Create()
        Dim objParties As New Parties
        ' Type "DT" is saved with the party, and the ICNumber is expected in the written
        ' CodeValue.
        objParties.Add(New Party With {.Type = "DT", .Name1 = "Dee Clarant", .ICNumber = "S1234567A"})
        objParties.Save(JOB, CR, USR)

        objParties.LoadRecord(JOB, CR, USR)
        Dim objHeader As New Header With {.JobNumber = JOB, .CRNumber = CR, .UserID = USR}
        Dim xeRoot As XElement = Parse(CreateXML.PartyXML.WriteParty(objParties, objHeader, "ipt"))

        Assert.Equal("Dee Clarant", Texts(xeRoot, "Name")(0))
        Assert.Equal("S1234567A", Texts(xeRoot, "CodeValue")(0))
    End Sub

    <Fact>
    Public Sub LicenceAndDocumentsWriteStoredLists()
        TestDatabase.Create()
        Dim objLicences As New Licences
        objLicences.Add(New Licence With {.SequenceNumber = 2, .IDNumber = "L2"})
        objLicences.Add(New Licence With {.SequenceNumber = 1, .IDNumber = "L1"})
        objLicences.Save(JOB, CR, USR)
        Dim objDocuments As New SupportingDocRefs
        ' FileName is expected in the element spelled "Filename", compared by local name.
        objDocuments.Add(New SupportingDocRef With {.SequenceNumber = 1, .DocumentID = "D1", .FileName = "a.pdf"})
        objDocuments.Save(JOB, CR, USR)

        objLicences.LoadRecord(JOB, CR, USR)
        objDocuments.LoadRecord(JOB, CR, USR)
        Assert.Equal(New String() {"L1", "L2"}, Texts(Parse(CreateXML.LicenceXML.WriteLicence(objLicences, "out")), "ReferenceID"))
        Dim xeRoot As XElement = Parse(CreateXML.SupportingDocumentReferenceXML.WriteSupportingDocumentReference(objDocuments))
        Assert.Equal("D1", Texts(xeRoot, "DocumentID")(0))
        Assert.Equal("a.pdf", Texts(xeRoot, "Filename")(0))
    End Sub

    <Fact>
    Public Sub SummaryWritesStoredSummary()
        TestDatabase.Create()
        Dim objSummary As New Summary With {.JobNumber = JOB, .CRNumber = CR, .UserID = USR, .NumberOfItems = 2, .TotalCIFFOBAmount = 1234.5}
        objSummary.Update()

        Dim objLoaded As New Summary
        objLoaded.LoadRecord(JOB, CR, USR)
        Dim xeRoot As XElement = Parse(CreateXML.SummaryXML.WriteSummary(objLoaded, "ipt"))

        Assert.Equal("2", Texts(xeRoot, "NumberOfItems")(0))
        ' The expected text is formatted with the current culture, the same way the writer's
        ' output is compared, so the test does not depend on the machine's decimal separator.
        Assert.Equal((1234.5).ToString("0.00"), Texts(xeRoot, "TotalCIFFOBValue")(0))
    End Sub
End Class
