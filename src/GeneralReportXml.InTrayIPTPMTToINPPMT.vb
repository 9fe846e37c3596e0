' Builds an in-tray report as one XML file from a collection of permits already loaded in memory,
' with one writer per permit kind: payment permits, payment update permits (two variants) and
' non-payment permits. Each writer opens a SQL connection, appends an XML declaration and an
' InTrayReports root to a StringBuilder, and adds one message element per permit with the same
' nineteen child elements in the same order. Free-text fields are entity-escaped before they are
' appended, and the progress bar advances once per permit. Once the loop is done, the previous
' file is deleted and the whole document is written to InTrayReport.xml in the directory from
' getDatabaseDirectory. All four writers share that path, so each call replaces the file from the
' last.
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports CalnoRix.Utilities

Imports TradEPermit.UC
Imports TradEConnectDC
Imports TradEConnectShared

Partial Public Class GeneralReportXml



#Region "In Tray Report XML"

    ''' <summary>
    ''' Writes the report for payment permits. It reads most fields from the permit itself and a few
    ''' from its linked InPayment, leaves UpdateIndicator empty and takes Status from the permit's
    ''' own message status.
    ''' </summary>
    Public Shared Sub writeInTrayIPTPMT(ByVal objInPaymentPermits As InPaymentPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, _
                                         ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, _
                                         ByRef objProgressbar As ToolStripProgressBar)
        Dim strDBConnection As String
        Dim objSQLConnection As SqlConnection
        Dim objSQLCommand As SqlCommand
        Dim iSequenceNumber As Integer
        Dim objStringBuilder As StringBuilder
        Dim strMessageID As String
        Dim strSQL As String
        ' The document is built in memory as one unbroken line with no newlines or indentation.
        ' Nothing reaches the disk until every permit has been appended.
        Dim objMessageXml As New StringBuilder
        strSQL = ""
        iSequenceNumber = 0
        objStringBuilder = New StringBuilder

        Dim strSearchText As String = ""
        ' getConnString is called with "SQLEXPRESS" and an empty second argument. This call and
        ' the SqlConnection constructor run before the Try, so if either throws, the Finally block
        ' does not run.
        strDBConnection = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        objSQLConnection = New SqlConnection(strDBConnection)
        objSQLCommand = New SqlCommand
        Try
            ' Open is inside the Try so that a failed open still reaches Finally.
            ' SqlConnection.Close on a connection that never opened simply returns.
            objSQLConnection.Open()
            objSQLCommand.Connection = objSQLConnection
            ' CommandTimeout is measured in seconds, so any command run through this object may
            ' take up to two minutes.
            objSQLCommand.CommandTimeout = 120
            ' The declaration has to be the first text in the file. It declares UTF-8, which
            ' matches the StreamWriter(path) constructor used below, since that writer encodes as
            ' UTF-8 without a byte-order mark.
            objMessageXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            objMessageXml.Append("<InTrayReports>")
            ' Maximum is set to the item count so that the bar can be stepped once per permit. For
            ' an empty collection Maximum becomes 0 and the loop body never runs, so the file
            ' holds only the declaration and an empty root. PerformStep advances by the bar's Step
            ' and stops at Maximum, so the bar lands on Maximum exactly after Count steps only
            ' when Value starts at 0 and Step is 1.
            objProgressbar.Maximum = objInPaymentPermits.Count
            ' Permits are written in the collection's enumeration order, each as one child element
            ' of the root.
            For Each objInPaymentPermit As InPaymentPermit In objInPaymentPermits
                ' Counts the permits handled so far. After the loop it equals the collection's
                ' Count.
                iSequenceNumber = iSequenceNumber + 1
                ' Every writer in this class emits these nineteen child elements in the same
                ' order, whatever kind of permit it reads. A consumer can therefore read any of
                ' the reports with one schema.
                objMessageXml.Append("<TradeNetMessage>")
                '--- Header Information
                objMessageXml.Append("<JobNumber>" & objInPaymentPermit.HeaderJobNumber & "</JobNumber>")
                ' The ampersand must be replaced first. Each later replacement inserts an entity
                ' that itself starts with "&", so escaping "&" afterwards would turn "A<B" into
                ' "A&amp;lt;B" instead of "A&lt;B". Keep this order in every field block below. If
                ' HeaderUserID is Nothing, Replace throws a NullReferenceException, the loop stops
                ' and no file is written, so every escaped header field must hold a string, even
                ' an empty one.
                Dim strHeaderUserID As String = objInPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim
                ' Quotes and apostrophes need no escaping inside element text. However, &quot; and
                ' &apos; are predefined XML entities, so any parser reads them back as the
                ' original characters.
                strHeaderUserID = strHeaderUserID.Replace("""", "&quot;")
                strHeaderUserID = strHeaderUserID.Replace("'", "&apos;")
                ' Traced for a user ID of " A<B & "C" ": the first pass gives " A<B &amp; "C" ",
                ' and Trim then removes the outer spaces. The quote pass gives A<B &amp;
                ' &quot;C&quot;, and this pass gives A&lt;B &amp; &quot;C&quot;.
                strHeaderUserID = strHeaderUserID.Replace("<", "&lt;")
                strHeaderUserID = strHeaderUserID.Replace(">", "&gt;")
                objMessageXml.Append("<UserID>" & strHeaderUserID.Trim & "</UserID>")
                ' MessageType gets the same five passes in the same order. Like UserID, this
                ' property must not be Nothing, or the call to Replace throws.
                Dim strHeaderMessageType As String = objInPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                strHeaderMessageType = strHeaderMessageType.Replace("""", "&quot;")
                strHeaderMessageType = strHeaderMessageType.Replace("'", "&apos;")
                strHeaderMessageType = strHeaderMessageType.Replace("<", "&lt;")
                strHeaderMessageType = strHeaderMessageType.Replace(">", "&gt;")
                objMessageXml.Append("<MessageType>" & strHeaderMessageType.Trim & "</MessageType>")
                ' DeclarationType is escaped the same way before it is appended.
                Dim strHeaderDeclarationType As String = objInPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("""", "&quot;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("'", "&apos;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("<", "&lt;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace(">", "&gt;")
                objMessageXml.Append("<DeclarationType>" & strHeaderDeclarationType & "</DeclarationType>")
                ' Payment permits carry no update code, so the element is written empty. This
                ' keeps the element set identical to the update reports, which fill it.
                objMessageXml.Append("<UpdateIndicator></UpdateIndicator>")
                ' ApprovalDate, PermitNo and Status are concatenated without escaping, so their
                ' string forms go straight into the markup. They must contain no &, < or > for the
                ' file to parse as XML.
                objMessageXml.Append("<ApprovalDate>" & objInPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                objMessageXml.Append("<PermitNo>" & objInPaymentPermit.HeaderPermitNumber & "</PermitNo>")
                objMessageXml.Append("<Status>" & objInPaymentPermit.TradeNetMessageStatus & "</Status>")
                ' DateReceived is read through the permit's InPayment and then its nested message
                ' object. Both must be set, or the access throws and the whole report is abandoned
                ' before any file is touched.
                objMessageXml.Append("<DateReceived>" & objInPaymentPermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                ' The importer name is read from the permit itself, trimmed after the ampersand
                ' pass and then escaped.
                Dim strHeaderImporterName As String = objInPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                strHeaderImporterName = strHeaderImporterName.Replace("""", "&quot;")
                strHeaderImporterName = strHeaderImporterName.Replace("'", "&apos;")
                strHeaderImporterName = strHeaderImporterName.Replace("<", "&lt;")
                strHeaderImporterName = strHeaderImporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Importer>" & strHeaderImporterName & "</Importer>")
                ' In this writer, the supplier/manufacturer name is the only escaped field taken
                ' from the linked InPayment; the other escaped fields come from the permit itself.
                Dim strHeaderSupplierManufacturerName As String = objInPaymentPermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("""", "&quot;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("'", "&apos;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("<", "&lt;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace(">", "&gt;")
                objMessageXml.Append("<SupplierManufacturerName>" & strHeaderSupplierManufacturerName & "</SupplierManufacturerName>")
                ' The property HeaderInMAWBOUCROBLNumber is written under the element name
                ' InMAWBOUCRBLNumber. Readers of the file see only the element name, so renaming
                ' either side must keep that element name unchanged.
                Dim strHeaderInMAWBOUCROBLNumber As String = objInPaymentPermit.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InMAWBOUCRBLNumber>" & strHeaderInMAWBOUCROBLNumber & "</InMAWBOUCRBLNumber>")
                Dim strHeaderInHAWBHUCRHBLNumber As String = objInPaymentPermit.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InHAWBHUCRHBLNumber>" & strHeaderInHAWBHUCRHBLNumber & "</InHAWBHUCRHBLNumber>")
                ' The vessel name goes into the element InVesselFlight. The element name, not the
                ' property name, is what a reader matches on.
                Dim strHeaderInVesselName As String = objInPaymentPermit.HeaderInVesselName.Replace("&", "&amp;").Trim
                strHeaderInVesselName = strHeaderInVesselName.Replace("""", "&quot;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("'", "&apos;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("<", "&lt;")
                strHeaderInVesselName = strHeaderInVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<InVesselFlight>" & strHeaderInVesselName & "</InVesselFlight>")
                ' The exporter and the three outbound fields that follow are read from the permit
                ' itself in this writer, while the update writers read them from the linked
                ' InPayment.
                Dim strHeaderExporterName As String = objInPaymentPermit.HeaderExporterName.Replace("&", "&amp;").Trim
                strHeaderExporterName = strHeaderExporterName.Replace("""", "&quot;")
                strHeaderExporterName = strHeaderExporterName.Replace("'", "&apos;")
                strHeaderExporterName = strHeaderExporterName.Replace("<", "&lt;")
                strHeaderExporterName = strHeaderExporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Exporter>" & strHeaderExporterName & "</Exporter>")
                Dim strHeaderOutMAWBOUCROBLNumber As String = objInPaymentPermit.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutMAWBOUCRBLNumber>" & strHeaderOutMAWBOUCROBLNumber & "</OutMAWBOUCRBLNumber>")
                Dim strHeaderOutHAWBHUCRHBLNumber As String = objInPaymentPermit.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutHAWBHUCRHBLNumber>" & strHeaderOutHAWBHUCRHBLNumber & "</OutHAWBHUCRHBLNumber>")
                Dim strHeaderOutVesselName As String = objInPaymentPermit.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("""", "&quot;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("'", "&apos;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("<", "&lt;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<OutVesselFlight>" & strHeaderOutVesselName & "</OutVesselFlight>")

                ' The message reference is appended without escaping, and here it comes from the
                ' permit itself. Like the other unescaped values, it must be free of markup
                ' characters.
                objMessageXml.Append("<MessageReferences>" & objInPaymentPermit.HeaderMessageReference & "</MessageReferences>")
                objMessageXml.Append("</TradeNetMessage>")
                ' The step comes after the element is closed. If a later permit throws, the bar
                ' stays on the number of permits completed.
                objProgressbar.PerformStep()
            Next
            ' The root is closed only after every permit has been appended, so the text in the
            ' builder is well-formed only at this point.
            objMessageXml.Append("</InTrayReports>")
            Dim strSaveLocation As String
            strSaveLocation = CalnoRixRegReader.getDatabaseDirectory()
            ' The file name is appended directly, so the directory string must end with a
            ' separator. For example, "C:\Data\" gives "C:\Data\InTrayReport.xml", but "C:\Data"
            ' would give "C:\DataInTrayReport.xml".
            strSaveLocation = strSaveLocation & "InTrayReport.xml"
            ' The old report is removed only after the whole document has been built, so an
            ' exception inside the loop leaves the previous file in place. Once it is deleted, a
            ' failure while creating or writing the new file leaves no report at this path.
            If (System.IO.File.Exists(strSaveLocation)) Then
                System.IO.File.Delete(strSaveLocation)
            End If
            ' The Using block disposes the writer even if Write throws, which releases the file
            ' handle.
            Using objStreamWriter As New StreamWriter(strSaveLocation)
                ' Passing the StringBuilder writes its entire text in one call, declaration
                ' included.
                objStreamWriter.Write(objMessageXml)
                objStreamWriter.Close()
            End Using
        Catch ex As Exception
            ' Every failure is passed on to the caller once Finally has run. That includes a
            ' failed Open, a Nothing field during escaping, and a file error.
            Throw (ex)
        Finally
            ' Closes the connection on both the success and the failure paths.
            objSQLConnection.Close()
            ' Because the parameter is ByVal, this clears only the method's own copy of the
            ' reference. The caller's collection and its permits are left as they were.
            objInPaymentPermits = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report for payment update permits. It turns each permit's update code into a
    ''' readable label, writes Approved as the status of every permit, and takes most descriptive
    ''' fields from the permit's linked InPayment.
    ''' </summary>
    Public Shared Sub writeInTrayIPTUPT(ByVal objInPaymentUpdatePermits As InPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, _
                                         ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, _
                                         ByRef objProgressbar As ToolStripProgressBar)
        Dim strDBConnection As String
        Dim objSQLConnection As SqlConnection
        Dim objSQLCommand As SqlCommand
        Dim iSequenceNumber As Integer
        Dim objStringBuilder As StringBuilder
        Dim strMessageID As String
        Dim strSQL As String
        Dim objMessageXml As New StringBuilder
        strSQL = ""
        iSequenceNumber = 0
        objStringBuilder = New StringBuilder

        Dim strSearchText As String = ""
        strDBConnection = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        objSQLConnection = New SqlConnection(strDBConnection)
        objSQLCommand = New SqlCommand
        Try
            objSQLConnection.Open()
            objSQLCommand.Connection = objSQLConnection
            objSQLCommand.CommandTimeout = 120
            objMessageXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            objMessageXml.Append("<InTrayReports>")
            objProgressbar.Maximum = objInPaymentUpdatePermits.Count
            For Each objInPaymentUpdatePermit As InPaymentUpdatePermit In objInPaymentUpdatePermits
                ' Both values are reset for each permit, so a label from one permit cannot carry
                ' over to the next.
                Dim strUpdateIndicator As String = ""
                Dim strStatus As String = ""
                ' The status is fixed at Approved for every update permit in this report, whatever
                ' status the permit's own message holds.
                strStatus = "Approved"
                ' The code is read into the same variable that later holds the label. A code that
                ' matches no Case passes through unchanged, so an unknown code such as "XYZ"
                ' appears in the report as XYZ. If the property is Nothing, no Case matches, and
                ' the Trim call used when appending the indicator throws.
                strUpdateIndicator = objInPaymentUpdatePermit.UpdateUpdateIndicator
                ' The Case values are compared as whole strings, so "FRF" becomes "Full Refund"
                ' but "FRF " with a trailing space does not match and is written as is, minus the
                ' space.
                Select Case strUpdateIndicator
                    Case "AME"
                        strUpdateIndicator = "Amendment"
                    Case "CNL"
                        strUpdateIndicator = "Cancellation"
                    Case "FRF"
                        strUpdateIndicator = "Full Refund"
                    Case "PRG"
                        strUpdateIndicator = "Partial Refund (General)"
                    Case "PRS"
                        strUpdateIndicator = "Partial Refund (Specific)"
                    Case "AMR"
                        strUpdateIndicator = "Amendment and Refund"
                End Select

                ' Counts the permits handled. After the loop it equals the collection's Count.
                iSequenceNumber = iSequenceNumber + 1
                objMessageXml.Append("<TradeNetMessage>")
                '--- Header Information
                objMessageXml.Append("<JobNumber>" & objInPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")
                ' The header text fields of the update permit go through the same five-pass
                ' escaping, ampersand first.
                Dim strHeaderUserID As String = objInPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                strHeaderUserID = strHeaderUserID.Replace("""", "&quot;")
                strHeaderUserID = strHeaderUserID.Replace("'", "&apos;")
                strHeaderUserID = strHeaderUserID.Replace("<", "&lt;")
                strHeaderUserID = strHeaderUserID.Replace(">", "&gt;")
                objMessageXml.Append("<UserID>" & strHeaderUserID.Trim & "</UserID>")
                Dim strHeaderMessageType As String = objInPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                strHeaderMessageType = strHeaderMessageType.Replace("""", "&quot;")
                strHeaderMessageType = strHeaderMessageType.Replace("'", "&apos;")
                strHeaderMessageType = strHeaderMessageType.Replace("<", "&lt;")
                strHeaderMessageType = strHeaderMessageType.Replace(">", "&gt;")
                objMessageXml.Append("<MessageType>" & strHeaderMessageType.Trim & "</MessageType>")
                Dim strHeaderDeclarationType As String = objInPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("""", "&quot;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("'", "&apos;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("<", "&lt;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace(">", "&gt;")
                objMessageXml.Append("<DeclarationType>" & strHeaderDeclarationType.Trim & "</DeclarationType>")
                ' The label is trimmed, and then a single space is appended before the closing
                ' tag, so "CNL" is written as <UpdateIndicator>Cancellation </UpdateIndicator>.
                ' The label itself is not escaped. The six fixed labels contain no markup
                ' characters, but a passed-through unknown code is written raw.
                objMessageXml.Append("<UpdateIndicator>" & strUpdateIndicator.Trim & " </UpdateIndicator>")
                ' ApprovalDate and PermitNo come from the update permit itself and are appended
                ' without escaping.
                objMessageXml.Append("<ApprovalDate>" & objInPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                objMessageXml.Append("<PermitNo>" & objInPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                ' Writes the fixed Approved value chosen above.
                objMessageXml.Append("<Status>" & strStatus.Trim & "</Status>")
                ' DateReceived comes from the linked InPayment's nested message object, and both
                ' must be set.
                objMessageXml.Append("<DateReceived>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                ' The importer name still comes from the update permit itself. Every field from
                ' the supplier name onward is read from the linked InPayment.
                Dim strHeaderImporterName As String = objInPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                strHeaderImporterName = strHeaderImporterName.Replace("""", "&quot;")
                strHeaderImporterName = strHeaderImporterName.Replace("'", "&apos;")
                strHeaderImporterName = strHeaderImporterName.Replace("<", "&lt;")
                strHeaderImporterName = strHeaderImporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Importer>" & strHeaderImporterName.Trim & "</Importer>")
                ' From here to the message reference, every field is taken from InPayment rather
                ' than from the update permit. This is unlike writeInTrayIPTPMT, which reads the
                ' consignment, vessel and exporter fields from the permit.
                Dim strHeaderSupplierManufacturerName As String = objInPaymentUpdatePermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("""", "&quot;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("'", "&apos;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("<", "&lt;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace(">", "&gt;")
                objMessageXml.Append("<SupplierManufacturerName>" & strHeaderSupplierManufacturerName.Trim & "</SupplierManufacturerName>")
                ' The inbound consignment number, read from InPayment, is escaped and then written
                ' under the shorter element name InMAWBOUCRBLNumber.
                Dim strHeaderInMAWBOUCROBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InMAWBOUCRBLNumber>" & strHeaderInMAWBOUCROBLNumber & "</InMAWBOUCRBLNumber>")
                Dim strHeaderInHAWBHUCRHBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InHAWBHUCRHBLNumber>" & strHeaderInHAWBHUCRHBLNumber & "</InHAWBHUCRHBLNumber>")
                Dim strHeaderInVesselName As String = objInPaymentUpdatePermit.InPayment.HeaderInVesselName.Replace("&", "&amp;").Trim
                strHeaderInVesselName = strHeaderInVesselName.Replace("""", "&quot;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("'", "&apos;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("<", "&lt;")
                strHeaderInVesselName = strHeaderInVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<InVesselFlight>" & strHeaderInVesselName & "</InVesselFlight>")
                ' The exporter name and the outbound fields after it are also read from InPayment
                ' and escaped in the same order.
                Dim strHeaderExporterName As String = objInPaymentUpdatePermit.InPayment.HeaderExporterName.Replace("&", "&amp;").Trim
                strHeaderExporterName = strHeaderExporterName.Replace("""", "&quot;")
                strHeaderExporterName = strHeaderExporterName.Replace("'", "&apos;")
                strHeaderExporterName = strHeaderExporterName.Replace("<", "&lt;")
                strHeaderExporterName = strHeaderExporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Exporter>" & strHeaderExporterName & "</Exporter>")
                Dim strHeaderOutMAWBOUCROBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutMAWBOUCRBLNumber>" & strHeaderOutMAWBOUCROBLNumber & "</OutMAWBOUCRBLNumber>")
                Dim strHeaderOutHAWBHUCRHBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutHAWBHUCRHBLNumber>" & strHeaderOutHAWBHUCRHBLNumber & "</OutHAWBHUCRHBLNumber>")
                Dim strHeaderOutVesselName As String = objInPaymentUpdatePermit.InPayment.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("""", "&quot;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("'", "&apos;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("<", "&lt;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<OutVesselFlight>" & strHeaderOutVesselName & "</OutVesselFlight>")

                ' The message reference is read from InPayment and appended without escaping.
                objMessageXml.Append("<MessageReferences>" & objInPaymentUpdatePermit.InPayment.HeaderMessageReference & "</MessageReferences>")
                objMessageXml.Append("</TradeNetMessage>")
                ' The bar advances once per finished permit element.
                objProgressbar.PerformStep()
            Next
            objMessageXml.Append("</InTrayReports>")
            Dim strSaveLocation As String
            strSaveLocation = CalnoRixRegReader.getDatabaseDirectory()
            ' This is the same fixed path the other three writers use, so running this report
            ' replaces whichever in-tray report was written last.
            strSaveLocation = strSaveLocation & "InTrayReport.xml"
            ' As in the first writer, the old file is deleted only after the document has been
            ' fully built.
            If (System.IO.File.Exists(strSaveLocation)) Then
                System.IO.File.Delete(strSaveLocation)
            End If
            ' Constructing the writer creates the file afresh, UTF-8 encoded, matching the
            ' declaration at the top of the document.
            Dim objStreamWriter As New StreamWriter(strSaveLocation)
            objStreamWriter.Write(objMessageXml)
            ' Close flushes the buffered text to disk. The file holds the complete document only
            ' after this call returns.
            objStreamWriter.Close()
        Catch ex As Exception
            ' Failures reach the caller after Finally has closed the connection.
            Throw (ex)
        Finally
            objSQLConnection.Close()
            ' Clearing the ByVal parameter affects only this method's copy of the reference.
            objInPaymentUpdatePermits = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report for update permits of the same collection type as writeInTrayIPTUPT. Here
    ''' the raw update code is written instead of a label, and Status is taken from the permit's own
    ''' message status instead of a fixed value.
    ''' </summary>
    Public Shared Sub writeInTrayIPTUPTFRF(ByVal objInPaymentFRFUpdatePermits As InPaymentUpdatePermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, _
                                         ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, _
                                         ByRef objProgressbar As ToolStripProgressBar)
        Dim strDBConnection As String
        Dim objSQLConnection As SqlConnection
        Dim objSQLCommand As SqlCommand
        Dim iSequenceNumber As Integer
        Dim objStringBuilder As StringBuilder
        Dim strMessageID As String
        Dim strSQL As String
        Dim objMessageXml As New StringBuilder
        strSQL = ""
        iSequenceNumber = 0
        objStringBuilder = New StringBuilder

        Dim strSearchText As String = ""
        strDBConnection = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        objSQLConnection = New SqlConnection(strDBConnection)
        objSQLCommand = New SqlCommand
        Try
            objSQLConnection.Open()
            objSQLCommand.Connection = objSQLConnection
            objSQLCommand.CommandTimeout = 120
            objMessageXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            objMessageXml.Append("<InTrayReports>")
            ' Maximum is taken from the collection's Count. For an empty collection it is 0 and
            ' the file holds only the declaration and an empty root.
            objProgressbar.Maximum = objInPaymentFRFUpdatePermits.Count
            ' Each permit becomes one message element, written in the collection's enumeration
            ' order.
            For Each objInPaymentUpdatePermit As InPaymentUpdatePermit In objInPaymentFRFUpdatePermits
                iSequenceNumber = iSequenceNumber + 1
                objMessageXml.Append("<TradeNetMessage>")
                '--- Header Information
                objMessageXml.Append("<JobNumber>" & objInPaymentUpdatePermit.HeaderJobNumber & "</JobNumber>")
                ' The text fields are escaped with the same five passes, ampersand first.
                Dim strHeaderUserID As String = objInPaymentUpdatePermit.HeaderUserID.Replace("&", "&amp;").Trim
                strHeaderUserID = strHeaderUserID.Replace("""", "&quot;")
                strHeaderUserID = strHeaderUserID.Replace("'", "&apos;")
                strHeaderUserID = strHeaderUserID.Replace("<", "&lt;")
                strHeaderUserID = strHeaderUserID.Replace(">", "&gt;")
                objMessageXml.Append("<UserID>" & strHeaderUserID.Trim & "</UserID>")
                Dim strHeaderMessageType As String = objInPaymentUpdatePermit.HeaderMessageType.Replace("&", "&amp;").Trim
                strHeaderMessageType = strHeaderMessageType.Replace("""", "&quot;")
                strHeaderMessageType = strHeaderMessageType.Replace("'", "&apos;")
                strHeaderMessageType = strHeaderMessageType.Replace("<", "&lt;")
                strHeaderMessageType = strHeaderMessageType.Replace(">", "&gt;")
                objMessageXml.Append("<MessageType>" & strHeaderMessageType.Trim & "</MessageType>")
                Dim strHeaderDeclarationType As String = objInPaymentUpdatePermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("""", "&quot;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("'", "&apos;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("<", "&lt;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace(">", "&gt;")
                objMessageXml.Append("<DeclarationType>" & strHeaderDeclarationType.Trim & "</DeclarationType>")
                ' The code from the permit's UpdateInPayment object is written raw, with no label
                ' lookup and no escaping, followed by one space; a code of "FRF" becomes
                ' <UpdateIndicator>FRF </UpdateIndicator>. UpdateInPayment must be set, or this
                ' line throws.
                objMessageXml.Append("<UpdateIndicator>" & objInPaymentUpdatePermit.UpdateInPayment.UpdateIndicatorCode & " </UpdateIndicator>")
                objMessageXml.Append("<ApprovalDate>" & objInPaymentUpdatePermit.HeaderApprovalDate & "</ApprovalDate>")
                objMessageXml.Append("<PermitNo>" & objInPaymentUpdatePermit.HeaderPermitNumber & "</PermitNo>")
                ' Status comes from the update permit's message status, whereas writeInTrayIPTUPT
                ' always writes Approved.
                objMessageXml.Append("<Status>" & objInPaymentUpdatePermit.TradeNetMessageStatus & "</Status>")
                ' DateReceived is read through InPayment and its nested message object.
                objMessageXml.Append("<DateReceived>" & objInPaymentUpdatePermit.InPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                Dim strHeaderImporterName As String = objInPaymentUpdatePermit.HeaderImporterName.Replace("&", "&amp;").Trim
                strHeaderImporterName = strHeaderImporterName.Replace("""", "&quot;")
                strHeaderImporterName = strHeaderImporterName.Replace("'", "&apos;")
                strHeaderImporterName = strHeaderImporterName.Replace("<", "&lt;")
                strHeaderImporterName = strHeaderImporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Importer>" & strHeaderImporterName.Trim & "</Importer>")
                ' From the supplier name to the message reference, all fields come from the linked
                ' InPayment, as in writeInTrayIPTUPT.
                Dim strHeaderSupplierManufacturerName As String = objInPaymentUpdatePermit.InPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("""", "&quot;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("'", "&apos;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("<", "&lt;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace(">", "&gt;")
                objMessageXml.Append("<SupplierManufacturerName>" & strHeaderSupplierManufacturerName.Trim & "</SupplierManufacturerName>")
                Dim strHeaderInMAWBOUCROBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InMAWBOUCRBLNumber>" & strHeaderInMAWBOUCROBLNumber & "</InMAWBOUCRBLNumber>")
                Dim strHeaderInHAWBHUCRHBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InHAWBHUCRHBLNumber>" & strHeaderInHAWBHUCRHBLNumber & "</InHAWBHUCRHBLNumber>")
                Dim strHeaderInVesselName As String = objInPaymentUpdatePermit.InPayment.HeaderInVesselName.Replace("&", "&amp;").Trim
                strHeaderInVesselName = strHeaderInVesselName.Replace("""", "&quot;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("'", "&apos;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("<", "&lt;")
                strHeaderInVesselName = strHeaderInVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<InVesselFlight>" & strHeaderInVesselName & "</InVesselFlight>")
                Dim strHeaderExporterName As String = objInPaymentUpdatePermit.InPayment.HeaderExporterName.Replace("&", "&amp;").Trim
                strHeaderExporterName = strHeaderExporterName.Replace("""", "&quot;")
                strHeaderExporterName = strHeaderExporterName.Replace("'", "&apos;")
                strHeaderExporterName = strHeaderExporterName.Replace("<", "&lt;")
                strHeaderExporterName = strHeaderExporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Exporter>" & strHeaderExporterName & "</Exporter>")
                Dim strHeaderOutMAWBOUCROBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutMAWBOUCRBLNumber>" & strHeaderOutMAWBOUCROBLNumber & "</OutMAWBOUCRBLNumber>")
                Dim strHeaderOutHAWBHUCRHBLNumber As String = objInPaymentUpdatePermit.InPayment.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutHAWBHUCRHBLNumber>" & strHeaderOutHAWBHUCRHBLNumber & "</OutHAWBHUCRHBLNumber>")
                Dim strHeaderOutVesselName As String = objInPaymentUpdatePermit.InPayment.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("""", "&quot;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("'", "&apos;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("<", "&lt;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<OutVesselFlight>" & strHeaderOutVesselName & "</OutVesselFlight>")

                ' The message reference from InPayment is appended unescaped.
                objMessageXml.Append("<MessageReferences>" & objInPaymentUpdatePermit.InPayment.HeaderMessageReference & "</MessageReferences>")
                objMessageXml.Append("</TradeNetMessage>")
                ' The bar is stepped after each complete permit element.
                objProgressbar.PerformStep()
            Next
            objMessageXml.Append("</InTrayReports>")
            Dim strSaveLocation As String
            strSaveLocation = CalnoRixRegReader.getDatabaseDirectory()
            ' This writer shares the single InTrayReport.xml path with the other three writers.
            strSaveLocation = strSaveLocation & "InTrayReport.xml"
            ' Deletion happens only after the loop, so a failure while building keeps the previous
            ' report.
            If (System.IO.File.Exists(strSaveLocation)) Then
                System.IO.File.Delete(strSaveLocation)
            End If
            ' The writer creates the file with UTF-8 encoding. The text is on disk in full only
            ' after Close runs.
            Dim objStreamWriter As New StreamWriter(strSaveLocation)
            objStreamWriter.Write(objMessageXml)
            objStreamWriter.Close()
        Catch ex As Exception
            ' The exception goes to the caller after Finally has run.
            Throw (ex)
        Finally
            ' This Finally only closes the connection; the collection parameter is left as passed.
            objSQLConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report for non-payment permits. It uses the same element layout, leaves
    ''' UpdateIndicator empty, and reads the descriptive fields from each permit's linked
    ''' InNonPayment object rather than an InPayment.
    ''' </summary>
    Public Shared Sub writeInTrayINPPMT(ByVal objInNonPaymentPermits As InNonPaymentPermits, ByVal strCompanyCRNumber As String, ByVal strUserID As String, _
                                         ByVal strMessageType As String, ByVal dteDateFrom As Date, ByVal dteDateTo As Date, _
                                         ByRef objProgressbar As ToolStripProgressBar)
        Dim strDBConnection As String
        Dim objSQLConnection As SqlConnection
        Dim objSQLCommand As SqlCommand
        Dim iSequenceNumber As Integer
        Dim objStringBuilder As StringBuilder
        Dim strMessageID As String
        Dim strSQL As String
        Dim objMessageXml As New StringBuilder
        strSQL = ""
        iSequenceNumber = 0
        objStringBuilder = New StringBuilder

        Dim strSearchText As String = ""
        strDBConnection = CalnoRixRegReader.getConnString("SQLEXPRESS", "")
        objSQLConnection = New SqlConnection(strDBConnection)
        objSQLCommand = New SqlCommand
        Try
            ' Opening inside the Try means a failed open still reaches the Finally that closes the
            ' connection.
            objSQLConnection.Open()
            objSQLCommand.Connection = objSQLConnection
            objSQLCommand.CommandTimeout = 120
            ' The declaration must lead the document and matches the writer's UTF-8 encoding
            ' below.
            objMessageXml.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            objMessageXml.Append("<InTrayReports>")
            ' Maximum equals the permit count, so with Step at 1 and a starting Value of 0, the
            ' bar reaches Maximum when the loop ends.
            objProgressbar.Maximum = objInNonPaymentPermits.Count
            For Each objInNonPaymentPermit As InNonPaymentPermit In objInNonPaymentPermits
                iSequenceNumber = iSequenceNumber + 1
                objMessageXml.Append("<TradeNetMessage>")
                '--- Header Information
                objMessageXml.Append("<JobNumber>" & objInNonPaymentPermit.HeaderJobNumber & "</JobNumber>")
                ' The same ampersand-first escaping applies to each text field of the non-payment
                ' permit.
                Dim strHeaderUserID As String = objInNonPaymentPermit.HeaderUserID.Replace("&", "&amp;").Trim
                strHeaderUserID = strHeaderUserID.Replace("""", "&quot;")
                strHeaderUserID = strHeaderUserID.Replace("'", "&apos;")
                strHeaderUserID = strHeaderUserID.Replace("<", "&lt;")
                strHeaderUserID = strHeaderUserID.Replace(">", "&gt;")
                objMessageXml.Append("<UserID>" & strHeaderUserID.Trim & "</UserID>")
                Dim strHeaderMessageType As String = objInNonPaymentPermit.HeaderMessageType.Replace("&", "&amp;").Trim
                strHeaderMessageType = strHeaderMessageType.Replace("""", "&quot;")
                strHeaderMessageType = strHeaderMessageType.Replace("'", "&apos;")
                strHeaderMessageType = strHeaderMessageType.Replace("<", "&lt;")
                strHeaderMessageType = strHeaderMessageType.Replace(">", "&gt;")
                objMessageXml.Append("<MessageType>" & strHeaderMessageType.Trim & "</MessageType>")
                Dim strHeaderDeclarationType As String = objInNonPaymentPermit.HeaderDeclarationType.Replace("&", "&amp;").Trim
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("""", "&quot;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("'", "&apos;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace("<", "&lt;")
                strHeaderDeclarationType = strHeaderDeclarationType.Replace(">", "&gt;")
                objMessageXml.Append("<DeclarationType>" & strHeaderDeclarationType.Trim & "</DeclarationType>")
                ' Non-payment permits have no update code in this report, so the element is empty,
                ' as in the payment permit report.
                objMessageXml.Append("<UpdateIndicator></UpdateIndicator>")
                objMessageXml.Append("<ApprovalDate>" & objInNonPaymentPermit.HeaderApprovalDate & "</ApprovalDate>")
                objMessageXml.Append("<PermitNo>" & objInNonPaymentPermit.HeaderPermitNumber & "</PermitNo>")
                ' Status is the permit's own message status, appended without escaping.
                objMessageXml.Append("<Status>" & objInNonPaymentPermit.TradeNetMessageStatus & "</Status>")
                ' DateReceived is read through InNonPayment and its nested message object, and
                ' both must be set.
                objMessageXml.Append("<DateReceived>" & objInNonPaymentPermit.InNonPayment.TradeNetMessage.DateReceived & "</DateReceived>")
                Dim strHeaderImporterName As String = objInNonPaymentPermit.HeaderImporterName.Replace("&", "&amp;").Trim
                strHeaderImporterName = strHeaderImporterName.Replace("""", "&quot;")
                strHeaderImporterName = strHeaderImporterName.Replace("'", "&apos;")
                strHeaderImporterName = strHeaderImporterName.Replace("<", "&lt;")
                strHeaderImporterName = strHeaderImporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Importer>" & strHeaderImporterName.Trim & "</Importer>")
                ' From the supplier name onward, the fields come from the linked InNonPayment. The
                ' importer name above still comes from the permit itself.
                Dim strHeaderSupplierManufacturerName As String = objInNonPaymentPermit.InNonPayment.HeaderSupplierManufacturerName.Replace("&", "&amp;").Trim
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("""", "&quot;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("'", "&apos;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace("<", "&lt;")
                strHeaderSupplierManufacturerName = strHeaderSupplierManufacturerName.Replace(">", "&gt;")
                objMessageXml.Append("<SupplierManufacturerName>" & strHeaderSupplierManufacturerName.Trim & "</SupplierManufacturerName>")
                Dim strHeaderInMAWBOUCROBLNumber As String = objInNonPaymentPermit.InNonPayment.HeaderInMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderInMAWBOUCROBLNumber = strHeaderInMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InMAWBOUCRBLNumber>" & strHeaderInMAWBOUCROBLNumber & "</InMAWBOUCRBLNumber>")
                Dim strHeaderInHAWBHUCRHBLNumber As String = objInNonPaymentPermit.InNonPayment.HeaderInHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderInHAWBHUCRHBLNumber = strHeaderInHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<InHAWBHUCRHBLNumber>" & strHeaderInHAWBHUCRHBLNumber & "</InHAWBHUCRHBLNumber>")
                Dim strHeaderInVesselName As String = objInNonPaymentPermit.InNonPayment.HeaderInVesselName.Replace("&", "&amp;").Trim
                strHeaderInVesselName = strHeaderInVesselName.Replace("""", "&quot;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("'", "&apos;")
                strHeaderInVesselName = strHeaderInVesselName.Replace("<", "&lt;")
                strHeaderInVesselName = strHeaderInVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<InVesselFlight>" & strHeaderInVesselName & "</InVesselFlight>")
                Dim strHeaderExporterName As String = objInNonPaymentPermit.InNonPayment.HeaderExporterName.Replace("&", "&amp;").Trim
                strHeaderExporterName = strHeaderExporterName.Replace("""", "&quot;")
                strHeaderExporterName = strHeaderExporterName.Replace("'", "&apos;")
                strHeaderExporterName = strHeaderExporterName.Replace("<", "&lt;")
                strHeaderExporterName = strHeaderExporterName.Replace(">", "&gt;")
                objMessageXml.Append("<Exporter>" & strHeaderExporterName & "</Exporter>")
                Dim strHeaderOutMAWBOUCROBLNumber As String = objInNonPaymentPermit.InNonPayment.HeaderOutMAWBOUCROBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("""", "&quot;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("'", "&apos;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace("<", "&lt;")
                strHeaderOutMAWBOUCROBLNumber = strHeaderOutMAWBOUCROBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutMAWBOUCRBLNumber>" & strHeaderOutMAWBOUCROBLNumber & "</OutMAWBOUCRBLNumber>")
                Dim strHeaderOutHAWBHUCRHBLNumber As String = objInNonPaymentPermit.InNonPayment.HeaderOutHAWBHUCRHBLNumber.Replace("&", "&amp;").Trim
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("""", "&quot;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("'", "&apos;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace("<", "&lt;")
                strHeaderOutHAWBHUCRHBLNumber = strHeaderOutHAWBHUCRHBLNumber.Replace(">", "&gt;")
                objMessageXml.Append("<OutHAWBHUCRHBLNumber>" & strHeaderOutHAWBHUCRHBLNumber & "</OutHAWBHUCRHBLNumber>")
                Dim strHeaderOutVesselName As String = objInNonPaymentPermit.InNonPayment.HeaderOutVesselName.Replace("&", "&amp;").Trim
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("""", "&quot;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("'", "&apos;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace("<", "&lt;")
                strHeaderOutVesselName = strHeaderOutVesselName.Replace(">", "&gt;")
                objMessageXml.Append("<OutVesselFlight>" & strHeaderOutVesselName & "</OutVesselFlight>")

                ' The message reference from InNonPayment is appended unescaped.
                objMessageXml.Append("<MessageReferences>" & objInNonPaymentPermit.InNonPayment.HeaderMessageReference & "</MessageReferences>")
                objMessageXml.Append("</TradeNetMessage>")
                ' One step per completed permit element.
                objProgressbar.PerformStep()
            Next
            objMessageXml.Append("</InTrayReports>")
            Dim strSaveLocation As String
            strSaveLocation = CalnoRixRegReader.getDatabaseDirectory()
            ' The fixed file name is appended directly to the directory string, which must
            ' therefore end with a separator.
            strSaveLocation = strSaveLocation & "InTrayReport.xml"
            ' The delete runs only once the document is complete. After it, a failure while
            ' writing leaves no report file at this path.
            If (System.IO.File.Exists(strSaveLocation)) Then
                System.IO.File.Delete(strSaveLocation)
            End If
            Dim objStreamWriter As New StreamWriter(strSaveLocation)
            objStreamWriter.Write(objMessageXml)
            ' Close flushes the writer, so the file is complete only after this call.
            objStreamWriter.Close()
        Catch ex As Exception
            ' Failures from the loop or the file steps go to the caller once Finally has run.
            Throw (ex)
        Finally
            objSQLConnection.Close()
            ' Clearing the ByVal parameter has no effect on the caller's collection.
            objInNonPaymentPermits = Nothing
        End Try
    End Sub
#End Region


End Class
