Imports System.Xml.Linq
Imports System.Windows.Forms
Imports CalnoRix.Utilities
Imports TradEPermit.UC

''' <summary>
''' The in-tray reports, run as the product runs them: on SQL Server (the stand-in), given the
''' records loaded from the database and a progress bar; the file they write read back.
''' </summary>
Public Class InTrayReportTests
    Private Const CR As String = "CR1"
    Private Const USR As String = "U1"

    ''' <summary>
    ''' Stores a received job of the type: its declaration (importer, inward vessel), its permit
    ''' P[job] (certificate C[job]) approved on 5 March 2024, its update part with the indicator
    ''' and its message (status "R", document status A, submitted on 4 March 2024).
    ''' </summary>
    Private Shared Sub storePermit(ByVal strJob As String, ByVal strType As String)
        Dim objDeclaration As New InPayment(strJob, CR, USR, strType)
        objDeclaration.Header.DeclarationType = "BKT"
        objDeclaration.Header.MessageReference = "REF" & strJob
        objDeclaration.Parties.Add(New Party With {.Type = "IM", .PartyName1 = "IMP & " & strJob})
        objDeclaration.Transports.Add(New Transport With {.Direction = "IN", .VesselName = "SEA STAR"})
        objDeclaration.Summary.TotalGoodsServicesTaxAmount = 7
        objDeclaration.Update()
        Dim objPermit As New Permit(strJob, CR, USR) With {.PermitNumber = "P" & strJob, .CertificateNumber = "C" & strJob, .PermitApprovalDate = New Date(2024, 3, 5)}
        objPermit.Update()
        Dim objUpdate As New Update(strJob, CR, USR, False) With {.UpdateIndicatorCode = "PRG"}
        objUpdate.Update()
        Dim objMessage As New TradeNetMessage(strJob, CR, USR, strType, False) With {.MessageStatus = "R", .DocumentStatus = "A", .DateSubmitted = New Date(2024, 3, 4), .DateReceived = New Date(2024, 3, 6)}
        objMessage.Update()
    End Sub

    ''' <summary>
    ''' Stores a received reply of the job: an approval (STATUS, document status A), a rejection
    ''' (STATUS, R), an error (ERRORM) or a fee of 2.5 (FEEMSG), with its message.
    ''' </summary>
    Private Shared Sub storeReply(ByVal strJob As String, ByVal strKind As String)
        Dim objReply As Object
        Select Case strKind
            Case "STATUSA"
                objReply = New ApprovalMessage(strJob, CR, USR)
            Case "STATUSR"
                objReply = New RejectionMessage(strJob, CR, USR)
            Case "ERRORM"
                objReply = New ErrorMessage(strJob, CR, USR)
            Case Else
                objReply = New FeeMessage(strJob, CR, USR)
                objReply.Permit.PermitNumber = "P" & strJob
                objReply.FeeMessageDetail.FeeAmount = 2.5D
        End Select
        Dim strType As String = If(strKind.StartsWith("STATUS"), "STATUS", strKind)
        objReply.Header.MessageType = strType
        objReply.Update()
        Dim objMessage As New TradeNetMessage(strJob, CR, USR, strType, False) With {.MessageStatus = "R", .DocumentStatus = strKind.Substring(strKind.Length - 1), .DateReceived = New Date(2024, 3, 6)}
        objMessage.Update()
    End Sub

    ''' <summary>Loads the jobs into the list the report of the kind takes, as the product does.</summary>
    Private Shared Function loaded(ByVal typList As Type, ByVal strType As String, ByVal ParamArray strJobs() As String) As Object
        Dim objList As Object = Activator.CreateInstance(typList)
        For Each strJob As String In strJobs
            Dim objItem As Object
            If typList Is GetType(FeeMessages) Then
                objItem = New FeeMessage(strJob, CR, USR)
                objItem.LoadRecord(strJob, CR, USR)
            ElseIf strType.StartsWith("STATUS") Then
                objItem = Activator.CreateInstance(typList.BaseType.GetGenericArguments()(0), strJob, CR, USR, "STATUS")
                objItem.LoadRecord(strJob, CR, USR, "STATUS", strType.Substring(6))
            Else
                objItem = Activator.CreateInstance(typList.BaseType.GetGenericArguments()(0), strJob, CR, USR, strType)
                objItem.LoadRecord(strJob, CR, USR, strType)
            End If
            objList.Add(objItem)
        Next
        Return objList
    End Function

    ''' <summary>A progress bar stepping by one.</summary>
    Private Shared Function ProgressBar() As ToolStripProgressBar
        Return New ToolStripProgressBar With {.Step = 1}
    End Function

    ''' <summary>Runs the in-tray report of the kind on the list; the bar must step once per record.</summary>
    Private Shared Function report(ByVal strKind As String, ByVal objList As Object) As XElement
        Dim objBar As ToolStripProgressBar = ProgressBar()
        Dim objArguments() As Object = {objList, CR, USR, strKind, CalnoRixConstant.MinDate, CalnoRixConstant.MinDate, objBar}
        GetType(CreateXML.GeneralReportXml).GetMethod("writeInTray" & strKind).Invoke(Nothing, objArguments)
        Assert.Equal(objList.Count, objBar.Value)
        Return XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml")
    End Function

    ''' <summary>The values of the element in each entry, joined by "|".</summary>
    Private Shared Function values(ByVal xeRoot As XElement, ByVal strName As String) As String
        Return String.Join("|", xeRoot.Elements().Select(Function(x) x.Element(strName).Value.Trim()))
    End Function

    ''' <summary>
    ''' Each permit report writes one entry per permit in the list: the job, the permit number
    ''' (a certificate's number for COODCI), the importer, the update indicator's label (its code
    ''' for the full refund report).
    ''' </summary>
    <Fact>
    Public Sub PermitReportsWriteEachPermit()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            Dim objKinds()() As Object = {New Object() {"IPTPMT", GetType(InPaymentPermits), ""}, New Object() {"IPTUPT", GetType(InPaymentUpdatePermits), "Partial Refund (General)"},
                New Object() {"IPTUPTFRF", GetType(InPaymentUpdatePermits), "PRG"}, New Object() {"INPPMT", GetType(InNonPaymentPermits), ""},
                New Object() {"INPUPT", GetType(InNonPaymentUpdatePermits), "Partial Refund (General)"}, New Object() {"OUTPMT", GetType(OutwardPermits), ""},
                New Object() {"OUTUPT", GetType(OutwardUpdatePermits), "Partial Refund (General)"}, New Object() {"TNPPMT", GetType(TranshipmentMovementPermits), ""},
                New Object() {"TNPUPT", GetType(TranshipmentMovementUpdatePermits), "Partial Refund (General)"}, New Object() {"COODCI", GetType(CertificateOfOriginApprovals), ""}}
            For Each objKind As Object() In objKinds
                Dim strType As String = CStr(objKind(0)).Substring(0, 6)
                storePermit("J1", strType)
                storePermit("J2", strType)
                Dim xeRoot As XElement = report(CStr(objKind(0)), loaded(CType(objKind(1), Type), strType, "J1", "J2"))
                Assert.Equal("J1|J2", values(xeRoot, "JobNumber"))
                Assert.Equal(If(strType = "COODCI", "CJ1|CJ2", "PJ1|PJ2"), values(xeRoot, "PermitNo"))
                Assert.Equal(objKind(2) & "|" & objKind(2), values(xeRoot, "UpdateIndicator"))
                If strType <> "COODCI" Then Assert.Equal("IMP & J1|IMP & J2", values(xeRoot, "Importer"))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each reply report writes one entry per reply in the list, with the status its kind gives;
    ''' the fee report its amount.
    ''' </summary>
    <Fact>
    Public Sub ReplyReportsWriteEachReply()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            Dim objKinds()() As Object = {New Object() {"STATUSA", GetType(ApprovalMessages), "Approved"}, New Object() {"STATUSR", GetType(RejectionMessages), "Rejected"},
                New Object() {"ERRORM", GetType(ErrorMessages), "ERRORM"}, New Object() {"FEEMSG", GetType(FeeMessages), "Approved"}}
            For Each objKind As Object() In objKinds
                storeReply("J1", CStr(objKind(0)))
                storeReply("J2", CStr(objKind(0)))
                Dim xeRoot As XElement = report(CStr(objKind(0)), loaded(CType(objKind(1), Type), CStr(objKind(0)), "J1", "J2"))
                Assert.Equal("J1|J2", values(xeRoot, "JobNumber"))
                Assert.Equal(objKind(2) & "|" & objKind(2), values(xeRoot, "Status"))
                If objKind(0) = "FEEMSG" Then Assert.Equal("2.5|2.5", values(xeRoot, "FeeAmount"))
            Next
        End Using
    End Sub

    ''' <summary>The kinds of message the single-message reports take, each stored as job [kind].</summary>
    Private Shared ReadOnly mstrKinds() As String = {"IPTDEC", "IPTUPD", "INPDEC", "INPUPD", "TNPDEC", "TNPUPD", "OUTDEC", "OUTUPD", "COODEC",
        "IPTPMT", "IPTUPT", "INPPMT", "INPUPT", "TNPPMT", "TNPUPT", "OUTPMT", "OUTUPT", "COODCI", "STATUSA", "STATUSR", "ERRORM", "FEEMSG"}

    ''' <summary>Stores a received job of each kind (from the first kind given) and returns its message, loaded.</summary>
    Private Shared Function storeKinds(ByVal intFirst As Integer) As List(Of TradeNetMessage)
        Dim lstMessages As New List(Of TradeNetMessage)
        For intKind As Integer = intFirst To mstrKinds.Length - 1
            Dim strKind As String = mstrKinds(intKind)
            If intKind < 18 Then storePermit(strKind, strKind) Else storeReply(strKind, strKind)
            lstMessages.Add(New TradeNetMessage(strKind, CR, USR, If(strKind.StartsWith("STATUS"), "STATUS", strKind), True))
        Next
        Return lstMessages
    End Function

    ''' <summary>The job, message type and permit number of each entry, with "/" between entries.</summary>
    Private Shared Function entries(ByVal xeRoot As XElement, ByVal strPermitElement As String) As String
        Return String.Join("/", xeRoot.Elements().Select(Function(x) x.Element("JobNumber").Value & "|" & x.Element("MessageType").Value & "|" & x.Element(strPermitElement).Value))
    End Function

    ''' <summary>The entries expected of the kinds: the job, the type, the permit number of a permit.</summary>
    Private Shared Function expected(ByVal intFirst As Integer) As String
        Dim lstEntries As New List(Of String)
        For intKind As Integer = intFirst To mstrKinds.Length - 1
            Dim strKind As String = mstrKinds(intKind)
            lstEntries.Add(strKind & "|" & If(strKind.StartsWith("STATUS"), "STATUS", strKind) & "|" & If(strKind = "COODCI", "C", If(intKind >= 9 And intKind < 18 Or strKind = "FEEMSG", "P", "")) & If(intKind >= 9 And intKind < 18 Or strKind = "FEEMSG", strKind, ""))
        Next
        Return String.Join("/", lstEntries)
    End Function

    ''' <summary>
    ''' The report of all messages writes an entry for each received permit and reply, and none for
    ''' a declaration or a status reply not received; the bar steps once per message.
    ''' </summary>
    <Fact>
    Public Sub AllReportWritesEachReceivedPermitAndReply()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            storePermit("IPTDEC", "IPTDEC")
            storeKinds(9)
            Dim objSent As New TradeNetMessage("J0", CR, USR, "STATUS", False) With {.MessageStatus = "S"}
            objSent.Update()
            Dim objMessages As New TradeNetMessages(CR, USR, True)
            Dim objBar As ToolStripProgressBar = ProgressBar()
            CreateXML.GeneralReportXml.WriteInTrayXMLALL(objMessages, CR, USR, "", CalnoRixConstant.MinDate, CalnoRixConstant.MinDate, objBar)
            Assert.Equal(15, objBar.Value)
            Dim xeRoot As XElement = XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "InTrayReport.xml")
            Assert.Equal(expected(9), entries(xeRoot, "PermitNo"))
            Assert.Equal("Approved|Approved|Approved|Approved|Approved|Approved|Approved|Approved|Approved|Approved|Rejected|ERRORM|Approved", values(xeRoot, "Status"))
        End Using
    End Sub

    ''' <summary>
    ''' The status file of one message holds its entry, whatever its kind; a failure reaches the
    ''' caller.
    ''' </summary>
    <Fact>
    Public Sub SentReportWritesTheMessage()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            Dim lstEntries As New List(Of String)
            For Each objMessage As TradeNetMessage In storeKinds(0)
                CreateXML.GeneralReportXml.WriteInTrayXML_Sent(objMessage, CR, USR, "", CalnoRixConstant.MinDate, CalnoRixConstant.MinDate)
                lstEntries.Add(entries(XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "FENTERIAPermitStatusData.xml"), "PermitNumber"))
            Next
            ' The approval of a certificate writes no permit number here.
            Assert.Equal(expected(0).Replace("COODCI|CCOODCI", "COODCI|"), String.Join("/", lstEntries))
            ' A status file that cannot be written fails the call.
            Dim strFile As String = CalnoRixRegReader.getDatabaseDirectory() & "FENTERIAPermitStatusData.xml"
            IO.File.Delete(strFile)
            IO.Directory.CreateDirectory(strFile)
            Assert.ThrowsAny(Of Exception)(Sub() CreateXML.GeneralReportXml.WriteInTrayXML_Sent(New TradeNetMessage("J0", CR, USR, "STATUS", False), CR, USR, "", CalnoRixConstant.MinDate, CalnoRixConstant.MinDate))
        End Using
    End Sub

    ''' <summary>The shipped status file, put in the database directory, gains one entry per message.</summary>
    <Fact>
    Public Sub AppendReportAddsEachMessage()
        Dim strFolder As String = TestDatabase.Create("SQLEXPRESS")
        IO.File.Copy(IO.Path.Combine(Application.StartupPath, "Database", "MHXPermitStatusData.xml"), strFolder & "MHXPermitStatusData.xml")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            For Each objMessage As TradeNetMessage In storeKinds(0)
                CreateXML.GeneralReportXml.WriteInTrayXMLAppend(objMessage, CR, USR, "", CalnoRixConstant.MinDate, CalnoRixConstant.MinDate)
            Next
            Assert.Equal(expected(0), entries(XElement.Load(strFolder & "MHXPermitStatusData.xml"), "PermitNumber"))
        End Using
    End Sub

    ''' <summary>The search report writes each permit of the list with its totals.</summary>
    <Fact>
    Public Sub SearchReportWritesEachPermit()
        TestDatabase.Create("SQLEXPRESS")
        Using objServer As SqlServerStandIn = SqlServerStandIn.Start()
            storePermit("J1", "IPTUPT")
            storePermit("J2", "IPTUPT")
            Dim objBar As ToolStripProgressBar = ProgressBar()
            CreateXML.GeneralReportXml.writeInTraySearchXML(loaded(GetType(InPaymentUpdatePermits), "IPTUPT", "J1", "J2"), CR, USR, "IPTUPT", "BKT", CalnoRixConstant.MinDate, CalnoRixConstant.MinDate, objBar)
            Assert.Equal(2, objBar.Value)
            Dim xeRoot As XElement = XElement.Load(CalnoRixRegReader.getDatabaseDirectory() & "SubmittedDeclarationReport.xml")
            Assert.Equal("J1|J2", values(xeRoot, "JobNumber"))
            Assert.Equal("PJ1|PJ2", values(xeRoot, "PermitNumber"))
            Assert.Equal("IMP & J1|IMP & J2", values(xeRoot, "ImporterPartyName"))
            Assert.Equal("7.00|7.00", values(xeRoot, "TotalGST"))
        End Using
    End Sub
End Class
