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
        Assert.Equal(".50", xmlReport.Element("FeeAmount").Value)

        Dim xmlFee As XElement = parse(FeeMessageXML.WriteFeeXML(objFee)).Element(fee + "FeeMessage")
        Assert.Equal("202403051020", xmlFee.Element(cbc + "IssueDateTime").Value)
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

    ''' <summary>
    ''' The message report data files: each message report in the database directory, under the
    ''' name given or its usual name ("Default", or the overload with no name), in its own root.
    ''' </summary>
    <Fact>
    Public Sub MessageReportDataFiles()
        CreateXML.NewTradeNetDeclarationXML.WriteErrorMessageReport(storedError(), "Default")
        Assert.Equal("E1", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "ErrorMessageData.xml").Element("ErrorMessageDetail").Element("ErrorCode").Value)
        CreateXML.NewTradeNetDeclarationXML.WriteErrorMessageReport(storedError())
        Assert.Equal("ErrorMessageReportXML", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "ErrorMessageData.xml").Name.LocalName)
        CreateXML.NewTradeNetDeclarationXML.WriteRejectionMessageReport(storedRejection(), "Rejected.xml")
        Assert.Equal("REJ", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "Rejected.xml").Element("RejectionMessage").Element("StatusType").Value)
        CreateXML.NewTradeNetDeclarationXML.WriteRejectionMessageReport(storedRejection())
        Assert.Equal("RejectionMessageReportXML", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "RejectionMessageData.xml").Name.LocalName)
        CreateXML.NewTradeNetDeclarationXML.WriteApprovalMessageReport(storedApproval(), "Default")
        Assert.Equal("APR", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "ApprovalMessageData.xml").Element("ApprovalMessage").Element("StatusType").Value)
        CreateXML.NewTradeNetDeclarationXML.WriteApprovalMessageReport(storedApproval())
        Assert.Equal("ApprovalMessageReportXML", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "ApprovalMessageData.xml").Name.LocalName)
        CreateXML.NewTradeNetDeclarationXML.WriteFeeMessageReport(storedFee())
        Assert.Equal("SGD", XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "FeeMessageData.xml").Element("FeeMessage").Element("FeeCurrency").Value)
    End Sub

    ''' <summary>
    ''' MessageXML's approval report: the header, one ApprovalCondition of two FreeText per
    ''' condition, descriptions escaped; with no conditions one empty ApprovalCondition.
    ''' </summary>
    <Fact>
    Public Sub MessageXMLApprovalReport()
        Dim objApproval As ApprovalMessage = storedApproval()
        Dim xmlReport As XElement = parse(CreateXML.MessageXML.WriteApprovalMessageReport(objApproval)).Element("ApprovalMessage")
        Assert.Equal("M&1|U1|7|STATUS|APR|P1", xmlReport.Element(cbc + "MessageReference").Value & "|" & xmlReport.Element(cac + "UniqueReferenceNumber").Element(cbc + "ID").Value & "|" &
            xmlReport.Element(cac + "UniqueReferenceNumber").Element(cbc + "SequenceNumeric").Value & "|" & xmlReport.Element(cbc + "CommonAccessReference").Value & "|" &
            xmlReport.Element(cbc + "StatusType").Value & "|" & xmlReport.Element(cbc + "PermitNumber").Value)
        Assert.Equal(New String() {"a<b", "second", "", ""}, PartWriterTests.Texts(xmlReport, "FreeText"))
        Assert.Equal(2, xmlReport.Elements(cac + "ApprovalCondition").Count())

        objApproval.StatusMessages.Clear()
        Assert.Equal(New String() {"", ""}, PartWriterTests.Texts(parse(CreateXML.MessageXML.WriteApprovalMessageReport(objApproval)).Element("ApprovalMessage").Element(cac + "ApprovalCondition"), "FreeText"))
    End Sub

    ''' <summary>
    ''' MessageXML's rejection report: one RejectionDetail per line with its code, both
    ''' descriptions in order and the sequence; with no lines one empty RejectionDetail.
    ''' </summary>
    <Fact>
    Public Sub MessageXMLRejectionReport()
        Dim objRejection As RejectionMessage = storedRejection()
        Dim xmlReport As XElement = parse(CreateXML.MessageXML.WriteRejectionMessageReport(objRejection)).Element("RejectionMessage")
        Assert.Equal("REJ", xmlReport.Element(cbc + "StatusType").Value)
        Assert.Equal(New String() {"R9", "d1", "d2", "3"}, xmlReport.Element(cac + "RejectionDetail").Elements().Select(Function(x) x.Value).ToArray())

        objRejection.StatusMessage.Clear()
        Assert.Equal(New String() {"", "", "", ""}, parse(CreateXML.MessageXML.WriteRejectionMessageReport(objRejection)).Element("RejectionMessage").Element(cac + "RejectionDetail").Elements().Select(Function(x) x.Value).ToArray())
    End Sub

    ''' <summary>
    ''' MessageXML's error report: the reference block and message type only, one ErrorDetail per
    ''' line (code, description, three traces); with no lines one empty ErrorDetail.
    ''' </summary>
    <Fact>
    Public Sub MessageXMLErrorReport()
        Dim objError As ErrorMessage = storedError()
        Dim xmlReport As XElement = parse(CreateXML.MessageXML.WriteErrorMessageReport(objError)).Element("ErrorMessage")
        Assert.Null(xmlReport.Element(cbc + "IssuingAuthorityID"))
        Assert.Equal("ERRORM", xmlReport.Element(cbc + "CommonAccessReference").Value)
        Assert.Equal(New String() {"E1", "bad", "T1", "T2", ""}, xmlReport.Element(cac + "ErrorDetail").Elements().Select(Function(x) x.Value).ToArray())
        Assert.Equal(New String() {"E1", "E2"}, PartWriterTests.Texts(xmlReport, "ErrorCode"))

        objError.StatusMessage.Clear()
        Assert.Single(parse(CreateXML.MessageXML.WriteErrorMessageReport(objError)).Element("ErrorMessage").Elements(cac + "ErrorDetail"))
    End Sub

    ''' <summary>
    ''' MessageXML's fee report: the permit's issue date and time and number, one ReferenceID per
    ''' licence (its licence number), the amount and currency, the remarks; a MinDate fee date and
    ''' a zero amount are written empty.
    ''' </summary>
    <Fact>
    Public Sub MessageXMLFeeReport()
        Dim objFee As FeeMessage = storedFee()
        Dim xmlReport As XElement = parse(CreateXML.MessageXML.WriteFeeMessageReport(objFee)).Element("FeeMessage")
        Assert.NotEqual("", xmlReport.Element(cbc + "IssueDateTime").Value)
        Assert.Equal("P1", xmlReport.Element(cbc + "PermitNumber").Value)
        Assert.Equal(New String() {"L1", "L2"}, PartWriterTests.Texts(xmlReport, "ReferenceID"))
        Assert.Equal("SGD|0.5", xmlReport.Descendants(cbc + "FeeAmount").First().Attribute("currencyID").Value & "|" & xmlReport.Descendants(cbc + "FeeAmount").First().Value)
        Assert.Equal(CStr(New Date(2015, 3, 7)), xmlReport.Element(cbc + "FeeDate").Value)
        Assert.Equal(New String() {"", "r2"}, PartWriterTests.Texts(xmlReport, "FreeText"))

        objFee.FeeMessageDetail.FeeDate = CalnoRixConstant.MinDate
        objFee.FeeMessageDetail.FeeAmount = 0
        xmlReport = parse(CreateXML.MessageXML.WriteFeeMessageReport(objFee)).Element("FeeMessage")
        Assert.Equal("||", xmlReport.Element(cbc + "FeeDate").Value & "|" & xmlReport.Descendants(cbc + "FeeAmount").First().Attribute("currencyID").Value & "|" & xmlReport.Descendants(cbc + "FeeAmount").First().Value)
    End Sub

    ''' <summary>
    ''' MessageXML's exchange rates: the stored rates flattened into one ExchangeRate, five values
    ''' each (the country code as CountryName), two FreeText per status message; unset dates, no
    ''' messages and no rates written as empty elements.
    ''' </summary>
    <Fact>
    Public Sub MessageXMLCustomsExchangeRate()
        TestDatabase.Create()
        Dim objStored As New TradEConnectUC.CurrencyExchangeRate With {.CurrencyCode = "GBP", .CurrencyDescription = "Pound", .CurrencyExchangeRate = 0.5, .UnitRate = 1, .CountryCode = "GB", .IssueDate = New Date(2024, 3, 1)}
        objStored.Save()
        objStored = New TradEConnectUC.CurrencyExchangeRate With {.CurrencyCode = "USD", .CurrencyDescription = "Dollar", .CurrencyExchangeRate = 1.25, .UnitRate = 1, .CountryCode = "US", .IssueDate = New Date(2024, 3, 1)}
        objStored.Save()
        Dim objRates As New TradEConnectUC.CurrencyExchangeRates
        objRates.AddRange(DataAccess.LoadAll(Of TradEConnectUC.CurrencyExchangeRate)("ttec_currency_exchange_rate", "Currency_Code"))
        Dim objHeader As New Header With {.MessageReference = "M1", .MessageType = "CUSRAT"}
        Dim objMessages As New StatusMessages
        objMessages.Add(New StatusMessage With {.MessageDescription1 = "d1", .MessageDescription2 = "d2"})

        Dim xmlRate As XElement = parse(CreateXML.MessageXML.WriteCustomsExchangeRate(objRates(0), objRates, objHeader, objMessages)).Element("CustomsExchangeRate")
        Assert.Equal("M1|CUSRAT", xmlRate.Element(cbc + "MessageReference").Value & "|" & xmlRate.Element(cbc + "CommonAccessReference").Value)
        Assert.Equal(CStr(New Date(2024, 3, 1)), xmlRate.Element(cbc + "IssueDate").Value)
        Assert.Equal(New String() {"", ""}, xmlRate.Element(cac + "EffectivePeriod").Elements().Select(Function(x) x.Value).ToArray())
        Assert.Equal(New String() {"d1", "d2"}, PartWriterTests.Texts(xmlRate, "FreeText"))
        Assert.Equal(New String() {"GBP", "Pound", "0.5", "1", "GB", "USD", "Dollar", "1.25", "1", "US"}, xmlRate.Element(cac + "ExchangeRate").Elements().Select(Function(x) x.Value).ToArray())

        xmlRate = parse(CreateXML.MessageXML.WriteCustomsExchangeRate(New TradEConnectUC.CurrencyExchangeRate, New TradEConnectUC.CurrencyExchangeRates, objHeader, New StatusMessages)).Element("CustomsExchangeRate")
        Assert.Equal("", xmlRate.Element(cbc + "IssueDate").Value)
        Assert.Equal(New String() {"", ""}, PartWriterTests.Texts(xmlRate, "FreeText"))
        Assert.Equal(New String() {"", "", "", "", ""}, xmlRate.Element(cac + "ExchangeRate").Elements().Select(Function(x) x.Value).ToArray())
    End Sub

    ''' <summary>
    ''' The message status of a stored declaration: its header, the party as declarant and (IM)
    ''' importer, the inward vessel, the permit number and the message status; a telephone alone
    ''' gives an empty DeclarantParty.
    ''' </summary>
    <Fact>
    Public Sub MessageStatusOfStoredDeclaration()
        TestDatabase.Create()
        Dim objStored As New InPayment("J1", "CR1", "U1", "IPTDEC")
        objStored.Parties.Add(New Party With {.Type = "IM", .Name1 = "A&B", .ICNumber = "S1"})
        DeclarationTests.store(objStored, "", "")
        Dim objStoredPermit As New Permit("J1", "CR1", "U1") With {.PermitNumber = "P1"}
        objStoredPermit.Update()
        Dim objMessage As New TradeNetMessage("J1", "CR1", "U1", "IPTDEC", False) With {.MessageStatus = "S"}
        objMessage.Update()
        Dim objD As New InPayment("J1", "CR1", "U1", "IPTDEC")
        objD.LoadRecord("J1", "CR1", "U1", "IPTDEC")
        Dim objPermit As New Permit("J1", "CR1", "U1")
        objPermit.LoadRecord()

        Dim xmlStatus As XElement = parse(CreateXML.MessageStatusXML.WriteMessageStatus(objD.Header, objD.Parties(0), objD.Transports(0), objPermit, objD.TradeNetMessage)).Element(cac + "MessageStatus")
        Assert.Equal(New String() {"J1", "IPTDEC", "BKT"}, xmlStatus.Element(cac + "MessageStatusHeader").Elements().Select(Function(x) x.Value).ToArray())
        Assert.Equal("S1|A&B", xmlStatus.Element(cac + "DeclarantParty").Elements().First().Value & "|" & xmlStatus.Element(cac + "DeclarantParty").Elements().Last().Value)
        Assert.Equal("A&B", xmlStatus.Element(cac + "ImporterParty").Value)
        Assert.Equal("SEA STAR", xmlStatus.Element(cac + "Transport").Element(cac + "InwardTransport").Value)
        Assert.Equal("P1", xmlStatus.Element(cac + "Permit").Value)
        Assert.Equal("S", xmlStatus.Element(cac + "TradenetMessage").Element(cac + "MessageStatus").Value)

        xmlStatus = parse(CreateXML.MessageStatusXML.WriteMessageStatus(objD.Header, New Party With {.TelephoneNumber = "123"}, New Transport, New Permit, New TradeNetMessage)).Element(cac + "MessageStatus")
        Assert.Empty(xmlStatus.Element(cac + "DeclarantParty").Elements())
        Assert.Equal("", CreateXML.MessageStatusXML.WriteMessageStatus(New Header, New Party, New Transport, New Permit, New TradeNetMessage))
    End Sub

    ''' <summary>
    ''' A permit saved for a job replaces the job's declaration header only: the header of a reply
    ''' received for the job before stays.
    ''' </summary>
    <Fact>
    Public Sub PermitKeepsTheReplyHeaders()
        TestDatabase.Create()
        Dim objError As New ErrorMessage("J1", "CR1", "U1", "ERRORM")
        objError.Header.UCRID = "E1"
        objError.Update()
        Dim objPermit As New InPaymentPermit("J1", "CR1", "U1")
        objPermit.InPayment.Header.UCRID = "P1"
        objPermit.Update_MessageType()

        Dim objLoaded As New ErrorMessage
        objLoaded.LoadRecord("J1", "CR1", "U1", "ERRORM")
        Assert.Equal("E1", objLoaded.Header.UCRID)
    End Sub
End Class
