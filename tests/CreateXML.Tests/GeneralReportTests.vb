Imports System.Xml.Linq
Imports TradEPermit.UC
Imports CreateXML

''' <summary>
''' The report data files of GeneralReportXml, each written from records stored in a fresh database,
''' loaded into the list the product hands in, and parsed back.
''' </summary>
Public Class GeneralReportTests
    ''' <summary>
    ''' Stores jobs J1 and J2 under the message type (importer "IMPORTER n", totals n and 10 n,
    ''' permit PNn, update PRG of permit PNn, message status Sn submitted on n March 2024) and loads
    ''' them as the list's items.
    ''' </summary>
    Friend Shared Function Records(Of L As {IList, New})(ByVal strMessageType As String) As L
        Dim objList As New L
        Dim objType As Type = GetType(L).BaseType.GetGenericArguments()(0)
        For intIndex As Integer = 1 To 2
            Dim strJob As String = "J" & intIndex
            Dim objDeclaration As New InPayment(strJob, "CR1", "U1", strMessageType)
            objDeclaration.Parties.Add(New Party With {.Type = "IM", .PartyName1 = "IMPORTER " & intIndex})
            objDeclaration.Summary.TotalGoodsServicesTaxAmount = intIndex
            objDeclaration.Summary.TotalAmountPayable = 10 * intIndex
            objDeclaration.Update()
            Dim objPermit As New Permit(strJob, "CR1", "U1") With {.PermitNumber = "PN" & intIndex, .CertificateNumber = "PN" & intIndex}
            objPermit.Update()
            Dim objUpdate As New Update(strJob, "CR1", "U1", False) With {.UpdateIndicatorCode = "PRG", .UpdatePermitNumber = "PN" & intIndex}
            objUpdate.Update()
            Dim objMessage As New TradeNetMessage(strJob, "CR1", "U1", strMessageType, False) With {.MessageStatus = "S" & intIndex, .DateCreated = New Date(2024, 3, intIndex), .DateSubmitted = New Date(2024, 3, intIndex)}
            objMessage.Update()
            Dim objArgs As New List(Of Object) From {strJob, "CR1", "U1", strMessageType}
            If objType Is GetType(InPaymentUpdate) Then objArgs.Add("")
            Dim objLoaded As Object = Activator.CreateInstance(objType, objArgs.ToArray())
            objLoaded.LoadRecord(strJob, "CR1", "U1", strMessageType)
            objList.Add(objLoaded)
        Next
        Return objList
    End Function

    ''' <summary>Stores the company of CR1 (names "A &amp; B", "LINE 2", "LINE 3").</summary>
    Friend Shared Sub StoreCompany()
        DataAccess.Execute("INSERT INTO ttec_party (Company_CR_Number, Company_Name_1, Company_Name_2, Company_Name_3) VALUES (@CR, @Name1, @Name2, @Name3)",
            "CR", "CR1", "Name1", "A & B", "Name2", "LINE 2", "Name3", "LINE 3")
    End Sub

    ''' <summary>Parses a report file of the database directory.</summary>
    Friend Shared Function Report(ByVal strFile As String) As XElement
        Return XElement.Load(CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory() & strFile)
    End Function

    ''' <summary>
    ''' Both overloads: the company names of the CR number (empty for a CR number with none), the
    ''' date range (MinDate written empty), one message per permit and the totals summed.
    ''' </summary>
    <Fact>
    Public Sub GSTDutyWritesPermitsAndTotals()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            StoreCompany()
            ' The report takes a progress bar but never moves it.
            Dim objProgressbar As Windows.Forms.ToolStripProgressBar = Nothing
            GeneralReportXml.writeGSTDuty(Records(Of InPaymentPermits)("IPTPMT"), "CR1", "U1", "A1", New Date(2024, 3, 5), CalnoRix.Utilities.CalnoRixConstant.MinDate, objProgressbar)
            Dim xeRoot As XElement = Report("GSTDutyReport.xml")
            Assert.Equal(New String() {"A & B"}, PartWriterTests.Texts(xeRoot, "CompanyName1"))
            Assert.Equal("LINE 3", PartWriterTests.Texts(xeRoot, "CompanyName3")(0))
            Assert.Equal("5/3/2024", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
            Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateTo")(0))
            Assert.Equal(New String() {"J1", "J2"}, PartWriterTests.Texts(xeRoot, "JobNumber"))
            Assert.Equal(New String() {"IMPORTER 1", "IMPORTER 2"}, PartWriterTests.Texts(xeRoot, "ImporterPartyName1"))
            Assert.Equal("3.00", PartWriterTests.Texts(xeRoot, "GrandTotalGSTAmount")(0))
            Assert.Equal("30.00", PartWriterTests.Texts(xeRoot, "GrandTotalAmountPaid")(0))

            GeneralReportXml.writeGSTDuty(Records(Of InPaymentUpdatePermits)("IPTUPT"), "CR9", "U1", "A1", CalnoRix.Utilities.CalnoRixConstant.MinDate, New Date(2024, 12, 31), objProgressbar)
            xeRoot = Report("GSTDutyReport.xml")
            Assert.Equal("", PartWriterTests.Texts(xeRoot, "CompanyName1")(0))
            Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
            Assert.Equal("31/12/2024", PartWriterTests.Texts(xeRoot, "DateTo")(0))
            Assert.Equal(New String() {"PN1", "PN2"}, PartWriterTests.Texts(xeRoot, "PermitNumber"))
            Assert.Equal("3.00", PartWriterTests.Texts(xeRoot, "GrandTotalGSTAmount")(0))
        End Using
    End Sub

    ''' <summary>
    ''' The nine kinds: each writes the company names, its permits and their totals summed, and
    ''' empty name lines for a company whose lines are NULL.
    ''' </summary>
    <Fact>
    Public Sub SubmittedDeclarationWritesEachKind()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            StoreCompany()
            Dim dteMin As Date = CalnoRix.Utilities.CalnoRixConstant.MinDate
            Dim objKinds As New List(Of Action) From {
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of InPaymentPermits)("IPTPMT"), "CR1", "U1", "IPTPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of InPaymentUpdatePermits)("IPTUPT"), "CR1", "U1", "IPTUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of InNonPaymentPermits)("INPPMT"), "CR1", "U1", "INPPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of InNonPaymentUpdatePermits)("INPUPT"), "CR1", "U1", "INPUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of OutwardPermits)("OUTPMT"), "CR1", "U1", "OUTPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of OutwardUpdatePermits)("OUTUPT"), "CR1", "U1", "OUTUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of TranshipmentMovementPermits)("TNPPMT"), "CR1", "U1", "TNPPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of TranshipmentMovementUpdatePermits)("TNPUPT"), "CR1", "U1", "TNPUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Records(Of CertificateOfOriginApprovals)("COODCI"), "CR1", "U1", "COODCI", "BKT", dteMin, dteMin)}
            For Each objKind As Action In objKinds
                objKind()
                Dim xeRoot As XElement = Report("SubmittedDeclarationReport.xml")
                Assert.Equal("A & B", PartWriterTests.Texts(xeRoot, "CompanyName1")(0))
                Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
                Assert.Equal(New String() {"J1", "J2"}, PartWriterTests.Texts(xeRoot, "JobNumber"))
                Assert.Equal(New String() {"PN1", "PN2"}, PartWriterTests.Texts(xeRoot, "PermitNumber"))
                Assert.Equal("3.00", PartWriterTests.Texts(xeRoot, "GrandTotalGSTAmount")(0))
                Assert.Equal("30.00", PartWriterTests.Texts(xeRoot, "GrandTotalAmountPaid")(0))
            Next
            ' A company whose second and third name lines are NULL gets them written empty.
            DataAccess.Execute("UPDATE ttec_party SET Company_Name_2 = NULL, Company_Name_3 = NULL WHERE Company_CR_Number = @CR", "CR", "CR1")
            For Each objKind As Action In objKinds
                objKind()
                Dim xeRoot As XElement = Report("SubmittedDeclarationReport.xml")
                Assert.Equal("A & B||", PartWriterTests.Texts(xeRoot, "CompanyName1")(0) & "|" & PartWriterTests.Texts(xeRoot, "CompanyName2")(0) & "|" & PartWriterTests.Texts(xeRoot, "CompanyName3")(0))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The out tray lists the messages handed in; the permit condition search the permits, each
    ''' with the condition code searched.
    ''' </summary>
    <Fact>
    Public Sub OutTrayAndPermitConditionSearch()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            StoreCompany()
            Dim objPermits As InPaymentPermits = Records(Of InPaymentPermits)("IPTPMT")
            GeneralReportXml.writeOutTray(New TradeNetMessages("CR1", "U1", True), "CR1", "U1", "S", CalnoRix.Utilities.CalnoRixConstant.MinDate, CalnoRix.Utilities.CalnoRixConstant.MinDate)
            Dim xeRoot As XElement = Report("OutTrayReport.xml")
            Assert.Equal("LINE 2", PartWriterTests.Texts(xeRoot, "CompanyName2")(0))
            Assert.Equal(New String() {"J1", "J2"}, PartWriterTests.Texts(xeRoot, "JobNumber"))
            Assert.Equal(New String() {"IPTPMT", "IPTPMT"}, PartWriterTests.Texts(xeRoot, "MessageType"))

            GeneralReportXml.writePermitConditionSearchXML(objPermits, "CR1", "U1", "IPTPMT", "C01", CalnoRix.Utilities.CalnoRixConstant.MinDate, New Date(2024, 3, 5))
            xeRoot = Report("PermitConditionReport.xml")
            Assert.Equal("5/3/2024", PartWriterTests.Texts(xeRoot, "DateTo")(0))
            Assert.Equal(New String() {"PN1", "PN2"}, PartWriterTests.Texts(xeRoot, "PermitNumber"))
            Assert.Equal(New String() {"C01", "C01"}, PartWriterTests.Texts(xeRoot, "PermitConditionCode"))
        End Using
    End Sub

    ''' <summary>
    ''' The entries Write_Audit_Trail stored, with the company names read from the database of
    ''' either type.
    ''' </summary>
    <Fact>
    Public Sub AuditTrailOnBothDatabaseTypes()
        For Each strType As String In New String() {"SQLite", "SQLEXPRESS"}
            TestDatabase.Create(strType)
            Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
                StoreCompany()
                Dim objReports As New CalnoRix.Reports.Reports
                objReports.Write_Audit_Trail("CR1", "U1", "Declaration", "Saved")
                objReports.Write_Audit_Trail("CR1", "U1", "Permit", "Printed")
                GeneralReportXml.writeAuditTrail(New AuditTrails("CR1", "U1"), "CR1", "U1", CalnoRix.Utilities.CalnoRixConstant.MinDate, CalnoRix.Utilities.CalnoRixConstant.MinDate)
                Dim xeRoot As XElement = Report("AuditTrail.xml")
                Assert.Equal("A & B", PartWriterTests.Texts(xeRoot, "CompanyName1")(0))
                Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
                Assert.Equal(New String() {"Declaration", "Permit"}, PartWriterTests.Texts(xeRoot, "FunctionName"))
                Assert.Equal(New String() {"Saved", "Printed"}, PartWriterTests.Texts(xeRoot, "Action"))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The update report of one job (an approved update permit of each of the four kinds), and
    ''' of the messages handed in on either database type: a row per message of the eight update
    ''' types, the status looked up from the STATUS message when the update has none, the bar
    ''' stepped once per message, and a date range keeping only the messages dated in it.
    ''' </summary>
    <Fact>
    Public Sub UpdateReportOnBothDatabaseTypes()
        TestDatabase.Create()
        Dim xeRoot As XElement
        For Each strMessageType As String In New String() {"IPTUPD", "INPUPD", "OUTUPD", "TNPUPD"}
            Records(Of InPayments)(strMessageType.Replace("UPD", "UPT"))
            GeneralReportXml.WriteUpdateXML("J2", "CR1", "U1", strMessageType)
            xeRoot = Report("UpdateReport.xml")
            Assert.Equal("PN2", PartWriterTests.Texts(xeRoot, "PermitNo")(0))
            Assert.Equal("Approved", PartWriterTests.Texts(xeRoot, "Status")(0))
            Assert.Equal("20", PartWriterTests.Texts(xeRoot, "TOTAmtPaid")(0))
        Next

        For Each strType As String In New String() {"SQLite", "SQLEXPRESS"}
            TestDatabase.Create(strType)
            Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
                StoreCompany()
                For Each strMessageType As String In New String() {"IPTUPD", "IPTUPT", "INPUPD", "INPUPT", "OUTUPD", "OUTUPT", "TNPUPD", "TNPUPT"}
                    Records(Of InPayments)(strMessageType)
                Next
                Dim objStatus As New TradeNetMessage("J2", "CR1", "U1", "STATUS", False) With {.DocumentStatus = "R"}
                objStatus.Update()
                Dim objMessages As New TradeNetMessages("CR1", "U1", True)
                Dim objProgressbar As Windows.Forms.ToolStripProgressBar = New Windows.Forms.ToolStripProgressBar
                GeneralReportXml.WriteUpdateXML(objMessages, "CR1", "U1", "IPTUPD", CalnoRix.Utilities.CalnoRixConstant.MinDate, CalnoRix.Utilities.CalnoRixConstant.MinDate, objProgressbar)
                xeRoot = Report("UpdateReport.xml")
                Assert.Equal("LINE 3", PartWriterTests.Texts(xeRoot, "CompanyName3")(0))
                ' The STATUS message (made on MinDate) comes first, then J1's eight, then J2's.
                Dim strStatuses As String() = PartWriterTests.Texts(xeRoot, "Status")
                Assert.Equal(16, strStatuses.Length)
                Assert.Equal(New String() {"Pending", "Approved", "Rejected", "Approved"}, New String() {strStatuses(0), strStatuses(1), strStatuses(8), strStatuses(9)})
                Assert.Equal("Partial Refund (General)", PartWriterTests.Texts(xeRoot, "Update")(0))
                Assert.Equal(New String() {"10.00", "20.00"}, New String() {PartWriterTests.Texts(xeRoot, "TOTAmtPaid")(0), PartWriterTests.Texts(xeRoot, "TOTAmtPaid")(8)})
                Assert.Equal(17, objProgressbar.Value)

                ' Updates are kept by the date submitted, update permits by the approval date (none here).
                GeneralReportXml.WriteUpdateXML(objMessages, "CR1", "U1", "IPTUPD", New Date(2024, 3, 2), New Date(2024, 3, 2), New Windows.Forms.ToolStripProgressBar)
                Assert.Equal(New String() {"J2", "J2", "J2", "J2"}, PartWriterTests.Texts(Report("UpdateReport.xml"), "JobNumber"))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Each declaration list writes DeclarationReport.xml with a message per record handed in.
    ''' </summary>
    <Fact>
    Public Sub DeclarationListsWriteEachRecord()
        TestDatabase.Create()
        Dim objLists As New List(Of Action) From {
            Sub() GeneralReportXml.writeIPTDEC(Records(Of InPayments)("IPTDEC"), "CR1", "U1", "IPTDEC"),
            Sub() GeneralReportXml.writeIPTUPD(Records(Of InPaymentUpdates)("IPTUPD"), "CR1", "U1", "IPTUPD"),
            Sub() GeneralReportXml.writeIPTUPT(Records(Of InPaymentUpdatePermits)("IPTUPT"), "CR1", "U1", "IPTUPT"),
            Sub() GeneralReportXml.writeINPDEC(Records(Of InNonPayments)("INPDEC"), "CR1", "U1", "INPDEC"),
            Sub() GeneralReportXml.writeINPUPD(Records(Of InNonPaymentUpdates)("INPUPD"), "CR1", "U1", "INPUPD"),
            Sub() GeneralReportXml.writeTNPUPD(Records(Of TranshipmentMovementUpdates)("TNPUPD"), "CR1", "U1", "TNPUPD"),
            Sub() GeneralReportXml.writeTNPUPT(Records(Of TranshipmentMovementUpdatePermits)("TNPUPT"), "CR1", "U1", "TNPUPT"),
            Sub() GeneralReportXml.writeCOODEC(Records(Of CertificateOfOrigins)("COODEC"), "CR1", "U1", "COODEC"),
            Sub() GeneralReportXml.writeCOODCI(Records(Of CertificateOfOriginApprovals)("COODCI"), "CR1", "U1", "COODCI")}
        For Each objList As Action In objLists
            objList()
            Dim xeRoot As XElement = Report("DeclarationReport.xml")
            Assert.Equal(New String() {"J1", "J2"}, PartWriterTests.Texts(xeRoot, "JobNumber"))
            Assert.Equal(New String() {"IMPORTER 1", "IMPORTER 2"}, PartWriterTests.Texts(xeRoot, "Importer"))
            Assert.Equal(New String() {"S1", "S2"}, PartWriterTests.Texts(xeRoot, "MessageStatus"))
        Next
    End Sub
End Class
