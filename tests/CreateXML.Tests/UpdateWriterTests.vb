Imports System.Xml.Linq
Imports TradEPermit.UC

''' <summary>
''' UpdateXML and AmendmentXML on an update stored with its refund and amendment.
''' </summary>
Public Class UpdateWriterTests
    ''' <summary>An update of job J1 with a refund, an amendment and its reasons.</summary>
    Private Shared Function storedUpdate() As Update
        ' A new database per call means the J1/CR1/U1 update saved below is the only record under
        ' those keys.
        TestDatabase.Create()
        Dim objUpdate As New Update("J1", "CR1", "U1", False) With {.UpdateIndicatorCode = "PRG", .UpdatePermitNumber = "P1"}
        objUpdate.Refund.ReasonCode = "01"
        objUpdate.Amendment.NumberOfAmendedFields = 2
        objUpdate.Amendment.AmendmentReasonsS.Add(New AmendmentReasons With {.SequenceNumber = 1, .Reason = "Wrong value"})
        objUpdate.Amendment.ExtensionReasonsS.Add(New AmendmentReasons With {.SequenceNumber = 1, .Reason = "Late ship"})
        objUpdate.Amendment.SCUpdateInformations.Add(New UpdatePermitSCInformation With {.SequenceNumber = 1, .UpdateSummaryCode1 = "S1", .UpdateType = "T"})
        objUpdate.Update()
        ' The writers get a second object built from the same keys, so the asserted values have to
        ' come back out of the database rather than from the object that was filled in.
        Return New Update("J1", "CR1", "U1", True)
    End Function

    <Fact>
    Public Sub UpdateWritesStoredUpdate()
        ' Each expected list has one entry, so a reason or summary code written twice would fail
        ' the test.
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.UpdateXML.WriteUpdate(storedUpdate()))

        Assert.Equal("PRG", PartWriterTests.Texts(xeRoot, "UpdateIndicatorCode")(0))
        Assert.Equal("01", PartWriterTests.Texts(xeRoot, "ReasonCode")(0))
        Assert.Equal("2", PartWriterTests.Texts(xeRoot, "NumberOfAmended")(0))
        Assert.Equal(New String() {"Late ship"}, PartWriterTests.Texts(xeRoot, "ExtensionReason"))
        Assert.Equal(New String() {"Wrong value"}, PartWriterTests.Texts(xeRoot, "AmendmentReason"))
        Assert.Equal(New String() {"S1"}, PartWriterTests.Texts(xeRoot, "UpdateSummaryCode"))
        ' The report gets an update with only its request number set, so it needs no stored
        ' record.
        xeRoot = PartWriterTests.Parse(CreateXML.UpdateXML.WriteUpdateReport(New Update With {.UpdateRequestNumber = 3}))
        Assert.Equal(New String() {"3"}, PartWriterTests.Texts(xeRoot, "UpdateRequestNumber"))
    End Sub

    <Fact>
    Public Sub AmendmentReportWritesStoredAmendment()
        ' The amendment report takes only the amendment held by the update, yet still carries the
        ' extension reasons and the summary information's UpdateType.
        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.AmendmentXML.WriteReportXML(storedUpdate().Amendment))

        Assert.Equal("2", PartWriterTests.Texts(xeRoot, "NumberOfAmended")(0))
        Assert.Equal(New String() {"Late ship"}, PartWriterTests.Texts(xeRoot, "ExtensionReason"))
        Assert.Equal(New String() {"Wrong value"}, PartWriterTests.Texts(xeRoot, "AmendmentReason"))
        Assert.Equal("T", PartWriterTests.Texts(xeRoot, "UpdateType")(0))
    End Sub

    ''' <summary>
    ''' The indicator code alone opens the Update element, whatever code the update carries.
    ''' </summary>
    <Fact>
    Public Sub IndicatorCodeAloneOpensUpdate()
        ' An update with no indicator code gives an empty string rather than an empty element.
        Assert.Equal("", CreateXML.UpdateXML.WriteUpdate(New Update()))
        For Each strCode As String In New String() {"CNL", "FRF", "PRG", "PRS"}
            ' Nothing but the code is set, so each of the four codes must open the element by
            ' itself.
            Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.UpdateXML.WriteUpdate(New Update With {.UpdateIndicatorCode = strCode}))
            Assert.Equal(New String() {strCode}, PartWriterTests.Texts(xeRoot, "UpdateIndicatorCode"))
        Next
    End Sub
    ''' <summary>
    ''' CancellationXML writes a stored header and its declarant, with no header block for a party
    ''' alone, and its report writes each code beside the text the lookup files give it.
    ''' </summary>
    <Fact>
    Public Sub CancellationWritesStoredHeaderAndLookedUpCodes()
        Dim strFolder As String = TestDatabase.Create()
        ' The angle brackets in the UCRID check that the writer escapes it and it reads back
        ' unchanged.
        Dim objStored As New Header("J1", "CR1", "U1", False) With {.MessageType = "IPTUPD", .UCRID = "U<1>", .CancellationReasonCode = "01"}
        objStored.Update()
        Dim objParties As New Parties
        objParties.Add(New Party With {.Type = "DT", .Name1 = "Tan", .TelephoneNumber = "6123"})
        objParties.Save("J1", "CR1", "U1")
        ' Reloading from the database means the party passed to the writer is the stored one,
        ' looked up by job, the two other keys and the party type joined as "J1CR1U1DT".
        objParties.LoadRecord("J1", "CR1", "U1")
        Dim objHeader As New Header("J1", "CR1", "U1", False) With {.MessageType = "IPTUPD"}
        objHeader.LoadRecord()

        Dim xeRoot As XElement = PartWriterTests.Parse(CreateXML.CancellationXML.WriteCancellation(objHeader, objParties.GetItem("J1CR1U1DT")))
        Assert.Equal("U<1>", PartWriterTests.Texts(xeRoot, "ID")(0))
        Assert.Equal("01", PartWriterTests.Texts(xeRoot, "CancellationReasonCode")(0))
        Assert.Equal(New String() {"Tan"}, PartWriterTests.Texts(xeRoot, "Name"))
        ' A blank header with the same party gives no DeclarationIndicator, but the party's
        ' telephone is still written.
        xeRoot = PartWriterTests.Parse(CreateXML.CancellationXML.WriteCancellation(New Header, objParties(0)))
        Assert.Empty(PartWriterTests.Texts(xeRoot, "DeclarationIndicator"))
        Assert.Equal("6123", PartWriterTests.Texts(xeRoot, "Telephone")(0))

        ' "CNL" and "01" are turned into their texts through the lookup files in the XMLDirectory
        ' set by TestDatabase.
        xeRoot = PartWriterTests.Parse(CreateXML.CancellationXML.WriteCancellationReport("CNL", "P1", "P2", "01"))
        Assert.Equal("Cancellation", PartWriterTests.Texts(xeRoot, "UpdateCondition")(0))
        Assert.Equal("Duplicate declaration", PartWriterTests.Texts(xeRoot, "CancellationReason")(0))
        ' A code missing from the lookup files gives no text, and a code of an earlier data block
        ' keeps its own text.
        xeRoot = PartWriterTests.Parse(CreateXML.CancellationXML.WriteCancellationReport("XXX", "P1", "P2", "99"))
        Assert.Equal(New String() {"", ""}, New String() {PartWriterTests.Texts(xeRoot, "UpdateCondition")(0), PartWriterTests.Texts(xeRoot, "CancellationReason")(0)})
        Dim strFile As String = strFolder & "Reasons.xml"
        ' The file holds two top-level blocks rather than one root, and code 01 sits only in the
        ' first of them.
        IO.File.WriteAllText(strFile, "<ReasonForCancellationData><ReasonForCancellation><Code>01</Code><Description>One</Description></ReasonForCancellation></ReasonForCancellationData>" &
                             "<ReasonForCancellationData><ReasonForCancellation><Code>02</Code><Description>Two</Description></ReasonForCancellation></ReasonForCancellationData>")
        Assert.Equal("One", CreateXML.NewTradeNetResponseXML.CLNReason(strFile, "01"))
    End Sub
End Class
