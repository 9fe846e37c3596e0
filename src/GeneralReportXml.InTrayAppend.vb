Imports System.Data.SqlClient
Imports TradEPermit.UC
Imports System.IO
Imports System.Xml
Imports System.Text

Partial Public Class GeneralReportXml

    ''' <summary>
    ''' Appends one TradeNetMessage entry to the local status file for the message passed in. The
    ''' values come from the record object that matches the message type, and that record is loaded
    ''' by the message's own job number, CR number and user ID. Every entry written here has the
    ''' same twelve children in the same order: JobNumber, MessageType, DateSubmitted, DateReceived,
    ''' PermitNumber, DocumentStatus, MessageStatus, DeclarationType, Importer, Exporter,
    ''' InVesselFlightNumber, OutVesselFlightNumber. A field that does not apply to a type is
    ''' written as an empty element, not left out, so entries keep one shape whatever their type.
    ''' Nothing checks for an existing entry, so calling this twice for the same message leaves two
    ''' entries in the file.
    ''' </summary>
    Public Shared Sub WriteInTrayXMLAppend(ByVal objTradeNetMessage As TradEPermit.UC.TradeNetMessage, ByVal strCompanyCRNumber As String, ByVal strUserID As String, ByVal strSelectedMessageStatus As String, ByVal dteSubmittedFrom As Date, ByVal dteSubmittedTo As Date)
        Dim strMessage As String = ""
        Dim strPath As String = ""
        Dim strDtd As String = ""
        Dim strStartDate, strEndDate As String
        Dim sbdSQL As New StringBuilder
        Dim strDocumentStatus As String = "Not Approved"
        Dim strMessageStatus As String = "Not Approved"
        Dim strDeclarationType As String = ""
        Dim strImporter As String = ""
        Dim strExporter As String = ""
        Dim strVesselName As String = ""
        Dim strInclude As String = ""
        Dim strJobNumber As String = ""
        Dim intCount As Integer = 0
        Dim strJobNumbers As String = ""
        Dim strPermitNumber As String = ""
        Dim strDateSubmitted As String = ""
        Dim strMessageType As String = ""
        ' The connection string is looked up before the status file is checked. This lookup
        ' therefore runs even on the path that returns early with the configuration message. It
        ' sits outside the Try, so an exception raised by the lookup is not turned into the
        ' message box the Catch shows. It reaches the caller instead.
        Dim strConnectionString As String = CalnoRix.Utilities.CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        ' Creating the SqlConnection does not contact the server; the first contact is the Open
        ' inside the Try. If the connection string is malformed, the SqlConnection constructor
        ' throws here, outside the Try, and the caller sees that exception directly rather than a
        ' message box.
        Dim sqlConnect As New SqlConnection(strConnectionString)
        ' The command starts with no connection. It is bound to the connection and given its
        ' timeout only after Open succeeds, so it never refers to a connection that failed to
        ' open.
        Dim sqlCmd As New SqlCommand
        Dim strDateReceived As String = ""
        Dim sbdWhere As New StringBuilder
        Dim sbdInnerWhere As New StringBuilder
        Dim intReportID As Integer = 0
        Dim strApplicationType As String = ""
        Dim strApplicationStatus As String = ""

        ' This single document object is filled only by the Load in whichever case runs. It
        ' therefore holds the file as it is at the moment of this call, never the state left by an
        ' earlier call.
        Dim xmlDoc As New XmlDocument
        ' The fixed file name is joined straight onto the database directory value with no
        ' separator added. The directory therefore has to end with a path separator for the file
        ' to land inside it. For example, a directory of D:\Db\ gives
        ' D:\Db\MHXPermitStatusData.xml, while D:\Db gives D:\DbMHXPermitStatusData.xml.
        Dim strRegPath As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "MHXPermitStatusData.xml"
        ' The status file must already exist, because this method never creates it. When the file
        ' is absent, the user sees a configuration message and the method returns at once. In that
        ' case no database connection is opened and no record is loaded. The file must also hold a
        ' root element. Every case loads the file and appends to DocumentElement. A file that
        ' exists but has no root fails at Load, and the entry is dropped and reported by the Catch.
        If File.Exists(strRegPath) Then
        Else
            ' File.Exists also returns False when the path is invalid or the process may not read
            ' the directory, so those cases show this same message. This path runs before the Try,
            ' so neither the Catch nor the Finally below runs for it. The title matches the one
            ' the Catch uses, so both kinds of failure look alike to the user.
            MessageBox.Show("Please Check Configuration.", "No Reply/Status")
            ' Example: if the database directory value is Nothing, & treats it as an empty string,
            ' so strRegPath becomes MHXPermitStatusData.xml alone. File.Exists and the later Load
            ' then resolve that name against the process's current directory. Returning here
            ' leaves the file, the database and the message object untouched.
            Exit Sub
        End If

        ' All database and file work sits inside this Try. The Catch shows the error, so any
        ' exception ends the call with a message to the user. That covers a failed Open, a
        ' failed record load, an unreadable file and a missing root element. Each case calls Save
        ' only after its whole entry is built in memory. A failure at any point before Save
        ' therefore leaves the file exactly as it was.
        Try
            ' The connection is opened before the message type is examined. A database that cannot
            ' be reached ends the call before any record is loaded or the status file is read,
            ' even for a type no case handles.
            sqlConnect.Open()
            ' The command is bound only after Open has returned. For the rest of the Try, it
            ' refers to an opened connection.
            sqlCmd.Connection = sqlConnect
            ' The value is in seconds: two minutes, against the SqlCommand default of thirty.
            sqlCmd.CommandTimeout = 120
            ' The Select below keys on this local copy, not on the message object. This lets the
            ' STATUS split replace the key without changing objTradeNetMessage itself.
            strMessageType = objTradeNetMessage.MessageType
            ' A STATUS reply is split into the approval and rejection cases by its two status
            ' codes. Both cases need MessageStatus "R". DocumentStatus "A" then gives STATUSA and
            ' DocumentStatus "R" gives STATUSR. VB's And evaluates all three comparisons, with no
            ' short-circuit. A STATUS message with any other combination keeps the key STATUS. No
            ' case below matches that key, so such a message writes nothing.
            If objTradeNetMessage.MessageType = "STATUS" And objTradeNetMessage.MessageStatus = "R" And objTradeNetMessage.DocumentStatus = "A" Then
                ' Example: a message with type STATUS, message status R and document status A
                ' becomes STATUSA here and is handled by the ApprovalMessage case further down.
                ' The message object passed in still reports STATUS, because only the local copy
                ' changes.
                strMessageType = "STATUSA"
            ElseIf objTradeNetMessage.MessageType = "STATUS" And objTradeNetMessage.MessageStatus = "R" And objTradeNetMessage.DocumentStatus = "R" Then
                ' Example: STATUS with message status R and document status R becomes STATUSR and
                ' reaches the RejectionMessage case. A message matching the first test never
                ' reaches this one, because ElseIf is tried only when the first condition is
                ' False.
                strMessageType = "STATUSR"
            End If
            ' Only the types listed here write an entry. Any other message type falls through the
            ' Select, and the call returns with the file unchanged. The key only chooses which
            ' record class is loaded. The MessageType written into the entry is always read back
            ' from that record, never from this key, so STATUSA and STATUSR are not written by
            ' this method itself.
            Select Case strMessageType
                ' If objTradeNetMessage itself is Nothing, reading its MessageType above throws,
                ' and the Catch reports it after the connection is already open. A MessageType of
                ' Nothing compares as an empty string in VB, matches no case here, and the call
                ' ends with no message. Unless the project sets Option Compare Text, these string
                ' matches are case-sensitive, so iptdec in lower case matches nothing.
                Case "IPTDEC"
                    ' The constructor and the LoadRecord call below get the same four values. Job
                    ' number, CR number and user ID are taken from the incoming message, and the
                    ' type is the literal for this case.
                    Dim objInPayment As New TradEPermit.UC.InPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                    ' Every value written below is read from this object after LoadRecord returns.
                    ' The entry therefore reflects the loaded record, not the incoming message,
                    ' even for fields such as the job number that both of them hold.
                    objInPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTDEC")
                    ' The file is read only after LoadRecord returns. A record that fails to load
                    ' therefore stops the call before the file is touched. The file is reloaded
                    ' fresh on every call and rewritten whole by Save, so the cost of one append
                    ' grows with the number of entries already stored.
                    xmlDoc.Load(strRegPath)
                    ' Both vessel names are trimmed of leading and trailing spaces before they are
                    ' written. For example, "  MV ALPHA " becomes "MV ALPHA". The other header
                    ' values are written as the record returns them. If either name is Nothing,
                    ' Trim throws before the entry is created, and the call ends with the file
                    ' unchanged.
                    Dim strInVesselName As String = objInPayment.HeaderInVesselName.Trim
                    ' A vessel name made only of spaces trims to an empty string. The vessel
                    ' element below is then written empty rather than holding the spaces.
                    Dim strOutVesselName As String = objInPayment.HeaderOutVesselName.Trim
                    ' CreateElement only makes the node inside this document. The entry is not
                    ' part of the tree until the AppendChild to the root below, and not part of
                    ' the file until Save.
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    ' The twelve child elements are appended in the fixed order the method keeps
                    ' for every type. Moving any block changes that order for new entries only.
                    ' The file would then hold older and newer entries with different child
                    ' orders.
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' IPTDEC reads its job number, type, dates and statuses from the record's own
                    ' TradeNetMessage. The IPT update and permit cases reach the same values
                    ' through the nested InPayment instead.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInPayment.TradeNetMessage.JobNumber)
                    ' CreateTextNode stores the text as given, and Save escapes characters such as
                    ' & and < when it writes the file. An importer name like A&B is therefore
                    ' stored as valid XML and reads back as A&B.
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    ' The child is attached to the entry before the entry is attached to the root.
                    ' Nothing is saved until the end of the case, so the order of these two
                    ' attachments does not change what the file receives.
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    ' This attaches the new entry as the last child of the root. The same call is
                    ' repeated after each field in every case. AppendChild first removes a node
                    ' that is already in the tree, so each repeat only moves the entry back to the
                    ' end, where it already is. The root therefore gains exactly one entry per
                    ' call. Entries sit in the file in the order they were written, newest last.
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Each field follows the same three steps: create the element, create its text
                    ' node, then attach the text to the element and the element to the entry.
                    ' Leaving out the middle attach would save an empty element under the right
                    ' name.
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' The IPT cases take MessageType from the record's TradeNetMessage. The INP,
                    ' TNP, OUT and COO cases take it from HeaderMessageType.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInPayment.TradeNetMessage.MessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' No formatting is applied to the date here. The text in the file takes
                    ' whatever form the record property yields, so two entries can show dates in
                    ' different forms if their records hold them differently.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is written empty for every IPTDEC entry. Only the permit cases
                    ' of each family, and the reply cases further down, fill it from a record.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    ' The element is given a text node with no characters. Save then writes
                    ' DateReceived as an empty element that is present, not missing.
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The IPT declaration takes its permit number from the record header, as the
                    ' INP declarations do. The TNP, OUT and COO declarations write it empty.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInPayment.HeaderPermitNumber)
                    ' Example: if the IPT header holds permit number P, the entry shows P. If the
                    ' header holds an empty string, the element is written empty, the same as for
                    ' types that never read a permit number.
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' Both status values are copied from the record unchanged. Only the ERRORM,
                    ' STATUS and FEEMSG cases write fixed status codes.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInPayment.TradeNetMessage.DocumentStatus)
                    ' DocumentStatus and MessageStatus are both read from the same TradeNetMessage
                    ' as the job number. All the message fields of an IPTDEC entry therefore come
                    ' from one source.
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The record's message status is written as it stands. An IPTDEC entry can
                    ' therefore hold any code the record carries, unlike the reply cases, which
                    ' write fixed words.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the header in every case that loads a
                    ' declaration or permit record, and in ERRORM. Only STATUSR, STATUSA and
                    ' FEEMSG write it empty.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInPayment.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' Importer and exporter names are copied untrimmed, unlike the vessel names.
                    ' Leading or trailing spaces held in the record therefore reach the file
                    ' unchanged.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInPayment.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    ' The exporter name comes from the same record header as the importer name.
                    ' Both are blank-preserving copies of the header.
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInPayment.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed local is written here rather than the header property. The Trim
                    ' above has an effect only because this line reads the local.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    ' After this append the entry holds all twelve children in the promised order.
                    ' None of it is on disk until the Save that follows.
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' This is the only write in the case. It rewrites the whole file with the new
                    ' entry as the last child of the root.
                    xmlDoc.Save(strRegPath)
                    ' Clearing the reference does not dispose the record object; it only drops
                    ' this method's hold on it. If Save throws, this line is skipped and the Catch
                    ' runs. That leaves the object unreferenced all the same once the method
                    ' returns.
                    objInPayment = Nothing
                ' This is an update to an IPT declaration. Its constructor takes a fifth argument,
                ' passed empty, that the other IPT constructors do not have. LoadRecord still
                ' takes the usual four values.
                Case "IPTUPD"
                    ' The fifth argument is an empty string. The LoadRecord call that follows
                    ' receives only the usual four values, so the empty string reaches the
                    ' constructor alone.
                    Dim objInPaymentUpdate As New TradEPermit.UC.InPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD", "")
                    ' If the nested InPayment is Nothing after this load, the first read through
                    ' it below throws. The Catch then reports it before anything is appended or
                    ' saved.
                    objInPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPD")
                    ' PreserveWhitespace is left at its default of False. Load therefore drops
                    ' insignificant whitespace, and Save writes the file indented again. Hand-made
                    ' formatting in the file is not kept from one call to the next.
                    xmlDoc.Load(strRegPath)
                    ' The trimmed vessel names come from the update object's own header, not from
                    ' the nested InPayment. That matches the source of the other header fields
                    ' written below.
                    Dim strInVesselName As String = objInPaymentUpdate.HeaderInVesselName.Trim
                    Dim strOutVesselName As String = objInPaymentUpdate.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    ' Element names here must match the other cases exactly, since they are plain
                    ' strings. A typo such as Jobnumber would create a differently named child
                    ' only for IPTUPD entries.
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Job number, type, dates and statuses come from the InPayment nested in the
                    ' update object. Permit number, declaration type, parties and vessels come
                    ' from the update object's own header. A change to one source does not reach
                    ' the other.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.InPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType comes from the nested InPayment's TradeNetMessage, the same path
                    ' the job number uses. The update object's own header type is not consulted
                    ' for this field.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.InPayment.TradeNetMessage.MessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date is read through the nested InPayment, so it belongs to
                    ' the same message as the job number and type written just before it.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.InPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' Like the declaration it updates, an IPT update entry always has an empty
                    ' DateReceived.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    ' The empty DateReceived element is still attached. An IPTUPD entry therefore
                    ' keeps the same twelve-child shape as an IPTPMT entry that fills this field.
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' Unlike the TNP and OUT updates, an IPT update writes the header permit
                    ' number.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' Both statuses are taken from the nested InPayment, the same source as the
                    ' job number and dates. All message fields of this entry therefore describe
                    ' one TradeNetMessage.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.InPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.InPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is taken from the update object's header, the same
                    ' source as the permit number written above. Header fields and message fields
                    ' come from two different objects in this case.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is copied from the update object's header without
                    ' trimming.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdate.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The vessel text is the trimmed local from the update object's header.
                    ' Example: "  MV BETA" is written as MV BETA.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Example: if reading HeaderExporterName above had thrown, control would have
                    ' jumped to the Catch from there. This Save would never run, and the file
                    ' would keep exactly the entries it had before the call.
                    xmlDoc.Save(strRegPath)
                    ' Clearing the update object's reference does not clear its nested InPayment
                    ' separately. Both become unreachable together once nothing else holds them.
                    objInPaymentUpdate = Nothing
                ' This is a permit for an IPT declaration. It is the first IPT case whose entry
                ' carries a received date.
                Case "IPTPMT"
                    ' The permit class is keyed by the same job number, CR number and user ID as
                    ' the declaration. For one job, a declaration and its permit are two separate
                    ' loads, and two separate calls add two separate entries.
                    Dim objInPaymentPermit As New TradEPermit.UC.InPaymentPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTPMT")
                    ' LoadRecord is given IPTPMT, matching the constructor. Every IPT case passes
                    ' the same literal to both calls.
                    objInPaymentPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTPMT")
                    ' The file is loaded fresh for this case, just as in the declaration case. An
                    ' entry written by an earlier call for the same job is already in the loaded
                    ' tree and stays there.
                    xmlDoc.Load(strRegPath)
                    ' If the permit header's in-vessel name is Nothing, Trim throws here, after
                    ' the record loaded and the file was read but before any element is created.
                    ' The Catch then reports it, and the file is unchanged.
                    Dim strInVesselName As String = objInPaymentPermit.HeaderInVesselName.Trim
                    Dim strOutVesselName As String = objInPaymentPermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' As in the IPT update, the message fields are read through the nested
                    ' InPayment and the header fields from the permit object itself.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.InPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' Like the IPT update, MessageType here is the nested InPayment's
                    ' TradeNetMessage type, not a header value.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.InPayment.TradeNetMessage.MessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date comes through the nested InPayment. It is therefore the
                    ' same field the IPT declaration case reads directly from its own
                    ' TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.InPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' Here DateReceived comes from the record, where the IPT declaration and
                    ' update write it empty.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.InPayment.TradeNetMessage.DateReceived)
                    ' Because this element carries real text, an IPTPMT entry is the first in the
                    ' IPT family whose DateReceived can be non-empty.
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is read from this permit object's header, not from the
                    ' nested InPayment.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read through the nested InPayment, so a permit entry
                    ' shows the status held by that nested message, not one held by the permit
                    ' header.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.InPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status follows the same nested path as the document status. The
                    ' two always come from the same TradeNetMessage.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.InPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the permit object's header, alongside the
                    ' permit number and party names.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInPaymentPermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel name from the permit header is written here. An empty
                    ' result still produces the element.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Example: a declaration call followed by its permit call for the same job
                    ' leaves two entries at the end of the root. They appear in that order, the
                    ' first with an empty DateReceived and the second with the received date.
                    xmlDoc.Save(strRegPath)
                    ' The permit object is released after the file is written. Nothing that
                    ' follows in this case reads it again.
                    objInPaymentPermit = Nothing
                ' This is a permit for an IPT update. It builds the same fields from the same
                ' sources as IPTPMT.
                Case "IPTUPT"
                    ' Both the constructor and LoadRecord use IPTUPT. The update-permit class
                    ' takes four arguments here, without the empty fifth one the update class
                    ' receives.
                    Dim objInPaymentUpdatePermit As New TradEPermit.UC.InPaymentUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPT")
                    ' The record load happens before the file is opened. A job with no
                    ' update-permit record stops the call with the file unchanged.
                    objInPaymentUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "IPTUPT")
                    ' The loaded tree already contains every entry written so far, including any
                    ' IPTUPD entry for the same job. This case only adds to it.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objInPaymentUpdatePermit.HeaderInVesselName.Trim
                    Dim strOutVesselName As String = objInPaymentUpdatePermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields come from the nested InPayment, and header fields from the
                    ' update-permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.InPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read through the nested InPayment, as in IPTUPD and IPTPMT,
                    ' so all four IPT cases take the type from a TradeNetMessage.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date shares the nested source with the job number, so the two
                    ' always describe the same message.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' The received date is taken from the record, as in the other permit cases.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number comes from this object's own header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The statuses come from the nested InPayment. An update-permit entry
                    ' therefore shows the same kind of status codes as the other IPT entries.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.InPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the update-permit header, the same object
                    ' that supplies the permit number and parties.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInPaymentUpdatePermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The in-vessel text is the trimmed header value. A name of Nothing would
                    ' already have stopped the call at the Trim above.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' This is the last IPT case. The saved entry follows the IPT layout: message
                    ' fields through InPayment and header fields from the update-permit object.
                    xmlDoc.Save(strRegPath)
                    objInPaymentUpdatePermit = Nothing
                ' This is a non-payment declaration. From here on, MessageType comes from the
                ' record header rather than from its TradeNetMessage.
                Case "INPDEC"
                    ' The constructor and LoadRecord receive the same four values. Each case keeps
                    ' the two calls in step, with the literal matching the case key.
                    Dim objInNonPayment As New TradEPermit.UC.InNonPayment(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                    ' The INP declaration record is looked up by the incoming job number, CR
                    ' number and user ID. Its TradeNetMessage and header then supply the fields
                    ' below.
                    objInNonPayment.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPDEC")
                    ' The file is read only now, after the INP record has loaded. A lookup failure
                    ' therefore never reaches Save.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objInNonPayment.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed here just as for the IPT cases. The INP
                    ' family keeps the same vessel handling even though it takes MessageType from
                    ' a different place.
                    Dim strOutVesselName As String = objInNonPayment.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number still comes from the record's TradeNetMessage, even though
                    ' MessageType on the next field uses the header.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' HeaderMessageType is used where the IPT cases use
                    ' TradeNetMessage.MessageType. The two can differ, and the file shows
                    ' whichever this line reads.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' DateSubmitted still comes from the record's TradeNetMessage. Within one INP
                    ' entry, the type and the date therefore come from two different parts of the
                    ' record.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is written empty for INPDEC, as for every declaration case.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is taken from the header, as for IPTDEC.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the INP record's TradeNetMessage, the same
                    ' source as the job number and submitted date.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied as the record holds it. No fixed code replaces
                    ' it for INP declarations.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the INP header, the same part of the record
                    ' that supplies MessageType for this case.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is written untrimmed from the header. Only the two vessel
                    ' names pass through Trim.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInNonPayment.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written. Example: "  MV GAMMA  " is stored as
                    ' MV GAMMA.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save writes the whole tree back, including this new INPDEC entry as the last
                    ' child of the root.
                    xmlDoc.Save(strRegPath)
                    ' The record object is released after Save. An exception before Save skips
                    ' this line and goes straight to the Catch.
                    objInNonPayment = Nothing
                ' This is an update to a non-payment declaration. Its constructor takes four
                ' arguments, unlike the IPT update.
                Case "INPUPD"
                    ' Example: a message with job number J, CR number C and user U builds the
                    ' update object with J, C, U and INPUPD. It then loads it with exactly the
                    ' same four values.
                    Dim objInNonPaymentUpdate As New TradEPermit.UC.InNonPaymentUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                    ' If the update's nested InNonPayment is Nothing after this call, the first
                    ' read through it below throws. The entry is then never appended.
                    objInNonPaymentUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPD")
                    ' The tree loaded here is rewritten whole by the Save at the end of the case.
                    ' The time spent grows with the number of stored entries, whatever the message
                    ' type.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objInNonPaymentUpdate.HeaderInVesselName.Trim
                    ' Both vessel names come from the update object's header. That is the same
                    ' object that supplies permit number, declaration type and parties.
                    Dim strOutVesselName As String = objInNonPaymentUpdate.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Job number, type, dates and statuses come from the nested InNonPayment.
                    ' Permit number, declaration type, parties and vessels come from the update
                    ' object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.InNonPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the nested InNonPayment's header, not from the
                    ' update object's own header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.InNonPayment.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date comes through the nested InNonPayment's TradeNetMessage.
                    ' It therefore matches the job number written above.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' An INP update entry always has an empty DateReceived.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number comes from the update object's header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status shares the nested path, so an INP update entry reports
                    ' the nested message's status rather than any value held by the update header.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.InNonPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status follows the same nested TradeNetMessage. Both status
                    ' fields always come from one place.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.InNonPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the update object's header, next to the
                    ' permit number written above from the same header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is the update header's value, copied without trimming.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdate.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel name from the update header is written here.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the INP update entry. Only this line changes the file in this
                    ' case.
                    xmlDoc.Save(strRegPath)
                    objInNonPaymentUpdate = Nothing
                ' This is a permit for a non-payment declaration. It fills DateReceived, which
                ' INPDEC and INPUPD leave empty.
                Case "INPPMT"
                    ' The permit object is built and loaded with INPPMT, the key that selected
                    ' this case.
                    Dim objInNonPaymentPermit As New TradEPermit.UC.InNonPaymentPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPPMT")
                    objInNonPaymentPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPPMT")
                    ' The file is loaded only after the permit record. A missing permit record
                    ' ends the call before the file is read.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objInNonPaymentPermit.HeaderInVesselName.Trim
                    ' If the permit header's out-vessel name is Nothing, this Trim throws, and the
                    ' Catch reports it with the file unchanged.
                    Dim strOutVesselName As String = objInNonPaymentPermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields are read through the nested InNonPayment, and header fields
                    ' from the permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.InNonPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType follows the nested InNonPayment's header, as in INPUPD.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.InNonPayment.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date comes through the nested InNonPayment, matching the path
                    ' used for the job number and the type.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' The received date comes from the nested record, not written empty.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is read from this permit object's own header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the nested record's TradeNetMessage, as in
                    ' the other INP cases that read through the nested object.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.InNonPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested record unchanged.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.InNonPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the permit object's header, not from the
                    ' nested InNonPayment.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is taken untrimmed from the permit header.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentPermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local from the permit header is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Example: an INPDEC call and then an INPPMT call for the same job leave two
                    ' entries. Only the second has a received date.
                    xmlDoc.Save(strRegPath)
                    ' The permit object is released once its entry is saved.
                    objInNonPaymentPermit = Nothing
                ' This is a permit for a non-payment update. It uses the same field sources as
                ' INPPMT.
                Case "INPUPT"
                    ' Constructor and LoadRecord both get INPUPT, so the update-permit record is
                    ' looked up by the same key it was built with.
                    Dim objInNonPaymentUpdatePermit As New TradEPermit.UC.InNonPaymentUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPT")
                    objInNonPaymentUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "INPUPT")
                    ' As in every case, the file is read after the record load. A load failure
                    ' never touches the file.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objInNonPaymentUpdatePermit.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the update-permit header before any
                    ' element is made.
                    Dim strOutVesselName As String = objInNonPaymentUpdatePermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields come from the nested InNonPayment, and header fields from the
                    ' update-permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the nested InNonPayment's header, matching INPUPD
                    ' and INPPMT. It is not read from the update-permit object's own header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.InNonPayment.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date follows the nested TradeNetMessage path, like the job
                    ' number.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is filled from the nested record, as in the other permit cases.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number comes from this object's header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status comes from the nested record, so all four INP cases that
                    ' carry a nested or own TradeNetMessage take their status from it.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied unchanged from the nested TradeNetMessage.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.InNonPayment.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the update-permit header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is the update-permit header value, untrimmed.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objInNonPaymentUpdatePermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written here.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' This Save ends the INP family. The saved entry uses nested message fields
                    ' and update-permit header fields.
                    xmlDoc.Save(strRegPath)
                    objInNonPaymentUpdatePermit = Nothing
                ' This is a transhipment declaration. Both its DateReceived and its PermitNumber
                ' are written empty.
                Case "TNPDEC"
                    ' The transhipment record is built and loaded with the same four values. The
                    ' TNP family uses the same call pattern as IPT and INP.
                    Dim objTranshipmentMovement As New TradEPermit.UC.TranshipmentMovement(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                    objTranshipmentMovement.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPDEC")
                    ' The file is read only after the transhipment record has loaded.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objTranshipmentMovement.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed like every other vessel name. A Nothing value
                    ' stops the call here with the file unchanged.
                    Dim strOutVesselName As String = objTranshipmentMovement.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the record's TradeNetMessage. MessageType on the
                    ' next field comes from its header.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.TradeNetMessage.JobNumber)
                    ' The text node must be attached to its element before Save. An element
                    ' created without this append would be saved as an empty JobNumber.
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType follows the header, as in the INP cases.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date comes from the record's TradeNetMessage, the same source
                    ' as the job number.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is always empty for a TNP declaration.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' PermitNumber is always empty here. Unlike the IPT and INP declarations, this
                    ' case does not read a header permit number.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    ' The empty text node keeps PermitNumber present in the entry. A TNPDEC entry
                    ' therefore has the same twelve children as a TNPPMT entry.
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the transhipment record's TradeNetMessage.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the same TradeNetMessage, unchanged.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the transhipment header, the same part that
                    ' supplies MessageType for this case.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is written untrimmed from the header.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovement.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the TNPDEC entry, with empty DateReceived and PermitNumber.
                    xmlDoc.Save(strRegPath)
                    objTranshipmentMovement = Nothing
                ' This is a permit for a transhipment declaration. It is the first TNP case to
                ' write a received date and a permit number.
                Case "TNPPMT"
                    ' The permit class receives TNPPMT in both the constructor and LoadRecord.
                    Dim objTranshipmentMovementPermit As New TradEPermit.UC.TranshipmentMovementPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPPMT")
                    objTranshipmentMovementPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPPMT")
                    ' The file is loaded after the permit record. A failed permit lookup therefore
                    ' leaves the file unchanged.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objTranshipmentMovementPermit.HeaderInVesselName.Trim
                    ' The out-vessel name comes from the permit object's header and is trimmed.
                    Dim strOutVesselName As String = objTranshipmentMovementPermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields are read through the nested TranshipmentMovement, and header
                    ' fields from the permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType comes from the nested TranshipmentMovement's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.TranshipmentMovement.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date is read through the nested TranshipmentMovement's
                    ' TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived comes from the nested record, where TNPDEC writes it empty.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is read from this permit object's header. It is the only
                    ' TNP source of a permit number apart from TNPUPT.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status follows the nested TradeNetMessage, like the dates.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested record.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the permit header, not from the nested
                    ' movement.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name comes untrimmed from the permit header.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementPermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local from the permit header is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Example: a TNPDEC call and then a TNPPMT call for one job leave two entries.
                    ' Only the second carries a permit number and a received date.
                    xmlDoc.Save(strRegPath)
                    objTranshipmentMovementPermit = Nothing
                ' This is an update to a transhipment declaration. Like TNPDEC, it writes
                ' DateReceived and PermitNumber empty.
                Case "TNPUPD"
                    ' The update class is built and loaded with TNPUPD and four values, with no
                    ' empty fifth argument as in IPTUPD.
                    Dim objTranshipmentMovementUpdate As New TradEPermit.UC.TranshipmentMovementUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")
                    objTranshipmentMovementUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPD")
                    ' The file is read after the update record loads.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objTranshipmentMovementUpdate.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the update object's header.
                    Dim strOutVesselName As String = objTranshipmentMovementUpdate.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields come from the nested TranshipmentMovement, and header fields
                    ' from the update object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType comes from the nested TranshipmentMovement's header, not from
                    ' the update object's own header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.TranshipmentMovement.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date follows the nested TradeNetMessage path.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' A TNP update entry always has an empty DateReceived.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' PermitNumber is always empty for a TNP update, unlike an IPT or INP update.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    ' The empty text node keeps PermitNumber in place, so the TNP update entry
                    ' keeps the common shape.
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the nested movement's TradeNetMessage.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied unchanged from the nested record.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.TranshipmentMovement.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the update object's header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdate.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written here.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save writes the TNPUPD entry with empty received date and permit number.
                    xmlDoc.Save(strRegPath)
                    objTranshipmentMovementUpdate = Nothing
                ' This is a permit for a transhipment update. It uses the same field sources as
                ' TNPPMT.
                Case "TNPUPT"
                    ' The update-permit object is built and loaded with TNPUPT.
                    Dim objTranshipmentMovementUpdatePermit As New TradEPermit.UC.TranshipmentMovementUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPT")
                    objTranshipmentMovementUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "TNPUPT")
                    ' The file is loaded only after the update-permit record.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objTranshipmentMovementUpdatePermit.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the update-permit header.
                    Dim strOutVesselName As String = objTranshipmentMovementUpdatePermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields come from the nested TranshipmentMovement, and header fields
                    ' from the update-permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the nested movement's header, as in TNPPMT and
                    ' TNPUPD.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.TranshipmentMovement.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date follows the nested TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is filled from the nested record.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number comes from this object's header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status comes through the nested movement.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested record.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.TranshipmentMovement.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the update-permit header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objTranshipmentMovementUpdatePermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' This Save ends the TNP family. Of its four cases, TNPPMT and TNPUPT carry a
                    ' permit number.
                    xmlDoc.Save(strRegPath)
                    objTranshipmentMovementUpdatePermit = Nothing
                ' This is an outward declaration. Both DateReceived and PermitNumber are written
                ' empty, as for TNPDEC.
                Case "OUTDEC"
                    ' The outward record is built and loaded with OUTDEC and the incoming job
                    ' number, CR number and user ID.
                    Dim objOutward As New TradEPermit.UC.Outward(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                    objOutward.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTDEC")
                    ' The file is loaded after the outward record.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objOutward.HeaderInVesselName.Trim
                    ' The out-vessel name from the outward header is trimmed. A Nothing value
                    ' stops the call before any element exists.
                    Dim strOutVesselName As String = objOutward.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the record's TradeNetMessage. MessageType comes
                    ' from the header on the next field.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objOutward.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType follows the header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objOutward.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date comes from the outward record's TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objOutward.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is always empty for an outward declaration.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' PermitNumber is always empty here, whatever the record header holds.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the outward record's TradeNetMessage.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objOutward.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied unchanged.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objOutward.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the outward header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objOutward.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' The importer name is written untrimmed even for outward records. Only
                    ' vessels are trimmed.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objOutward.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objOutward.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the OUTDEC entry.
                    xmlDoc.Save(strRegPath)
                    objOutward = Nothing
                ' This is an update to an outward declaration. Both date and permit fields stay
                ' empty, as in OUTDEC.
                Case "OUTUPD"
                    ' The outward update object is built and loaded with OUTUPD and four values.
                    Dim objOutwardUpdate As New TradEPermit.UC.OutwardUpdate(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")
                    objOutwardUpdate.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPD")
                    ' The file is read after the update record loads.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objOutwardUpdate.HeaderInVesselName.Trim
                    ' The out-vessel name comes from the update object's header and is trimmed.
                    Dim strOutVesselName As String = objOutwardUpdate.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields come from the nested Outward, and header fields from the
                    ' update object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.Outward.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the nested Outward's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.Outward.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date follows the nested Outward's TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.Outward.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' An OUT update entry always has an empty DateReceived.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' An OUT update entry always has an empty PermitNumber.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status comes from the nested Outward.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.Outward.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested Outward unchanged.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.Outward.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the update object's header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdate.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save writes the OUTUPD entry with both date and permit fields empty.
                    xmlDoc.Save(strRegPath)
                    objOutwardUpdate = Nothing
                ' This is a permit for an outward declaration. It is the first OUT case that
                ' writes a received date and a permit number.
                Case "OUTPMT"
                    ' The outward permit object is built and loaded with OUTPMT.
                    Dim objOutwardPermit As New TradEPermit.UC.OutwardPermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTPMT")
                    objOutwardPermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTPMT")
                    ' The file is loaded after the permit record.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objOutwardPermit.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the permit header.
                    Dim strOutVesselName As String = objOutwardPermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields are read through the nested Outward, and header fields from
                    ' the permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.Outward.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType comes from the nested Outward's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.Outward.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date follows the nested Outward's TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.Outward.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived comes from the nested record, where OUTDEC and OUTUPD write it
                    ' empty.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.Outward.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is read from this permit object's header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read through the nested Outward.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.Outward.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested Outward.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.Outward.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the permit header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objOutwardPermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Example: an OUTDEC call and then an OUTPMT call for one job leave two
                    ' entries. Only the second has a received date and a permit number.
                    xmlDoc.Save(strRegPath)
                    objOutwardPermit = Nothing
                ' This is a permit for an outward update. It uses the same field sources as
                ' OUTPMT.
                Case "OUTUPT"
                    ' The update-permit object is built and loaded with OUTUPT.
                    Dim objOutwardUpdatePermit As New TradEPermit.UC.OutwardUpdatePermit(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPT")
                    objOutwardUpdatePermit.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "OUTUPT")
                    ' The file is loaded after the update-permit record.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objOutwardUpdatePermit.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the update-permit header.
                    Dim strOutVesselName As String = objOutwardUpdatePermit.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' Message fields come from the nested Outward, and header fields from the
                    ' update-permit object.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.Outward.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the nested Outward's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.Outward.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date follows the nested TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.Outward.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is filled from the nested record.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.Outward.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number comes from this object's header.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status comes through the nested Outward.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.Outward.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested Outward.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.Outward.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the update-permit header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objOutwardUpdatePermit.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' This Save ends the OUT family.
                    xmlDoc.Save(strRegPath)
                    objOutwardUpdatePermit = Nothing
                ' This is a certificate of origin declaration. Both DateReceived and PermitNumber
                ' are written empty.
                Case "COODEC"
                    ' The certificate record is built and loaded with COODEC and the incoming key
                    ' values.
                    Dim objCertificateOfOrigin As New TradEPermit.UC.CertificateOfOrigin(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                    objCertificateOfOrigin.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODEC")
                    ' The file is loaded after the certificate record.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objCertificateOfOrigin.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the certificate header.
                    Dim strOutVesselName As String = objCertificateOfOrigin.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' This is the only declaration case that takes its job number from
                    ' HeaderJobNumber rather than from the record's TradeNetMessage. The other
                    ' message fields still come from TradeNetMessage.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.HeaderJobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType follows the header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' DateSubmitted still comes from the certificate's TradeNetMessage, although
                    ' the job number came from its header. Within one COODEC entry, those two
                    ' fields come from different parts of the record.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is always empty for a COO declaration.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode("")
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' PermitNumber is always empty here.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the certificate's TradeNetMessage.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the certificate's TradeNetMessage.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type comes from the certificate header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOrigin.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the COODEC entry.
                    xmlDoc.Save(strRegPath)
                    objCertificateOfOrigin = Nothing
                ' This is the certificate case that reads the nested CertificateOfOrigin. Like the
                ' permit cases of the other families, it writes both a received date and a permit
                ' number.
                Case "COODCI"
                    ' The approval object is built and loaded with COODCI.
                    Dim objCertificateOfOriginApproval As New TradEPermit.UC.CertificateOfOriginApproval(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODCI")
                    objCertificateOfOriginApproval.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "COODCI")
                    ' The file is loaded after the approval record.
                    xmlDoc.Load(strRegPath)
                    Dim strInVesselName As String = objCertificateOfOriginApproval.HeaderInVesselName.Trim
                    ' The out-vessel name is trimmed from the approval object's header.
                    Dim strOutVesselName As String = objCertificateOfOriginApproval.HeaderOutVesselName.Trim
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the nested CertificateOfOrigin's TradeNetMessage,
                    ' not from a HeaderJobNumber as in COODEC.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the nested CertificateOfOrigin's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.CertificateOfOrigin.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date comes through the nested CertificateOfOrigin.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived is filled from the nested record.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is read from this object's own header, not from the nested
                    ' certificate.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.HeaderPermitNumber)
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' The document status is read from the nested certificate's TradeNetMessage.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.DocumentStatus)
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' The message status is copied from the nested certificate.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.CertificateOfOrigin.TradeNetMessage.MessageStatus)
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' The declaration type is read from the approval object's header.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.HeaderDeclarationType)
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.HeaderImporterName)
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode(objCertificateOfOriginApproval.HeaderExporterName)
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    ' The trimmed in-vessel local is written.
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode(strInVesselName)
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode(strOutVesselName)
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the COODCI entry.
                    xmlDoc.Save(strRegPath)
                    objCertificateOfOriginApproval = Nothing
                ' This is an error message. No vessel names are read, so no Trim is done, and only
                ' job number, type, dates and declaration type come from the record. Every other
                ' field is fixed or empty.
                Case "ERRORM"
                    ' The error record is looked up with the incoming job number, CR number and
                    ' user ID, the same key the declaration cases use.
                    Dim objErrorMessage As New TradEPermit.UC.ErrorMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "ERRORM")
                    ' The file is still read only after this load, so an error record that cannot
                    ' be loaded leaves the file unchanged.
                    objErrorMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "ERRORM")
                    xmlDoc.Load(strRegPath)
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the error record's TradeNetMessage, while
                    ' MessageType below comes from its header. The INP, TNP and OUT declarations
                    ' use the same split.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objErrorMessage.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the error record's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objErrorMessage.HeaderMessageType)
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date is read from the error record's TradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objErrorMessage.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived comes from the record.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objErrorMessage.TradeNetMessage.DateReceived)
                    ' This received date comes from the error record, so an error entry can carry
                    ' a received date even though the declaration entries leave it empty.
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' An error entry never carries a permit number.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    ' The empty text node keeps PermitNumber present in the error entry.
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' DocumentStatus is always "R" for an error entry, whatever the record holds.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode("R")
                    ' Example: even if the error record holds document status A, the entry still
                    ' shows R. Counting R entries in the file therefore includes error entries.
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' MessageStatus holds the literal message type ERRORM, not a status read from
                    ' the record. This lets error entries be told apart by this field alone.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode("ERRORM")
                    ' Filtering the file for MessageStatus R or A does not pick up error entries,
                    ' since this field never holds a one-letter code here.
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' DeclarationType is the only header field an error entry reads. Importer,
                    ' exporter and vessels below are always empty.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode(objErrorMessage.HeaderDeclarationType)
                    ' The error header's declaration type is written as it stands.
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    ' Parties and vessels are always written empty for an error entry.
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode("")
                    ' An empty importer still produces the element, so error entries keep the
                    ' twelve-child shape.
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the ERRORM entry.
                    xmlDoc.Save(strRegPath)
                    objErrorMessage = Nothing
                ' This is a rejection reply, reached only through the STATUS split above.
                ' Everything but job number, type and dates is written as a fixed or empty value.
                Case "STATUSR"
                    ' The record class receives STATUS, the real message type, not the local key
                    ' STATUSR.
                    Dim objRejectionMessage As New TradEPermit.UC.RejectionMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS")
                    ' LoadRecord here takes a fifth argument, "R", matching the DocumentStatus
                    ' that selected this case.
                    objRejectionMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS", "R")
                    ' The file is loaded only after the rejection record has loaded with the extra
                    ' R argument. A failed lookup therefore leaves the file unchanged.
                    xmlDoc.Load(strRegPath)
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the loaded rejection record, not from
                    ' objTradeNetMessage, although the record was looked up by the incoming job
                    ' number.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objRejectionMessage.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read back from the loaded record, not from the local key.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objRejectionMessage.TradeNetMessage.MessageType)
                    ' Example: the entry shows the type the record holds. A loaded type of STATUS
                    ' is written as STATUS, and the key STATUSR never reaches the file.
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date is read from the rejection record.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objRejectionMessage.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' Both dates come from the rejection record, unlike FEEMSG, which takes its
                    ' dates from the caller's message.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objRejectionMessage.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' A rejection entry never carries a permit number.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' DocumentStatus is always "R" here. It matches the value tested in the STATUS
                    ' split, not a value read from the record.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode("R")
                    ' Example: a STATUS reply with message status R and document status R yields
                    ' DocumentStatus R here and MessageStatus REJECTED below.
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' MessageStatus is the word REJECTED instead of the one-letter code. The
                    ' loaded record's own status is not written.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode("REJECTED")
                    ' Because the word replaces the code, MessageStatus R never appears in a
                    ' rejection entry, even though R is what selected this case.
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' Declaration type, parties and vessels are always empty for a rejection
                    ' entry.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode("")
                    ' An empty declaration type keeps the element present, so rejection entries
                    ' share the common shape.
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the rejection entry.
                    xmlDoc.Save(strRegPath)
                    objRejectionMessage = Nothing
                ' This is an approval reply, reached only through the STATUS split. It mirrors the
                ' rejection case with "A" and APPROVED.
                Case "STATUSA"
                    ' Like the rejection case, the record class gets the real type, STATUS.
                    Dim objApprovalMessage As New TradEPermit.UC.ApprovalMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS")
                    ' The fifth argument, "A", matches the DocumentStatus that selected this case.
                    objApprovalMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID, "STATUS", "A")
                    ' The file is loaded after the approval record has loaded with the extra A
                    ' argument.
                    xmlDoc.Load(strRegPath)
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the loaded approval record's TradeNetMessage.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objApprovalMessage.TradeNetMessage.JobNumber)
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType comes from the loaded record, not from the local key STATUSA.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objApprovalMessage.TradeNetMessage.MessageType)
                    ' Example: a loaded type of STATUS is written as STATUS. The local key STATUSA
                    ' stays out of the file.
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' The submitted date is read from the approval record.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objApprovalMessage.TradeNetMessage.DateSubmitted)
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' The received date is read from the approval record, as in the rejection
                    ' case.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objApprovalMessage.TradeNetMessage.DateReceived)
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' An approval entry never carries a permit number.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode("")
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' DocumentStatus is always "A" here, as tested in the STATUS split.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode("A")
                    ' Example: STATUS with message status R and document status A gives
                    ' DocumentStatus A here and MessageStatus APPROVED below.
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' MessageStatus is the word APPROVED, in place of the record's own status
                    ' code.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode("APPROVED")
                    ' MessageStatus A or R never appears in an approval entry; the word takes its
                    ' place.
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' Declaration type, parties and vessels are always empty for an approval
                    ' entry.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode("")
                    ' An empty declaration type keeps the element present, so approval and
                    ' rejection entries have identical shapes.
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the approval entry.
                    xmlDoc.Save(strRegPath)
                    objApprovalMessage = Nothing
                ' This is a fee message. Unlike every other case, its record is built and loaded
                ' without a type argument.
                Case "FEEMSG"
                    ' The constructor and LoadRecord both take only job number, CR number and user
                    ' ID.
                    Dim objFeeMessage As New TradEPermit.UC.FeeMessage(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID)
                    ' Example: if the fee record header holds a different job number from the
                    ' incoming message, the entry shows the header's number, because JobNumber
                    ' below reads HeaderJobNumber.
                    objFeeMessage.LoadRecord(objTradeNetMessage.JobNumber, objTradeNetMessage.CRNumber, objTradeNetMessage.UserID)
                    ' The file is loaded after the fee record, so a failed fee lookup leaves the
                    ' file unchanged, as in every other case.
                    xmlDoc.Load(strRegPath)
                    Dim xmltradenetmessage As XmlElement = xmlDoc.CreateElement("TradeNetMessage")
                    Dim xmlJobNumber As XmlElement = xmlDoc.CreateElement("JobNumber")
                    ' The job number comes from the record header, as in COODEC.
                    Dim xmlJobNumberText As XmlText = xmlDoc.CreateTextNode(objFeeMessage.HeaderJobNumber)
                    ' The job number comes from the fee record header, not from
                    ' objTradeNetMessage.
                    xmlJobNumber.AppendChild(xmlJobNumberText)
                    xmltradenetmessage.AppendChild(xmlJobNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageType As XmlElement = xmlDoc.CreateElement("MessageType")
                    ' MessageType is read from the fee record's header.
                    Dim xmlMessageTypeText As XmlText = xmlDoc.CreateTextNode(objFeeMessage.HeaderMessageType)
                    ' The fee header's message type is written as it stands.
                    xmlMessageType.AppendChild(xmlMessageTypeText)
                    xmltradenetmessage.AppendChild(xmlMessageType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateSubmitted As XmlElement = xmlDoc.CreateElement("DateSubmitted")
                    ' Both dates are taken from the incoming message passed in, not from the
                    ' loaded fee record. This is the only case that writes values straight from
                    ' objTradeNetMessage.
                    Dim xmlDateSubmittedText As XmlText = xmlDoc.CreateTextNode(objTradeNetMessage.DateSubmitted)
                    ' Example: if the caller's message has submitted date S and the fee record
                    ' holds another date, the entry shows S.
                    xmlDateSubmitted.AppendChild(xmlDateSubmittedText)
                    xmltradenetmessage.AppendChild(xmlDateSubmitted)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDateReceived As XmlElement = xmlDoc.CreateElement("DateReceived")
                    ' DateReceived, like DateSubmitted above, comes from the caller's message
                    ' object.
                    Dim xmlDateReceivedText As XmlText = xmlDoc.CreateTextNode(objTradeNetMessage.DateReceived)
                    ' The received date is also taken from the caller's message, so both dates in
                    ' a fee entry match objTradeNetMessage.
                    xmlDateReceived.AppendChild(xmlDateReceivedText)
                    xmltradenetmessage.AppendChild(xmlDateReceived)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlPermitNumber As XmlElement = xmlDoc.CreateElement("PermitNumber")
                    ' The permit number is read through the fee record's Permit object, not from a
                    ' HeaderPermitNumber.
                    Dim xmlPermitNumberText As XmlText = xmlDoc.CreateTextNode(objFeeMessage.Permit.PermitNumber)
                    ' If the fee record's Permit is Nothing, reading PermitNumber throws here. The
                    ' job number, type and dates have been built by then, but Save has not run.
                    ' The file is unchanged, and the Catch shows the error.
                    xmlPermitNumber.AppendChild(xmlPermitNumberText)
                    xmltradenetmessage.AppendChild(xmlPermitNumber)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDocumentStatus As XmlElement = xmlDoc.CreateElement("DocumentStatus")
                    ' DocumentStatus is always "R" for a fee entry, the same fixed code the error
                    ' entry uses.
                    Dim xmlDocumentStatusText As XmlText = xmlDoc.CreateTextNode("R")
                    ' Example: filtering on DocumentStatus R matches fee, error and rejection
                    ' entries alike. MessageStatus is what tells them apart.
                    xmlDocumentStatus.AppendChild(xmlDocumentStatusText)
                    xmltradenetmessage.AppendChild(xmlDocumentStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlMessageStatus As XmlElement = xmlDoc.CreateElement("MessageStatus")
                    ' MessageStatus holds the literal type FEEMSG, so fee entries can be told
                    ' apart by this field alone.
                    Dim xmlMessageStatusText As XmlText = xmlDoc.CreateTextNode("FEEMSG")
                    ' FEEMSG here, ERRORM in the error case, and the words REJECTED and APPROVED
                    ' are the fixed MessageStatus values this method writes.
                    xmlMessageStatus.AppendChild(xmlMessageStatusText)
                    xmltradenetmessage.AppendChild(xmlMessageStatus)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlDeclarationType As XmlElement = xmlDoc.CreateElement("DeclarationType")
                    ' Declaration type, parties and vessels are always empty for a fee entry.
                    Dim xmlDeclarationTypeText As XmlText = xmlDoc.CreateTextNode("")
                    ' An empty declaration type keeps the element present in fee entries.
                    xmlDeclarationType.AppendChild(xmlDeclarationTypeText)
                    xmltradenetmessage.AppendChild(xmlDeclarationType)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlImporter As XmlElement = xmlDoc.CreateElement("Importer")
                    Dim xmlImporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlImporter.AppendChild(xmlImporterText)
                    xmltradenetmessage.AppendChild(xmlImporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlExporter As XmlElement = xmlDoc.CreateElement("Exporter")
                    Dim xmlExporterText As XmlText = xmlDoc.CreateTextNode("")
                    xmlExporter.AppendChild(xmlExporterText)
                    xmltradenetmessage.AppendChild(xmlExporter)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlInVessel As XmlElement = xmlDoc.CreateElement("InVesselFlightNumber")
                    Dim xmlInVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlInVessel.AppendChild(xmlInVesselText)
                    xmltradenetmessage.AppendChild(xmlInVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    Dim xmlOutVessel As XmlElement = xmlDoc.CreateElement("OutVesselFlightNumber")
                    Dim xmlOutVesselText As XmlText = xmlDoc.CreateTextNode("")
                    xmlOutVessel.AppendChild(xmlOutVesselText)
                    xmltradenetmessage.AppendChild(xmlOutVessel)
                    xmlDoc.DocumentElement.AppendChild(xmltradenetmessage)
                    ' Save commits the fee entry. This is the last case in the Select.
                    xmlDoc.Save(strRegPath)
                    objFeeMessage = Nothing
            End Select
        Catch ex As Exception
            ' Only ex.Message is shown. The exception is not rethrown, so the caller returns
            ' normally and cannot tell from this method whether an entry was written.
            MessageBox.Show(ex.Message, "No Reply/Status")
        Finally
            ' These lines run whether the case succeeded, failed or matched nothing. When a case
            ' succeeded, xmlDoc has already been written by Save, so dropping the reference loses
            ' nothing.
            sqlConnect.Dispose()
            ' Dispose above has already closed the connection if it was open. Setting the variable
            ' to Nothing only drops this method's reference.
            sqlConnect = Nothing
            ' xmlDoc is a local, so this release only matters for the few lines before the method
            ' returns.
            xmlDoc = Nothing
            ' objTradeNetMessage is passed ByVal. Clearing it here affects only this method's copy
            ' of the reference, and the caller still holds its message object.
            objTradeNetMessage = Nothing
        End Try
    End Sub

End Class
