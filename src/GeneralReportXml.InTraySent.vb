Imports System.Text
Imports System.Data.SqlClient
Imports System.IO
Imports TradEPermit.UC
Imports CalnoRix.Utilities

Partial Public Class GeneralReportXml
    ''' <summary>
    ''' Writes a small XML file for one message, with the root NewTradenetResponse holding at most
    ''' one TradeNetMessage element. The message type picks which record class is loaded. The result
    ''' always goes to the same file in the database folder.
    ''' </summary>
    Public Shared Sub WriteInTrayXML_Sent(ByVal objTradeNetMessage As TradEPermit.UC.TradeNetMessage _
                      , ByVal strCompanyCRNumber As String _
                      , ByVal strUserID As String _
                      , ByVal strSelectedMessageStatus As String _
                      , ByVal dteSubmittedFrom As Date _
                      , ByVal dteSubmittedTo As Date _
                      )
        Dim cmd As SqlCommand
        Dim cnn As SqlConnection
        Dim cnnstring As String
        Dim strJobNumber As String = ""
        Dim strCRNumber As String = ""
        Dim strDesc As String = ""
        Dim strStatus As String = ""
        Dim strDocumentStatus As String = "Not Approved"
        Dim strCurDocumentStatus As String = "Not Approved"
        Dim strVesselName As String = ""
        Dim strCurDeclarationType As String = ""
        Dim strCurStartTime As String = ""
        Dim strPortOfDischarge As String = ""
        Dim strCurVesselName As String = ""
        Dim strCurImporterName As String = ""
        Dim strCurExporterName As String = ""
        Dim i As Integer = 0
        Dim strColumn As String = ""
        Dim strType As String = ""
        Dim strMessageType As String = ""
        Dim sbResult As New System.Text.StringBuilder
        Dim strTemp As String = ""
        Dim strOutFolder As String = ""
        ' Assigned only once the XML string is complete and the old file is gone. Its Close call
        ' right after Write is what pushes the text to disk.
        Dim outFile As StreamWriter

        ' The connection string and, further down, the output folder both come from
        ' CalnoRixRegReader, so where this method reads from and where it writes to both depend on
        ' that helper's settings. The two literal arguments are passed as they stand.
        cnnstring = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        ' SqlConnection parses the connection string when it is constructed, so a malformed string
        ' throws here, before the Try. In that case there is no open connection, the Finally block
        ' never runs, and the output file is not touched.
        cnn = New SqlConnection(cnnstring)
        ' A bare command with no command text. Inside the Try it receives the connection and a
        ' timeout.
        cmd = New SqlCommand
        Dim strFlightNumber As String = ""
        ' sbXML holds the whole document in memory. Nothing reaches disk until the root is closed
        ' and the string is finished, which is why an early exception leaves the previous file as
        ' it was.
        Dim sbXML As New StringBuilder
        ' Opening the connection, loading the record and writing the file all share this Try. Any
        ' exception is passed on to the caller, after the Finally block closes the connection.
        Try
            ' Opening is the first step in the Try. If the server cannot be reached, the method
            ' throws before any record object is built or the old file is deleted, and the Finally
            ' block then calls Close on the unopened connection.
            cnn.Open()
            ' Attaches the now open connection to the command; a SqlCommand needs its Connection
            ' set before it can be executed.
            cmd.Connection = cnn
            ' CommandTimeout is in seconds, so commands on cmd may run for two minutes before
            ' timing out.
            cmd.CommandTimeout = 120
            ' Starts as the raw type and changes only for the two STATUS cases below.
            strMessageType = objTradeNetMessage.MessageType
            ' STATUS becomes STATUSA or STATUSR only when MessageStatus is "R" and DocumentStatus
            ' is "A" or "R". Any other STATUS combination keeps the plain type, which no Case
            ' matches, so the file holds only the empty root. VB And evaluates all three
            ' comparisons every time.
            If objTradeNetMessage.MessageType = "STATUS" And objTradeNetMessage.MessageStatus = "R" And objTradeNetMessage.DocumentStatus = "A" Then
                ' Worked case: MessageType "STATUS", MessageStatus "R" and DocumentStatus "A" make
                ' this first test true, so strMessageType becomes "STATUSA" and the ElseIf is not
                ' tried. The Select below then runs the branch that writes the fixed word
                ' "Approved".
                strMessageType = "STATUSA"
            ElseIf objTradeNetMessage.MessageType = "STATUS" And objTradeNetMessage.MessageStatus = "R" And objTradeNetMessage.DocumentStatus = "R" Then
                ' Worked case: "STATUS", "R", "R" fails the first test on DocumentStatus and
                ' passes this one, giving "STATUSR". With "STATUS", "A", "R" both tests fail on
                ' MessageStatus, so strMessageType stays "STATUS" and the file ends up holding
                ' only the root pair. Types other than STATUS never reach either assignment.
                strMessageType = "STATUSR"
            End If
            ' The root is opened before the Select and closed after it, so the file always has the
            ' root pair even when no branch matches.
            sbXML.Append("<NewTradenetResponse>")

            ' Exactly one branch runs and adds at most one TradeNetMessage element. Types with no
            ' Case, and permit types whose status is not "R", leave the output as
            ' <NewTradenetResponse></NewTradenetResponse>.
            Select Case strMessageType
                ' Declaration branch. Each declaration and update branch has the same shape: build
                ' the record object, call LoadRecord with the incoming job number, CR number and
                ' user ID plus the branch's own type code, then append one TradeNetMessage element
                ' with twelve children in a fixed order. None of these branches checks the
                ' incoming MessageStatus.
                Case "IPTDEC"
                    ' Constructed and then loaded with the same job number, CR number and user ID.
                    ' The header properties are read only after LoadRecord returns.
                    Dim objInPayment As New InPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                    ' The type code passed here matches the Case label. If LoadRecord throws, only
                    ' the root's opening tag has been appended, and the Catch rethrows before the
                    ' old file is deleted.
                    objInPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                    ' Opened here and closed after OutVesselFlightNumber. Every Append in between
                    ' has to succeed; if one throws, the half-built string is dropped and never
                    ' written.
                    sbXML.Append("<TradeNetMessage>")
                    ' Job number, message type, dates, statuses and permit number are appended as
                    ' they are. Only the five name fields go through the & " ' < > replacements.
                    sbXML.Append("<JobNumber>" & objInPayment.HeaderJobNumber & "</JobNumber>")
                    ' The & operator treats a Nothing string as empty. A missing job number or
                    ' message type therefore still gives an empty element such as
                    ' <MessageType></MessageType> and no exception. The name fields below differ,
                    ' because their Replace call needs a string that is not Nothing.
                    sbXML.Append("<MessageType>" & objInPayment.HeaderMessageType & "</MessageType>")
                    ' DateSubmitted is read from the record's own TradeNetMessage, which
                    ' LoadRecord filled in, not from the objTradeNetMessage passed to this method.
                    ' Whatever its type, & turns it into text through VB's own conversion, so that
                    ' conversion sets the format written to the file.
                    sbXML.Append("<DateSubmitted>" & objInPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    ' Declaration branches write DateReceived and PermitNumber empty; only the
                    ' permit branches further down fill them.
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    ' PermitNumber is written as an empty pair instead of being left out. Every
                    ' branch therefore emits this element, whether or not it has a value.
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    ' DocumentStatus and MessageStatus are copied from the loaded record as
                    ' stored, with no escaping. They are not the incoming values that chose this
                    ' branch, and the two sets can differ.
                    sbXML.Append("<DocumentStatus>" & objInPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objInPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    ' Ampersand is replaced first so the entities added by the later replacements
                    ' are not escaped again. Example: "A&B <Co>" becomes "A&amp;B &lt;Co&gt;". If
                    ' & were handled last, the same input would end as "A&amp;B
                    ' &amp;lt;Co&amp;gt;". Trim runs on the result, which matches trimming first
                    ' because the replacements add no whitespace. If the property is Nothing,
                    ' Replace throws and control jumps to the Catch before the file is touched.
                    strTemp = objInPayment.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    ' The doubled quote in the VB literal is a single double-quote character.
                    ' Example: a type text of Box "A" becomes Box &quot;A&quot;. The & inside each
                    ' new entity stays as it is, because the & pass has already run.
                    strTemp = strTemp.Replace("""", "&quot;")
                    ' Example: Ship's Stores becomes Ship&apos;s Stores. XML does not require
                    ' quotes or apostrophes to be escaped in element text, but a parser still
                    ' reads these entities back as the original characters.
                    strTemp = strTemp.Replace("'", "&apos;")
                    ' Example: a<b becomes a&lt;b. Without this step a reader would take the < as
                    ' the start of a tag and reject the whole file.
                    strTemp = strTemp.Replace("<", "&lt;")
                    ' A lone > is legal in element text, so this step only changes how the text is
                    ' spelled; a&gt;b still reads back as a>b.
                    strTemp = strTemp.Replace(">", "&gt;")
                    ' strTemp is reused for each name field in turn, so each escape chain must
                    ' finish before its own Append and before the next field overwrites it.
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    ' Same escape sequence for every name field in every branch below; each one
                    ' keeps & first.
                    strTemp = objInPayment.HeaderImporterName.Replace("&", "&amp;").Trim()
                    ' Same chain as for DeclarationType. An empty importer gives
                    ' <Importer></Importer>; only a value of Nothing makes Replace throw.
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    ' Example: an importer of "  Acme & Sons  " becomes Acme &amp; Sons. The &
                    ' pass runs first, then Trim removes the outer spaces, and spaces inside the
                    ' name are kept.
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    ' If the exporter name is Nothing, this line throws even though Importer has
                    ' already been appended. The partly built string is then dropped by the
                    ' rethrow, and the old file stays in place.
                    strTemp = objInPayment.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    ' Inbound vessel name, escaped in the same five steps. The outbound name
                    ' follows with the same steps.
                    strTemp = objInPayment.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    ' The element name covers vessel or flight, but its value is
                    ' HeaderInVesselName.
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    ' OutVesselFlightNumber is the last child in every declaration and update
                    ' branch, so the closing TradeNetMessage tag comes right after it.
                    strTemp = objInPayment.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    ' Worked example for this branch: job J1, type IPTDEC and importer A&B produce
                    ' <TradeNetMessage><JobNumber>J1</JobNumber><MessageType>IPTDEC</MessageType>…<Importer>A&amp;B</Importer>…</TradeNetMessage>,
                    ' with the date and status children in between in the order written above.
                    sbXML.Append("</TradeNetMessage>")
                    ' Only drops the local reference. The variable is declared inside this Case
                    ' block, so its scope would end at the next Case label anyway.
                    objInPayment = Nothing
                ' Payment update branch. Its constructor takes a fifth argument, passed as an
                ' empty string, while LoadRecord keeps the four-argument form. Its dates and
                ' statuses come through a linked InPayment object, not from a TradeNetMessage on
                ' the update object itself.
                Case "IPTUPD"
                    Dim objInPaymentUpdate As New InPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD", "")
                    ' The date and status lines below read through objInPaymentUpdate.InPayment.
                    ' If that property is Nothing after this call returns, those lines throw a
                    ' NullReferenceException, which the Catch rethrows.
                    objInPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD")
                    sbXML.Append("<TradeNetMessage>")
                    ' Job number and message type still come from the update's own header. One
                    ' element therefore mixes two sources: header fields from the update, and
                    ' dates and statuses from the linked InPayment.
                    sbXML.Append("<JobNumber>" & objInPaymentUpdate.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objInPaymentUpdate.HeaderMessageType & "</MessageType>")
                    ' Dates and statuses for an update are read through its linked InPayment
                    ' record, not from the update object.
                    sbXML.Append("<DateSubmitted>" & objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    ' As in every declaration branch, update branches leave DateReceived and
                    ' PermitNumber empty. DateReceived is filled only by the permit, certificate
                    ' approval, status and fee branches.
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objInPaymentUpdate.InPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objInPaymentUpdate.InPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    ' DeclarationType and the four names after it come from the update's own
                    ' header, not from the linked InPayment.
                    strTemp = objInPaymentUpdate.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objInPaymentUpdate.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objInPaymentUpdate.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objInPaymentUpdate.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objInPaymentUpdate.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    ' Same closing steps as the declaration branch: end the TradeNetMessage
                    ' element, then drop the local reference.
                    sbXML.Append("</TradeNetMessage>")
                    objInPaymentUpdate = Nothing
                ' Non-payment declaration, handled the same way as IPTDEC: dates and statuses from
                ' its own TradeNetMessage, everything else from its own header, and DateReceived
                ' and PermitNumber left empty.
                Case "INPDEC"
                    ' Like the other declaration constructors, this one takes four arguments, one
                    ' fewer than InPaymentUpdate.
                    Dim objInNonPayment As New InNonPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                    objInNonPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                    sbXML.Append("<TradeNetMessage>")
                    ' The file shows the job number from the loaded header, not
                    ' objTradeNetMessage.JobNumber, even though the latter was used to find the
                    ' record.
                    sbXML.Append("<JobNumber>" & objInNonPayment.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objInNonPayment.HeaderMessageType & "</MessageType>")
                    sbXML.Append("<DateSubmitted>" & objInNonPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objInNonPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objInNonPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    ' The five name fields of this record pass through the same escape chain. For
                    ' example, a declaration type of Import > 1 is written as Import &gt; 1.
                    strTemp = objInNonPayment.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objInNonPayment.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objInNonPayment.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objInNonPayment.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objInNonPayment.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objInNonPayment = Nothing
                ' Non-payment update. Dates and statuses are read through the linked InNonPayment
                ' object, the same split of sources as in the payment update branch, and its
                ' constructor takes four arguments.
                Case "INPUPD"
                    Dim objInNonPaymentUpdate As New InNonPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                    objInNonPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objInNonPaymentUpdate.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objInNonPaymentUpdate.HeaderMessageType & "</MessageType>")
                    ' If InNonPayment is Nothing after LoadRecord, this line throws a
                    ' NullReferenceException. The Catch rethrows it before the old file is
                    ' deleted.
                    sbXML.Append("<DateSubmitted>" & objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objInNonPaymentUpdate.InNonPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    ' Header fields such as DeclarationType still come from the update object
                    ' itself.
                    strTemp = objInNonPaymentUpdate.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objInNonPaymentUpdate.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objInNonPaymentUpdate.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objInNonPaymentUpdate.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objInNonPaymentUpdate.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objInNonPaymentUpdate = Nothing
                ' Transhipment declaration. It follows the declaration shape and reads dates and
                ' statuses from its own TradeNetMessage.
                Case "TNPDEC"
                    Dim objTranshipmentMovement As New TranshipmentMovement(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                    objTranshipmentMovement.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objTranshipmentMovement.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objTranshipmentMovement.HeaderMessageType & "</MessageType>")
                    ' The submitted date comes from this record's TradeNetMessage, which
                    ' LoadRecord with "TNPDEC" filled in.
                    sbXML.Append("<DateSubmitted>" & objTranshipmentMovement.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objTranshipmentMovement.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objTranshipmentMovement.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    strTemp = objTranshipmentMovement.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objTranshipmentMovement.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objTranshipmentMovement.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objTranshipmentMovement.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objTranshipmentMovement.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objTranshipmentMovement = Nothing
                ' Transhipment update. Dates and statuses are read through the linked
                ' TranshipmentMovement object, while job number, type and names come from the
                ' update's header.
                Case "TNPUPD"
                    Dim objTranshipmentMovementUpdate As New TranshipmentMovementUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")
                    objTranshipmentMovementUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objTranshipmentMovementUpdate.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objTranshipmentMovementUpdate.HeaderMessageType & "</MessageType>")
                    ' This line reads two levels deep, through TranshipmentMovement and then
                    ' TradeNetMessage; either one being Nothing makes it throw.
                    sbXML.Append("<DateSubmitted>" & objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    strTemp = objTranshipmentMovementUpdate.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objTranshipmentMovementUpdate.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objTranshipmentMovementUpdate.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objTranshipmentMovementUpdate.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objTranshipmentMovementUpdate.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objTranshipmentMovementUpdate = Nothing
                ' Outward declaration. It has the same shape, and its DateReceived and
                ' PermitNumber stay empty like every declaration branch.
                Case "OUTDEC"
                    Dim objOutward As New Outward(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                    objOutward.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objOutward.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objOutward.HeaderMessageType & "</MessageType>")
                    ' The date comes from the outward record's own TradeNetMessage.
                    sbXML.Append("<DateSubmitted>" & objOutward.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objOutward.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objOutward.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    strTemp = objOutward.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objOutward.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objOutward.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objOutward.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objOutward.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objOutward = Nothing
                ' Outward update. Dates and statuses come through the linked Outward object.
                Case "OUTUPD"
                    Dim objOutwardUpdate As New OutwardUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")
                    objOutwardUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objOutwardUpdate.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objOutwardUpdate.HeaderMessageType & "</MessageType>")
                    ' The submitted date of an outward update is the one stored on the linked
                    ' Outward object's message.
                    sbXML.Append("<DateSubmitted>" & objOutwardUpdate.Outward.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objOutwardUpdate.Outward.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objOutwardUpdate.Outward.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    strTemp = objOutwardUpdate.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objOutwardUpdate.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objOutwardUpdate.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objOutwardUpdate.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objOutwardUpdate.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objOutwardUpdate = Nothing
                ' Certificate declaration. Its Importer and Exporter are filled from its header
                ' like the others, so the declaration and update branches all share the same
                ' twelve child names in the same order.
                Case "COODEC"
                    Dim objCertificateOfOrigin As New CertificateOfOrigin(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                    objCertificateOfOrigin.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objCertificateOfOrigin.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objCertificateOfOrigin.HeaderMessageType & "</MessageType>")
                    ' The submitted date comes from the certificate's own TradeNetMessage.
                    sbXML.Append("<DateSubmitted>" & objCertificateOfOrigin.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & objCertificateOfOrigin.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objCertificateOfOrigin.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    strTemp = objCertificateOfOrigin.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                    strTemp = objCertificateOfOrigin.HeaderImporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Importer>" & strTemp & "</Importer>")
                    strTemp = objCertificateOfOrigin.HeaderExporterName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                    strTemp = objCertificateOfOrigin.HeaderInVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                    strTemp = objCertificateOfOrigin.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                    strTemp = strTemp.Replace("""", "&quot;")
                    strTemp = strTemp.Replace("'", "&apos;")
                    strTemp = strTemp.Replace("<", "&lt;")
                    strTemp = strTemp.Replace(">", "&gt;")
                    sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objCertificateOfOrigin = Nothing
                ' Permit branch. The object is built and loaded before the status check, and only
                ' the appends depend on it. Example: an IPTPMT message whose MessageStatus is
                ' anything other than "R" still loads its record, but the file ends up as the bare
                ' root pair.
                Case "IPTPMT"
                    Dim objInPaymentPermit As New InPaymentPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTPMT")
                    objInPaymentPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTPMT")
                    ' Permit types write their element only when the incoming message status is
                    ' "R". LoadRecord above still runs for every status, so an exception there
                    ' ends the method even when nothing would have been written for this message.
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objInPaymentPermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objInPaymentPermit.HeaderMessageType & "</MessageType>")
                        ' Dates and statuses are read through the linked InPayment object, as in
                        ' the payment update branch.
                        sbXML.Append("<DateSubmitted>" & objInPaymentPermit.InPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        ' Permit replies fill DateReceived and PermitNumber, which the declaration
                        ' branches leave empty. Dates and statuses are read through the linked
                        ' InPayment record's message rather than from the permit object.
                        sbXML.Append("<DateReceived>" & objInPaymentPermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                        ' The permit number comes from the permit's own header and is appended
                        ' without escaping.
                        sbXML.Append("<PermitNumber>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objInPaymentPermit.InPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objInPaymentPermit.InPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objInPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objInPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objInPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        ' This line sits inside the If, so when MessageStatus is not "R" the
                        ' reference stays set until the Case block ends.
                        objInPaymentPermit = Nothing
                    End If
                ' Payment update permit. It has the same status check as IPTPMT and reads dates
                ' and statuses through InPayment in the same way.
                Case "IPTUPT"
                    Dim objInPaymentUpdatePermit As New InPaymentUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPT")
                    objInPaymentUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objInPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objInPaymentUpdatePermit.HeaderMessageType & "</MessageType>")
                        ' The submitted date comes through InPayment, not from a message on the
                        ' update permit object.
                        sbXML.Append("<DateSubmitted>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                        sbXML.Append("<PermitNumber>" & objInPaymentUpdatePermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objInPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objInPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objInPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        ' This chain leaves strTemp holding the escaped inbound vessel name. No
                        ' later line reassigns strTemp before the InVesselFlightNumber append, so
                        ' that element gets this value.
                        strTemp = objInPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")

                        strFlightNumber = objInPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strFlightNumber = strTemp.Replace("""", "&quot;")
                        strFlightNumber = strTemp.Replace("'", "&apos;")
                        strFlightNumber = strTemp.Replace("<", "&lt;")
                        strFlightNumber = strTemp.Replace(">", "&gt;")

                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")

                        ' The outbound name goes through the usual chain and overwrites strTemp.
                        strTemp = objInPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objInPaymentUpdatePermit = Nothing
                    End If
                ' Non-payment permit, gated on MessageStatus "R" like the other permit branches.
                Case "INPPMT"
                    Dim objInNonPaymentPermit As New InNonPaymentPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPPMT")
                    objInNonPaymentPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPPMT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        ' Unlike the other permit branches, job number and message type come from
                        ' the linked InNonPayment record instead of the permit's own header.
                        sbXML.Append("<JobNumber>" & objInNonPaymentPermit.InNonPayment.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objInNonPaymentPermit.InNonPayment.HeaderMessageType & "</MessageType>")
                        sbXML.Append("<DateSubmitted>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                        ' The permit number and the five name fields come from the permit's own
                        ' header. Job number, type, dates and statuses come from the linked
                        ' InNonPayment object.
                        sbXML.Append("<PermitNumber>" & objInNonPaymentPermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objInNonPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objInNonPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objInNonPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objInNonPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objInNonPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objInNonPaymentPermit = Nothing
                    End If
                ' Non-payment update permit. Unlike INPPMT, its job number and type come from its
                ' own header, while dates and statuses still come through InNonPayment.
                Case "INPUPT"
                    Dim objInNonPaymentUpdatePermit As New InNonPaymentUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPT")
                    objInNonPaymentUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objInNonPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objInNonPaymentUpdatePermit.HeaderMessageType & "</MessageType>")
                        ' Submitted and received dates are both read through the linked
                        ' InNonPayment object's message.
                        sbXML.Append("<DateSubmitted>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                        sbXML.Append("<PermitNumber>" & objInNonPaymentUpdatePermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objInNonPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objInNonPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objInNonPaymentUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objInNonPaymentUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objInNonPaymentUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objInNonPaymentUpdatePermit = Nothing
                    End If
                ' Transhipment permit, gated on "R". Dates and statuses come through the linked
                ' TranshipmentMovement object.
                Case "TNPPMT"
                    Dim objTranshipmentMovementPermit As New TranshipmentMovementPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPPMT")
                    objTranshipmentMovementPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPPMT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objTranshipmentMovementPermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objTranshipmentMovementPermit.HeaderMessageType & "</MessageType>")
                        sbXML.Append("<DateSubmitted>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")
                        ' The permit number is written from the header without escaping.
                        sbXML.Append("<PermitNumber>" & objTranshipmentMovementPermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objTranshipmentMovementPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objTranshipmentMovementPermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objTranshipmentMovementPermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objTranshipmentMovementPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objTranshipmentMovementPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objTranshipmentMovementPermit = Nothing
                    End If
                ' Transhipment update permit. It reads from the same sources as TNPPMT: its own
                ' header for job number, type, permit number and names, and the linked
                ' TranshipmentMovement for dates and statuses.
                Case "TNPUPT"
                    Dim objTranshipmentMovementUpdatePermit As New TranshipmentMovementUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPT")
                    objTranshipmentMovementUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objTranshipmentMovementUpdatePermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objTranshipmentMovementUpdatePermit.HeaderMessageType & "</MessageType>")
                        sbXML.Append("<DateSubmitted>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateReceived & "</DateReceived>")
                        sbXML.Append("<PermitNumber>" & objTranshipmentMovementUpdatePermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objTranshipmentMovementUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objTranshipmentMovementUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objTranshipmentMovementUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objTranshipmentMovementUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objTranshipmentMovementUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objTranshipmentMovementUpdatePermit = Nothing
                    End If
                ' Outward permit, gated on "R". Dates and statuses come through the linked Outward
                ' object.
                Case "OUTPMT"
                    Dim objOutwardPermit As New OutwardPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTPMT")
                    objOutwardPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTPMT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objOutwardPermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objOutwardPermit.HeaderMessageType & "</MessageType>")
                        sbXML.Append("<DateSubmitted>" & objOutwardPermit.Outward.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        ' DateReceived is filled here, unlike the outward declaration branch,
                        ' which leaves it empty.
                        sbXML.Append("<DateReceived>" & objOutwardPermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")
                        sbXML.Append("<PermitNumber>" & objOutwardPermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objOutwardPermit.Outward.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objOutwardPermit.Outward.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objOutwardPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objOutwardPermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objOutwardPermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objOutwardPermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objOutwardPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objOutwardPermit = Nothing
                    End If
                ' Outward update permit. It reads from the same sources as OUTPMT.
                Case "OUTUPT"
                    Dim objOutwardUpdatePermit As New OutwardUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPT")
                    objOutwardUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPT")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objOutwardUpdatePermit.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objOutwardUpdatePermit.HeaderMessageType & "</MessageType>")
                        sbXML.Append("<DateSubmitted>" & objOutwardUpdatePermit.Outward.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objOutwardUpdatePermit.Outward.TradeNetMessage.DateReceived & "</DateReceived>")
                        sbXML.Append("<PermitNumber>" & objOutwardUpdatePermit.HeaderPermitNumber & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objOutwardUpdatePermit.Outward.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objOutwardUpdatePermit.Outward.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objOutwardUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objOutwardUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objOutwardUpdatePermit.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objOutwardUpdatePermit.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objOutwardUpdatePermit.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objOutwardUpdatePermit = Nothing
                    End If
                ' Certificate approval, gated on "R" like the permit branches. Dates and statuses
                ' come through the linked CertificateOfOrigin object.
                Case "COODCI"
                    Dim objCertificateOfOriginApproval As New CertificateOfOriginApproval(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODCI")
                    objCertificateOfOriginApproval.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODCI")
                    If objTradeNetMessage.MessageStatus = "R" Then
                        sbXML.Append("<TradeNetMessage>")
                        sbXML.Append("<JobNumber>" & objCertificateOfOriginApproval.HeaderJobNumber & "</JobNumber>")
                        sbXML.Append("<MessageType>" & objCertificateOfOriginApproval.HeaderMessageType & "</MessageType>")
                        ' The submitted date is the one stored on the linked certificate's
                        ' message.
                        sbXML.Append("<DateSubmitted>" & objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateSubmitted & "</DateSubmitted>")
                        sbXML.Append("<DateReceived>" & objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateReceived & "</DateReceived>")
                        ' This approval fills DateReceived, but PermitNumber is always written
                        ' empty in this branch.
                        sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                        sbXML.Append("<DocumentStatus>" & objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DocumentStatus & "</DocumentStatus>")
                        sbXML.Append("<MessageStatus>" & objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.MessageStatus & "</MessageStatus>")
                        strTemp = objCertificateOfOriginApproval.HeaderDeclarationType.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<DeclarationType>" & strTemp & "</DeclarationType>")
                        strTemp = objCertificateOfOriginApproval.HeaderImporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Importer>" & strTemp & "</Importer>")
                        strTemp = objCertificateOfOriginApproval.HeaderExporterName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<Exporter>" & strTemp & "</Exporter>")
                        strTemp = objCertificateOfOriginApproval.HeaderInVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<InVesselFlightNumber>" & strTemp & "</InVesselFlightNumber>")
                        strTemp = objCertificateOfOriginApproval.HeaderOutVesselName.Replace("&", "&amp;").Trim()
                        strTemp = strTemp.Replace("""", "&quot;")
                        strTemp = strTemp.Replace("'", "&apos;")
                        strTemp = strTemp.Replace("<", "&lt;")
                        strTemp = strTemp.Replace(">", "&gt;")
                        sbXML.Append("<OutVesselFlightNumber>" & strTemp & "</OutVesselFlightNumber>")
                        sbXML.Append("</TradeNetMessage>")
                        objCertificateOfOriginApproval = Nothing
                    End If
                ' No MessageStatus check is needed here, because strMessageType becomes "STATUSA"
                ' only when MessageStatus is "R". Reaching this branch already implies it.
                Case "STATUSA"
                    ' Both status branches construct with the type "STATUS". The extra "A" or "R"
                    ' passed to LoadRecord selects which record is loaded.
                    Dim objApprovalMessageA As New ApprovalMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS")
                    objApprovalMessageA.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS", "A")
                    sbXML.Append("<TradeNetMessage>")
                    ' The message type written here is whatever the loaded header holds, not the
                    ' "STATUSA" label used to pick this Case.
                    sbXML.Append("<JobNumber>" & objApprovalMessageA.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objApprovalMessageA.HeaderMessageType & "</MessageType>")
                    ' DateSubmitted is always empty on this path. DateReceived below comes from
                    ' the approval message's own TradeNetMessage.
                    sbXML.Append("<DateSubmitted>" & "" & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & objApprovalMessageA.TradeNetMessage.DateReceived & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    ' DocumentStatus is the fixed word "Approved", not a code from the record. The
                    ' empty name elements keep the same element set as the declaration branches.
                    sbXML.Append("<DocumentStatus>" & "Approved" & "</DocumentStatus>")
                    ' Read from the loaded record, not copied from the incoming "R" that helped
                    ' choose this branch.
                    sbXML.Append("<MessageStatus>" & objApprovalMessageA.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    sbXML.Append("<DeclarationType>" & "" & "</DeclarationType>")
                    sbXML.Append("<Importer>" & "" & "</Importer>")
                    sbXML.Append("<Exporter>" & "" & "</Exporter>")
                    sbXML.Append("<InVesselFlightNumber>" & "" & "</InVesselFlightNumber>")

                    sbXML.Append("<OutVesselFlightNumber>" & "" & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objApprovalMessageA = Nothing

                ' Counterpart of STATUSA, reached only when MessageStatus and DocumentStatus are
                ' both "R". It differs from STATUSA only in the letter passed to LoadRecord and in
                ' the DocumentStatus word.
                Case "STATUSR"
                    Dim objApprovalMessageR As New ApprovalMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS")
                    objApprovalMessageR.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS", "R")
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objApprovalMessageR.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objApprovalMessageR.HeaderMessageType & "</MessageType>")
                    sbXML.Append("<DateSubmitted>" & "" & "</DateSubmitted>")
                    ' DateReceived comes from the rejection record's own message.
                    sbXML.Append("<DateReceived>" & objApprovalMessageR.TradeNetMessage.DateReceived & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    ' Fixed word "Rejected" here, matching the "Approved" written for STATUSA.
                    sbXML.Append("<DocumentStatus>" & "Rejected" & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & objApprovalMessageR.TradeNetMessage.MessageStatus & "</MessageStatus>")
                    sbXML.Append("<DeclarationType>" & "" & "</DeclarationType>")
                    sbXML.Append("<Importer>" & "" & "</Importer>")
                    sbXML.Append("<Exporter>" & "" & "</Exporter>")
                    sbXML.Append("<InVesselFlightNumber>" & "" & "</InVesselFlightNumber>")

                    sbXML.Append("<OutVesselFlightNumber>" & "" & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objApprovalMessageR = Nothing
                ' Error branch. It has no status check, so every ERRORM message writes its
                ' element. Only JobNumber and MessageType carry loaded values; every other child
                ' is empty or fixed.
                Case "ERRORM"
                    Dim objErrorMessage As New ErrorMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "ERRORM")
                    objErrorMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "ERRORM")
                    sbXML.Append("<TradeNetMessage>")
                    ' Job number from the loaded error record's header, written without escaping.
                    sbXML.Append("<JobNumber>" & objErrorMessage.HeaderJobNumber & "</JobNumber>")
                    sbXML.Append("<MessageType>" & objErrorMessage.HeaderMessageType & "</MessageType>")
                    ' In this branch DeclarationType follows MessageType directly, so element
                    ' order differs from the other branches. Readers have to find elements by
                    ' name, not by position.
                    sbXML.Append("<DeclarationType>" & "" & "</DeclarationType>")
                    sbXML.Append("<DateSubmitted>" & "" & "</DateSubmitted>")
                    sbXML.Append("<DateReceived>" & "" & "</DateReceived>")
                    sbXML.Append("<PermitNumber>" & "" & "</PermitNumber>")
                    ' DocumentStatus holds the literal type code "ERRORM", and MessageStatus is
                    ' written empty.
                    sbXML.Append("<DocumentStatus>" & "ERRORM" & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & "" & "</MessageStatus>")
                    ' The same four trailing name elements as in the other branches, all empty
                    ' here.
                    sbXML.Append("<Importer>" & "" & "</Importer>")
                    sbXML.Append("<Exporter>" & "" & "</Exporter>")
                    sbXML.Append("<InVesselFlightNumber>" & "" & "</InVesselFlightNumber>")

                    sbXML.Append("<OutVesselFlightNumber>" & "" & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    objErrorMessage = Nothing
                ' Fee branch. It has no status check, and its child list is the longest: UserID
                ' and three Fee elements are added to the common set, for sixteen children in all.
                Case "FEEMSG"
                    ' The fee record is constructed and loaded without a message type argument,
                    ' unlike every other branch.
                    Dim objFeeMessage As New FeeMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID)
                    objFeeMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID)
                    sbXML.Append("<TradeNetMessage>")
                    sbXML.Append("<JobNumber>" & objFeeMessage.HeaderJobNumber & "</JobNumber>")
                    ' Only the fee branch writes UserID and the three Fee elements, and none of
                    ' these values are escaped.
                    sbXML.Append("<UserID>" & objFeeMessage.HeaderUserID & "</UserID>")
                    sbXML.Append("<MessageType>" & objFeeMessage.HeaderMessageType & "</MessageType>")
                    ' DeclarationType and DateSubmitted are written empty, in the same positions
                    ' as in the error branch.
                    sbXML.Append("<DeclarationType>" & "" & "</DeclarationType>")
                    sbXML.Append("<DateSubmitted>" & "" & "</DateSubmitted>")
                    ' DateReceived here is the approval date of the linked Permit, and
                    ' DocumentStatus below is the fixed "R".
                    sbXML.Append("<DateReceived>" & objFeeMessage.Permit.PermitApprovalDate & "</DateReceived>")
                    ' The permit number comes from the fee record's own header, not from its
                    ' linked Permit, and is not escaped.
                    sbXML.Append("<PermitNumber>" & objFeeMessage.HeaderPermitNumber & "</PermitNumber>")
                    sbXML.Append("<DocumentStatus>" & "R" & "</DocumentStatus>")
                    sbXML.Append("<MessageStatus>" & "" & "</MessageStatus>")
                    ' FeeAmount goes through &, so VB's conversion turns it into text. If the
                    ' value is numeric, that conversion follows the current culture; for example,
                    ' 12.5 may appear as 12,5 where the decimal separator is a comma.
                    sbXML.Append("<FeeAmount>" & objFeeMessage.HeaderFeeAmount & "</FeeAmount>")
                    sbXML.Append("<FeeCurrency>" & objFeeMessage.HeaderFeeCurrency & "</FeeCurrency>")
                    ' FeeDate is appended the same way. If it is a Date, the text follows VB's
                    ' date-to-string conversion for the current culture.
                    sbXML.Append("<FeeDate>" & objFeeMessage.HeaderFeeDate & "</FeeDate>")
                    sbXML.Append("<Importer>" & "" & "</Importer>")
                    sbXML.Append("<Exporter>" & "" & "</Exporter>")
                    sbXML.Append("<InVesselFlightNumber>" & "" & "</InVesselFlightNumber>")

                    sbXML.Append("<OutVesselFlightNumber>" & "" & "</OutVesselFlightNumber>")
                    sbXML.Append("</TradeNetMessage>")
                    ' This is the last Case. A strMessageType not listed, including a plain
                    ' "STATUS", falls through the Select without appending anything.
                    objFeeMessage = Nothing
            End Select
            ' Closes the root on every path that gets this far. No branch adds whitespace or line
            ' breaks, so the file is a single line such as
            ' <NewTradenetResponse><TradeNetMessage>…</TradeNetMessage></NewTradenetResponse>.
            sbXML.Append("</NewTradenetResponse>")


            ' Plain concatenation, so getDatabaseDirectory must return a path that ends in a
            ' separator. For example "C:\Data\" gives "C:\Data\FENTERIAPermitStatusData.xml";
            ' without the separator the file name is joined onto the folder name. Every call
            ' writes this same file, so it only ever holds the latest message.
            Dim xmlFile As String = CalnoRixRegReader.getDatabaseDirectory() & "FENTERIAPermitStatusData.xml"
            ' The old file is removed only after the whole XML string is built. An exception while
            ' loading records therefore leaves the previous file untouched. An exception raised
            ' after this delete leaves no file at all.
            If File.Exists(xmlFile) Then
                ' File.Delete throws if another process has the file open. That exception goes to
                ' the Catch and is rethrown, and the old file stays as it was.
                File.Delete(xmlFile)
            End If
            ' A StreamWriter given only a path writes UTF-8 without a byte order mark. That is the
            ' encoding an XML reader assumes when, as here, the document has no XML declaration.
            outFile = New StreamWriter(xmlFile)
            ' Write(Object) writes sbXML.ToString(), the whole document in one call.
            outFile.Write(sbXML)
            ' Close flushes the writer's buffer and releases the file handle; only after it
            ' returns is the new document fully on disk.
            outFile.Close()
        Catch ex As Exception
            ' Rethrows the caught exception object, so the caller sees the original exception type
            ' and message. The Finally block runs before control leaves the method.
            Throw ex
        Finally
            ' Runs on every path. Close on a connection that never opened does not throw, so this
            ' also runs cleanly when Open failed.
            cnn.Close()
            ' The parameter is ByVal, so this clears only the local reference; the caller's object
            ' is unchanged.
            objTradeNetMessage = Nothing
        End Try
    End Sub

End Class
