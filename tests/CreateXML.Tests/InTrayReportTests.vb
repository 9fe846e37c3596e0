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
    ''' and its message (status "R", document status given).
    ''' </summary>
    Private Shared Sub storePermit(ByVal strJob As String, ByVal strType As String, Optional ByVal strIndicator As String = "PRG", Optional ByVal strDocumentStatus As String = "A")
        Dim objDeclaration As New InPayment(strJob, CR, USR, strType)
        objDeclaration.Header.DeclarationType = "BKT"
        objDeclaration.Header.MessageReference = "REF" & strJob
        objDeclaration.Parties.Add(New Party With {.Type = "IM", .PartyName1 = "IMP & " & strJob})
        objDeclaration.Transports.Add(New Transport With {.Direction = "IN", .VesselName = "SEA STAR"})
        objDeclaration.Update()
        Dim objPermit As New Permit(strJob, CR, USR) With {.PermitNumber = "P" & strJob, .CertificateNumber = "C" & strJob, .PermitApprovalDate = New Date(2024, 3, 5)}
        objPermit.Update()
        Dim objUpdate As New Update(strJob, CR, USR, False) With {.UpdateIndicatorCode = strIndicator}
        objUpdate.Update()
        Dim objMessage As New TradeNetMessage(strJob, CR, USR, strType, False) With {.MessageStatus = "R", .DocumentStatus = strDocumentStatus, .DateReceived = New Date(2024, 3, 6)}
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

    ''' <summary>
    ''' A progress bar stepping by one. Mono's Windows Forms open an X display to make any control,
    ''' so the bar and its ProgressBar are made without their constructors: Maximum, Step, Value
    ''' and PerformStep need no window.
    ''' </summary>
    Public Shared Function ProgressBar() As ToolStripProgressBar
        Dim objBar As ToolStripProgressBar = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ToolStripProgressBar)), ToolStripProgressBar)
        GetType(ToolStripControlHost).GetField("control", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(objBar, Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Windows.Forms.ProgressBar)))
        objBar.Step = 1
        Return objBar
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
End Class
