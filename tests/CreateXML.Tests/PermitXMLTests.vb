Imports System.Xml.Linq
Imports CalnoRix.Utilities
Imports TradEPermit.UC

''' <summary>
''' PermitXML's three layouts, each written from a permit stored and loaded back.
''' </summary>
Public Class PermitXMLTests
    Private Shared ReadOnly cac As XNamespace = "urn:cac"
    Private Shared ReadOnly cbc As XNamespace = "urn:cbc"
    Private Shared ReadOnly coo As XNamespace = "urn:coo"

    ''' <summary>
    ''' Stores a permit with one CA, SC and RE condition and no end, original or CA dates, and
    ''' returns it loaded from the database.
    ''' </summary>
    Private Shared Function storedPermit() As Permit
        TestDatabase.Create()
        Dim objPermit As New Permit("J1", "C1", "U1")
        objPermit.PermitNumber = "P&1"
        objPermit.PermitApprovalDate = New Date(2024, 3, 4)
        objPermit.PermitValidityStartDate = New Date(2024, 3, 1)
        objPermit.PermitApprovalDateTime = New Date(2024, 3, 4, 5, 6, 7)
        objPermit.CAApprovalConditions.Add(New PermitApprovalCondition With {.SequenceNumber = 1, .AgencyCode = "CA", .ConditionCode = "C1", .ConditionCodeDescription1 = "a<b", .ConditionCodeDescription2 = "second"})
        objPermit.SCApprovalConditions.Add(New PermitApprovalCondition With {.SequenceNumber = 1, .AgencyCode = "XX", .ConditionCode = "S1", .ConditionCodeDescription1 = "sc"})
        objPermit.REApprovalConditions.Add(New PermitApprovalCondition With {.SequenceNumber = 1, .ConditionCode = "R1", .ConditionCodeDescription1 = "re " & String.Join(" ", Enumerable.Repeat("word", 20))})
        objPermit.Update()
        Dim objLoaded As New Permit("J1", "C1", "U1")
        Assert.True(objLoaded.LoadRecord())
        Return objLoaded
    End Function

    ''' <summary>Parses a fragment inside a root that declares its prefixes.</summary>
    Private Shared Function parse(ByVal strXML As String) As XElement
        Return XElement.Parse("<r xmlns:cac=""urn:cac"" xmlns:cbc=""urn:cbc"" xmlns:coo=""urn:coo"">" & strXML & "</r>")
    End Function

    ''' <summary>
    ''' The outgoing layout writes set dates as yyyyMMdd (date-times yyyyMMddHHmm) and unset dates
    ''' as empty elements, seven descriptions per CA condition and the literal agency SC; COODCI
    ''' gives the approval with the SC conditions beside it; a date-time holding MinDate counts as
    ''' set.
    ''' </summary>
    <Fact>
    Public Sub WritePermitWritesUnsetValuesEmpty()
        Dim objPermit As Permit = storedPermit()
        Dim xmlPermit As XElement = parse(PermitXML.WritePermit(objPermit)).Element(cac + "Permit")
        Assert.Equal("P&1", xmlPermit.Element(cbc + "PermitNumber").Value)
        Assert.Null(xmlPermit.Element(cbc + "CertificateNumber"))
        Assert.Equal("20240304", xmlPermit.Element(cbc + "PermitApprovalDate").Value)
        Assert.Equal("20240301", xmlPermit.Element(cac + "PermitValidityPeriod").Element(cbc + "StartDate").Value)
        Assert.Equal("", xmlPermit.Element(cbc + "OriginalApprovalDatetime").Value)
        Assert.Equal("", xmlPermit.Element(cac + "PermitValidityPeriod").Element(cbc + "EndDate").Value)
        Assert.Equal("", xmlPermit.Element(cbc + "CAApprovalDatetime").Value)
        Assert.Equal("202403040506", xmlPermit.Element(cbc + "PermitApprovalDatetime").Value)
        Dim lstCA As List(Of XElement) = xmlPermit.Element(cac + "CAApprovalCondition").Elements(cbc + "ConditionDescription").ToList()
        Assert.Equal(7, lstCA.Count)
        Assert.Equal("a<b", lstCA(0).Value)
        Assert.Equal("SC", xmlPermit.Element(cac + "SCApprovalCondition").Element(cbc + "AgencyCode").Value)

        Dim xmlApproval As XElement = parse(PermitXML.WritePermit(objPermit, "COODCI"))
        Assert.Null(xmlApproval.Element(cac + "Permit"))
        Assert.Equal("", xmlApproval.Element(coo + "Approval").Element(cbc + "CertificateNumber").Value)
        Assert.Equal("20240304", xmlApproval.Element(coo + "Approval").Element(cbc + "CertificateApprovalDate").Value)
        Assert.Equal(4, xmlApproval.Element(cac + "SCApprovalCondition").Elements(cbc + "ConditionCodeDescription").Count())

        objPermit.CAApprovalDateTime = CalnoRixConstant.MinDate
        Assert.NotEqual("", parse(PermitXML.WritePermit(objPermit)).Element(cac + "Permit").Element(cbc + "CAApprovalDatetime").Value)
    End Sub

    ''' <summary>
    ''' The archive layout writes yyyyMMdd dates and yyyyMMddHHmmss plus the kind digit, leaves
    ''' unset dates out, takes the agency from the condition and keeps the first description only.
    ''' </summary>
    <Fact>
    Public Sub WritePermitArchiveLeavesUnsetDatesOut()
        Dim objPermit As Permit = storedPermit()
        Dim xmlPermit As XElement = parse(PermitXML.WritePermitArchive(objPermit)).Element(cac + "Permit")
        Assert.Equal("20240304", xmlPermit.Element(cbc + "PermitApprovalDate").Value)
        Assert.Equal("20240301", xmlPermit.Element(cac + "PermitValidityPeriod").Element(cbc + "StartDate").Value)
        Assert.Null(xmlPermit.Element(cac + "PermitValidityPeriod").Element(cbc + "EndDate"))
        Assert.Null(xmlPermit.Element(cbc + "OriginalApprovalDatetime"))
        Assert.Null(xmlPermit.Element(cbc + "CAApprovalDatetime"))
        Assert.Equal("20240304050607" & CInt(objPermit.PermitApprovalDateTime.Kind), xmlPermit.Element(cbc + "PermitApprovalDatetime").Value)
        Assert.Single(xmlPermit.Element(cac + "CAApprovalCondition").Elements(cbc + "ConditionDescription"))
        Assert.Equal("XX", xmlPermit.Element(cac + "SCApprovalCondition").Element(cbc + "AgencyCode").Value)

        Dim xmlApproval As XElement = parse(PermitXML.WritePermitArchive(objPermit, "COODCI"))
        Assert.Equal("20240304", xmlApproval.Element(cac + "Approval").Element(cbc + "CertificateApprovalDate").Value)
    End Sub

    ''' <summary>
    ''' The report layout writes dd/MM/yyyy dates, then the CA, RE and SC groups in that order,
    ''' each block with its code and its text wrapped into descriptions 1 to 7.
    ''' </summary>
    <Fact>
    Public Sub WritePermitReportWritesConditionGroups()
        Dim xmlReport As XElement = parse(PermitXML.WritePermitReport(storedPermit()))
        Assert.Equal("04/03/2024", xmlReport.Element(cac + "Permit").Element(cbc + "PermitApprovalDate").Value)
        Assert.Equal("", xmlReport.Element(cac + "Permit").Element(cbc + "EndDate").Value)
        Dim lstNames As New List(Of String)
        For Each xmlGroup As XElement In xmlReport.Elements()
            lstNames.Add(xmlGroup.Name.LocalName)
        Next
        Assert.Equal(New String() {"Permit", "CAApprovalConditions", "REApprovalConditions", "SCApprovalConditions"}, lstNames.ToArray())
        Dim xmlRE As XElement = xmlReport.Element(cbc + "REApprovalConditions")
        Assert.Equal("R1", xmlRE.Element(cbc + "RECode").Value)
        ' The condition text, indented seven spaces, wraps at 80 characters.
        Assert.Equal("re " & String.Join(" ", Enumerable.Repeat("word", 14)), xmlRE.Element(cbc + "REConditionCodeDescription1").Value.Trim())
        Assert.Equal(String.Join(" ", Enumerable.Repeat("word", 6)), xmlRE.Element(cbc + "REConditionCodeDescription2").Value.Trim())
        Assert.NotNull(xmlRE.Element(cbc + "REConditionCodeDescription7"))
        Assert.Equal("a<b", xmlReport.Element(cbc + "CAApprovalConditions").Element(cbc + "CAConditionCodeDescription1").Value.Trim())
    End Sub

    ''' <summary>A word longer than the line is cut into whole lines, every character kept in order.</summary>
    <Fact>
    Public Sub WrapTextCutsALongWord()
        Assert.Equal(New Object() {"hello abcd", "efghijklmn", "opqrstuvwx", "yz end "}, PermitXML.WrapText("hello abcdefghijklmnopqrstuvwxyz end", 10).ToArray())
    End Sub

    ''' <summary>
    ''' FormatStringWithBreaks breaks a two-line message after the last space that fits, or at a
    ''' space right at the width, and keeps the second line whole.
    ''' </summary>
    <Fact>
    Public Sub FormatStringWithBreaksKeepsTheLastLine()
        Assert.Equal(New Object() {"the quick", "brown fox"}, PermitXML.FormatStringWithBreaks("the quick brown fox", 10).ToArray())
        Assert.Equal(New Object() {"abcdefghij", "klmnopqrst"}, PermitXML.FormatStringWithBreaks("abcdefghij klmnopqrst", 10).ToArray())
    End Sub
End Class
