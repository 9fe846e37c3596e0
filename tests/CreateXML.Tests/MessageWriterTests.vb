Imports System.Xml.Linq
Imports CalnoRix.Utilities
Imports TradEPermit.UC

''' <summary>
''' The message report writers and the archive writers of the replies, each on a reply stored
''' through its class (as the readers store it) and loaded back.
''' </summary>
Public Class MessageWriterTests
    Private Shared ReadOnly cac As XNamespace = "urn:cac"
    Private Shared ReadOnly cbc As XNamespace = "urn:cbc"
    Private Shared ReadOnly fee As XNamespace = "urn:fee"

    ''' <summary>Parses a fragment inside a root that declares its prefixes.</summary>
    Private Shared Function parse(ByVal strXML As String) As XElement
        Return XElement.Parse("<r xmlns:cac=""urn:cac"" xmlns:cbc=""urn:cbc"" xmlns:fee=""urn:fee"">" & strXML & "</r>")
    End Function

    ''' <summary>
    ''' Makes a new database, stores the TradeNet message of the type (received, never
    ''' submitted) and fills the reply's header as a reader does.
    ''' </summary>
    Private Shared Sub prepare(ByVal objHeader As Header, ByVal strMessageType As String)
        TestDatabase.Create()
        Dim objMessage As New TradeNetMessage("J1", "C1", "U1", strMessageType, False)
        objMessage.DateReceived = New Date(2024, 3, 5, 14, 20, 30)
        objMessage.Update()
        objHeader.MessageReference = "M&1"
        objHeader.UCRID = "U1"
        objHeader.UCRDate = "20240304"
        objHeader.UCRSequence = "7"
        objHeader.IssuingAuthorityID = "IA"
        objHeader.MessageType = strMessageType
    End Sub

    ''' <summary>A stored approval with two conditions, the second without descriptions, loaded back.</summary>
    Private Shared Function storedApproval() As ApprovalMessage
        Dim objApproval As New ApprovalMessage("J1", "C1", "U1")
        prepare(objApproval.Header, "STATUS")
        objApproval.StatusHeader.StatusType = "APR"
        objApproval.StatusHeader.PermitNumber = "P1"
        objApproval.StatusMessages.Add(New StatusMessage With {.SequenceNumber = 1, .ConditionCode = "C1", .MessageDescription1 = "a<b", .MessageDescription2 = "second"})
        objApproval.StatusMessages.Add(New StatusMessage With {.SequenceNumber = 2, .ConditionCode = "C2"})
        objApproval.Update()
        Dim objLoaded As New ApprovalMessage("J1", "C1", "U1", "STATUS")
        objLoaded.LoadRecord("J1", "C1", "U1", "STATUS", "A")
        Return objLoaded
    End Function

    ''' <summary>A stored rejection with one line, loaded back.</summary>
    Private Shared Function storedRejection() As RejectionMessage
        Dim objRejection As New RejectionMessage("J1", "C1", "U1")
        prepare(objRejection.Header, "STATUS")
        objRejection.StatusHeader.StatusType = "REJ"
        objRejection.StatusHeader.PermitNumber = "P1"
        objRejection.StatusMessage.Add(New StatusMessage With {.SequenceNumber = 1, .ErrorID = "R9", .MessageDescription1 = "d1", .MessageDescription2 = "d2", .ErrorSequence = 3})
        objRejection.Update()
        Dim objLoaded As New RejectionMessage("J1", "C1", "U1", "STATUS")
        objLoaded.LoadRecord("J1", "C1", "U1", "STATUS", "R")
        Return objLoaded
    End Function

    ''' <summary>A stored error reply: a line with two traces and a line with none, loaded back.</summary>
    Private Shared Function storedError() As ErrorMessage
        Dim objError As New ErrorMessage("J1", "C1", "U1")
        prepare(objError.Header, "ERRORM")
        objError.StatusMessage.Add(New StatusMessage With {.SequenceNumber = 1, .ErrorID = "E1", .MessageDescription1 = "bad"})
        objError.StatusMessage(0).StatusMessageDetails.Add(New StatusMessageDetail("J1", "C1", "U1", 0, False) With {.ErrorID = 1, .SequenceNumber = 1, .ErrorTrace = "T1"})
        objError.StatusMessage(0).StatusMessageDetails.Add(New StatusMessageDetail("J1", "C1", "U1", 0, False) With {.ErrorID = 1, .SequenceNumber = 2, .ErrorTrace = "T2"})
        objError.StatusMessage.Add(New StatusMessage With {.SequenceNumber = 2, .ErrorID = "E2"})
        objError.Update()
        Dim objLoaded As New ErrorMessage("J1", "C1", "U1", "ERRORM")
        objLoaded.LoadRecord("J1", "C1", "U1", "ERRORM")
        Return objLoaded
    End Function

    ''' <summary>
    ''' A stored fee notification of a job whose permit was approved on 4 March 2024: a fee of
    ''' 0.5 SGD on 7 March 2015 with only its second remark, loaded back.
    ''' </summary>
    Private Shared Function storedFee() As FeeMessage
        Dim objFee As New FeeMessage("J1", "C1", "U1")
        prepare(objFee.Header, "FEEMSG")
        Dim objPermit As New Permit("J1", "C1", "U1")
        objPermit.PermitApprovalDate = New Date(2024, 3, 4)
        objPermit.Update()
        objFee.Permit.PermitNumber = "P1"
        objFee.Permit.CAApprovalDateTime = New Date(2024, 3, 5, 10, 20, 30)
        objFee.Licence.Add(New Licence With {.IDNumber = "L1"})
        objFee.Licence.Add(New Licence With {.IDNumber = "L2"})
        objFee.FeeMessageDetail.FeeAmount = 0.5D
        objFee.FeeMessageDetail.FeeCurrencyCode = "SGD"
        objFee.FeeMessageDetail.FeeDate = New Date(2015, 3, 7)
        objFee.FeeMessageDetail.FeeRemarks2 = "r2"
        objFee.Update()
        Dim objLoaded As New FeeMessage("J1", "C1", "U1")
        objLoaded.LoadRecord("J1", "C1", "U1")
        Return objLoaded
    End Function

    ''' <summary>
    ''' The error report: one detail per trace repeating its line's code and description, one
    ''' empty detail for a line with no trace, the sequence padded to four digits; with no
    ''' lines, one empty detail.
    ''' </summary>
    <Fact>
    Public Sub ErrorReportWritesOneDetailPerTrace()
        Dim objError As ErrorMessage = storedError()
        Dim xmlReport As XElement = parse(ErrorMessageXML.WriteReportXML(objError))
        Assert.Equal("M&1", xmlReport.Element("ErrorMessage").Element("MessageReference").Value)
        Assert.Equal("0007", xmlReport.Element("ErrorMessage").Element("UCRSequence").Value)
        Assert.Equal("ERRORM", xmlReport.Element("ErrorMessage").Element("CommonAccessReference").Value)
        Dim lstDetails As List(Of XElement) = xmlReport.Elements("ErrorMessageDetail").ToList()
        Assert.Equal(3, lstDetails.Count)
        Assert.Equal("E1|bad|T2", lstDetails(1).Element("ErrorCode").Value & "|" & lstDetails(1).Element("ErrorDescription").Value & "|" & lstDetails(1).Element("ErrorTrace").Value)
        Assert.Equal("", lstDetails(2).Element("ErrorCode").Value)

        objError.StatusMessage.Clear()
        Assert.Single(parse(ErrorMessageXML.WriteReportXML(objError)).Elements("ErrorMessageDetail"))
    End Sub

    ''' <summary>
    ''' The approval report: header and status header, one detail per condition; with no
    ''' conditions, one empty detail.
    ''' </summary>
    <Fact>
    Public Sub ApprovalReportWritesOneDetailPerCondition()
        Dim objApproval As ApprovalMessage = storedApproval()
        Dim xmlReport As XElement = parse(ApprovalMessageXML.WriteReportXML(objApproval))
        Assert.Equal("M&1", xmlReport.Element("ApprovalMessage").Element("MessageReference").Value)
        Assert.Equal("STATUS", xmlReport.Element("ApprovalMessage").Element("CommonAccessReference").Value)
        Assert.Equal("APR", xmlReport.Element("ApprovalMessage").Element("StatusType").Value)
        Assert.Equal("P1", xmlReport.Element("ApprovalMessage").Element("PermitNumber").Value)
        Dim lstDetails As List(Of XElement) = xmlReport.Elements("ApprovalMessageDetail").ToList()
        Assert.Equal(2, lstDetails.Count)
        Assert.Equal("C1|a<b|second", lstDetails(0).Element("ConditionCode").Value & "|" & lstDetails(0).Element("MessageDescription1").Value & "|" & lstDetails(0).Element("MessageDescription2").Value)

        objApproval.StatusMessages.Clear()
        Assert.Equal("", parse(ApprovalMessageXML.WriteReportXML(objApproval)).Element("ApprovalMessageDetail").Element("ConditionCode").Value)
    End Sub

    ''' <summary>
    ''' The rejection report: header and status header, one detail per rejection line; with no
    ''' lines, one empty detail.
    ''' </summary>
    <Fact>
    Public Sub RejectionReportWritesOneDetailPerLine()
        Dim objRejection As RejectionMessage = storedRejection()
        Dim xmlReport As XElement = parse(RejectionMessageXML.WriteReportXML(objRejection))
        Assert.Equal("REJ", xmlReport.Element("RejectionMessage").Element("StatusType").Value)
        Dim xmlDetail As XElement = xmlReport.Element("RejectionMessageDetail")
        Assert.Equal("R9|d1|d2|3", xmlDetail.Element("ErrorCode").Value & "|" & xmlDetail.Element("ErrorDescription1").Value & "|" & xmlDetail.Element("ErrorDescription2").Value & "|" & xmlDetail.Element("ErrorSequence").Value)

        objRejection.StatusMessage.Clear()
        Assert.Equal("", parse(RejectionMessageXML.WriteReportXML(objRejection)).Element("RejectionMessageDetail").Element("ErrorCode").Value)
    End Sub

    ''' <summary>
    ''' The fee report writes the header values and empty remarks; the fee message writes the
    ''' licences in one Licence element, the amount with two decimals and no leading zero and the
    ''' fee date as a date only, and drops the fee block when the amount is not positive. The job's
    ''' permit keeps its approval date.
    ''' </summary>
    <Fact>
    Public Sub FeeReportAndFeeMessage()
        Dim objFee As FeeMessage = storedFee()
        Assert.Equal(New Date(2024, 3, 4), objFee.Permit.PermitApprovalDate)
        Dim xmlReport As XElement = parse(FeeMessageXML.WriteReportXML(objFee)).Element("FeeMessage")
        Assert.Equal("C1|J1|U1|P1|IA|SGD", xmlReport.Element("CRNumber").Value & "|" & xmlReport.Element("JobNumber").Value & "|" & xmlReport.Element("UserID").Value & "|" & xmlReport.Element("PermitNumber").Value & "|" & xmlReport.Element("IssuingAuthorityID").Value & "|" & xmlReport.Element("FeeCurrency").Value)
        Assert.Equal("", xmlReport.Element("FeeRemarks1").Value)
        Assert.Equal("r2", xmlReport.Element("FeeRemarks2").Value)

        Dim xmlFee As XElement = parse(FeeMessageXML.WriteFeeXML(objFee)).Element(fee + "FeeMessage")
        Assert.Equal(New String() {"L1", "L2"}, xmlFee.Element(cac + "Licence").Elements(cbc + "ReferenceID").Select(Function(x) x.Value).ToArray())
        Assert.Equal(".50", xmlFee.Element(cac + "FeeDetail").Element(cbc + "FeeAmount").Value)
        Assert.Equal("SGD", xmlFee.Element(cac + "FeeDetail").Element(cbc + "FeeAmount").Attribute("currencyID").Value)
        Assert.Equal("20150307", xmlFee.Element(cac + "FeeDetail").Element(cbc + "FeeDateTime").Value)

        objFee.FeeMessageDetail.FeeAmount = 0
        Assert.Null(parse(FeeMessageXML.WriteFeeXML(objFee)).Element(fee + "FeeMessage").Element(cac + "FeeDetail"))
    End Sub

    ''' <summary>
    ''' The archived approval: a received date of 14 digits, no submitted date (MinDate), the UCR
    ''' sequence padded, one ApprovalCondition per non-empty description.
    ''' </summary>
    <Fact>
    Public Sub ArchiveApprovalWritesOneConditionPerDescription()
        Dim xmlApproval As XElement = parse(ArchieveApprovalMessageXML.WriteArchieveApprovalMessageXML(storedApproval())).Element("ApprovalMessage")
        Assert.Equal(14, xmlApproval.Element(cbc + "DateReceived").Value.Length)
        Assert.Null(xmlApproval.Element(cbc + "DateSubmitted"))
        Assert.Equal("0007", xmlApproval.Element(cac + "UniqueReferenceNumber").Element(cbc + "SequenceNumeric").Value)
        Assert.Equal("P1", xmlApproval.Element(cbc + "PermitNumber").Value)
        Assert.Equal(New String() {"a<b", "second"}, xmlApproval.Elements(cac + "ApprovalCondition").Select(Function(x) x.Element(cbc + "FreeText").Value).ToArray())
    End Sub

    ''' <summary>
    ''' The archived rejection: no submitted date (MinDate), one RejectionDetail per line with its
    ''' first description and sequence.
    ''' </summary>
    <Fact>
    Public Sub ArchiveRejectionWritesOneDetailPerLine()
        Dim xmlRejection As XElement = parse(ArchieveRejectionMessageXML.WriteArchieveRejectionMessageXML(storedRejection())).Element("RejectionMessage")
        Assert.Equal(14, xmlRejection.Element(cbc + "DateReceived").Value.Length)
        Assert.Null(xmlRejection.Element(cbc + "DateSubmitted"))
        Assert.Equal("REJ", xmlRejection.Element(cbc + "StatusType").Value)
        Dim xmlDetail As XElement = xmlRejection.Element(cac + "RejectionDetail")
        Assert.Equal("R9|d1|3", xmlDetail.Element(cbc + "ErrorID").Value & "|" & xmlDetail.Element(cbc + "ErrorDescription").Value & "|" & xmlDetail.Element(cbc + "ErrorSequenceNumeric").Value)
    End Sub

    ''' <summary>
    ''' The archived error: one ErrorDetail per trace and one empty ErrorDetail for a line with no
    ''' trace; no lines give no ErrorDetail.
    ''' </summary>
    <Fact>
    Public Sub ArchiveErrorWritesOneDetailPerTrace()
        Dim objError As ErrorMessage = storedError()
        Dim xmlError As XElement = parse(ArchieveErrorMessageXML.WriteArchieveErrorMessageXML(objError)).Element("ErrorMessage")
        Assert.Null(xmlError.Element(cbc + "DateSubmitted"))
        Dim lstDetails As List(Of XElement) = xmlError.Elements(cac + "ErrorDetail").ToList()
        Assert.Equal(3, lstDetails.Count)
        Assert.Equal("E1|T1", lstDetails(0).Element(cbc + "ErrorCode").Value & "|" & lstDetails(0).Element(cbc + "ErrorTrace").Value)
        Assert.Equal("", lstDetails(2).Element(cbc + "ErrorCode").Value)

        objError.StatusMessage.Clear()
        Assert.Empty(parse(ArchieveErrorMessageXML.WriteArchieveErrorMessageXML(objError)).Element("ErrorMessage").Elements(cac + "ErrorDetail"))
    End Sub

    ''' <summary>
    ''' The archived fee: dates of the stored FEEMSG message (received written, submitted MinDate
    ''' left out), the issue date and time of the permit, the licences, the amount with two
    ''' decimals and the second remark only as the first is empty.
    ''' </summary>
    <Fact>
    Public Sub ArchiveFeeWritesTheStoredMessageDates()
        Dim objFee As FeeMessage = storedFee()
        Dim xmlFee As XElement = parse(ArchieveFeeMessageXML.WriteArchieveFeeMessageXML(objFee)).Element("FeeMessage")
        Assert.Equal(14, xmlFee.Element(cbc + "DateReceived").Value.Length)
        Assert.Null(xmlFee.Element(cbc + "DateSubmitted"))
        Assert.Equal("20240305", xmlFee.Element(cbc + "IssueDateTime").Value.Substring(0, 8))
        Assert.Equal("P1", xmlFee.Element(cbc + "PermitNumber").Value)
        Assert.Equal(2, xmlFee.Descendants(cbc + "ReferenceID").Count())
        Dim xmlDetail As XElement = xmlFee.Element(cac + "FeeDetail")
        Assert.Equal(".50", xmlDetail.Element(cbc + "FeeAmount").Value)
        Assert.Equal("r2", xmlDetail.Element(cac + "FeeRemarks").Element(cbc + "FreeText").Value)
    End Sub
End Class
