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
    ''' permit PNn) and loads them as the permits of the list's item class.
    ''' </summary>
    Friend Shared Function Permits(Of L As {IList, New})(ByVal strMessageType As String) As L
        Dim objList As New L
        For intIndex As Integer = 1 To 2
            Dim strJob As String = "J" & intIndex
            Dim objDeclaration As New InPayment(strJob, "CR1", "U1", strMessageType)
            objDeclaration.Parties.Add(New Party With {.Type = "IM", .PartyName1 = "IMPORTER " & intIndex})
            objDeclaration.Summary.TotalGoodsServicesTaxAmount = intIndex
            objDeclaration.Summary.TotalAmountPayable = 10 * intIndex
            objDeclaration.Update()
            Dim objPermit As New Permit(strJob, "CR1", "U1") With {.PermitNumber = "PN" & intIndex, .CertificateNumber = "PN" & intIndex}
            objPermit.Update()
            Dim objLoaded As Object = Activator.CreateInstance(GetType(L).BaseType.GetGenericArguments()(0), strJob, "CR1", "U1", strMessageType)
            objLoaded.LoadRecord(strJob, "CR1", "U1")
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
            Dim objProgressbar As Windows.Forms.ToolStripProgressBar = Nothing
            GeneralReportXml.writeGSTDuty(Permits(Of InPaymentPermits)("IPTPMT"), "CR1", "U1", "A1", New Date(2024, 3, 5), CalnoRix.Utilities.CalnoRixConstant.MinDate, objProgressbar)
            Dim xeRoot As XElement = Report("GSTDutyReport.xml")
            Assert.Equal(New String() {"A & B"}, PartWriterTests.Texts(xeRoot, "CompanyName1"))
            Assert.Equal("LINE 3", PartWriterTests.Texts(xeRoot, "CompanyName3")(0))
            Assert.Equal("5/3/2024", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
            Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateTo")(0))
            Assert.Equal(New String() {"J1", "J2"}, PartWriterTests.Texts(xeRoot, "JobNumber"))
            Assert.Equal(New String() {"IMPORTER 1", "IMPORTER 2"}, PartWriterTests.Texts(xeRoot, "ImporterPartyName1"))
            Assert.Equal("3.00", PartWriterTests.Texts(xeRoot, "GrandTotalGSTAmount")(0))
            Assert.Equal("30.00", PartWriterTests.Texts(xeRoot, "GrandTotalAmountPaid")(0))

            GeneralReportXml.writeGSTDuty(Permits(Of InPaymentUpdatePermits)("IPTUPT"), "CR9", "U1", "A1", CalnoRix.Utilities.CalnoRixConstant.MinDate, New Date(2024, 12, 31), objProgressbar)
            xeRoot = Report("GSTDutyReport.xml")
            Assert.Equal("", PartWriterTests.Texts(xeRoot, "CompanyName1")(0))
            Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
            Assert.Equal("31/12/2024", PartWriterTests.Texts(xeRoot, "DateTo")(0))
            Assert.Equal(New String() {"PN1", "PN2"}, PartWriterTests.Texts(xeRoot, "PermitNumber"))
            Assert.Equal("3.00", PartWriterTests.Texts(xeRoot, "GrandTotalGSTAmount")(0))
        End Using
    End Sub

    ''' <summary>
    ''' The nine kinds: each writes the company names, its permits and, where it has them, totals.
    ''' </summary>
    <Fact>
    Public Sub SubmittedDeclarationWritesEachKind()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            StoreCompany()
            Dim dteMin As Date = CalnoRix.Utilities.CalnoRixConstant.MinDate
            Dim objKinds As New List(Of Action) From {
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of InPaymentPermits)("IPTPMT"), "CR1", "U1", "IPTPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of InPaymentUpdatePermits)("IPTUPT"), "CR1", "U1", "IPTUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of InNonPaymentPermits)("INPPMT"), "CR1", "U1", "INPPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of InNonPaymentUpdatePermits)("INPUPT"), "CR1", "U1", "INPUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of OutwardPermits)("OUTPMT"), "CR1", "U1", "OUTPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of OutwardUpdatePermits)("OUTUPT"), "CR1", "U1", "OUTUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of TranshipmentMovementPermits)("TNPPMT"), "CR1", "U1", "TNPPMT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of TranshipmentMovementUpdatePermits)("TNPUPT"), "CR1", "U1", "TNPUPT", "BKT", dteMin, dteMin),
                Sub() GeneralReportXml.writeSubmittedDeclaration(Permits(Of CertificateOfOriginApprovals)("COODCI"), "CR1", "U1", "COODCI", "BKT", dteMin, dteMin)}
            For Each objKind As Action In objKinds
                objKind()
                Dim xeRoot As XElement = Report("SubmittedDeclarationReport.xml")
                Assert.Equal("A & B", PartWriterTests.Texts(xeRoot, "CompanyName1")(0))
                Assert.Equal("", PartWriterTests.Texts(xeRoot, "DateFrom")(0))
                Assert.Equal(New String() {"J1", "J2"}, PartWriterTests.Texts(xeRoot, "JobNumber"))
                Dim strNumbers As String() = PartWriterTests.Texts(xeRoot, "PermitNumber")
                If strNumbers.Length = 0 Then strNumbers = PartWriterTests.Texts(xeRoot, "CertificateNumber")
                Assert.Equal(New String() {"PN1", "PN2"}, strNumbers)
                Dim strTotals As String() = PartWriterTests.Texts(xeRoot, "GrandTotalGSTAmount")
                If strTotals.Length > 0 Then Assert.Equal("3.00", strTotals(0))
            Next
        End Using
    End Sub
End Class
